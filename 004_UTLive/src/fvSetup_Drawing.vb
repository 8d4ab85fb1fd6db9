''' <summary>
''' Declares fvSetup_Drawing as a public class with an empty body.
''' </summary>
Public Class fvSetup_Drawing

End Class
