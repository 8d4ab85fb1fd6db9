''' <summary>
''' Declares fvSetup_Location as a public class that has no members.
''' </summary>
Public Class fvSetup_Location

End Class
