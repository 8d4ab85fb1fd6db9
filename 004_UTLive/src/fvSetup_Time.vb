''' <summary>
''' Declares fvSetup_Time as a public class whose body is empty.
''' </summary>
Public Class fvSetup_Time

End Class
