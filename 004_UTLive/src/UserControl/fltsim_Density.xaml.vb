Namespace UserControl
''' <summary>
''' Declares the class in the UserControl namespace with an empty body and no logic.
''' </summary>
Public Class fltsim_Density

End Class
End Namespace
