Namespace UserControl
''' <summary>
''' Declares the class in the UserControl namespace with no members, fields or handlers.
''' </summary>
Public Class fltsim_Contrails

End Class
End Namespace
