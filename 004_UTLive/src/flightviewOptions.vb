''' <summary>
''' Declares flightviewOptions as a public class holding no members or logic.
''' </summary>
Public Class flightviewOptions

End Class
