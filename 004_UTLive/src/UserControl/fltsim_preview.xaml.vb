Namespace UserControl
''' <summary>
''' Declares the class in the UserControl namespace with no code in its body.
''' </summary>
Public Class fltsim_preview

End Class
End Namespace
