Namespace UserControl
''' <summary>
''' Declares the class in the UserControl namespace, adding no members or event handling.
''' </summary>
Public Class fltsim_Labels

End Class
End Namespace
