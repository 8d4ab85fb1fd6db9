Namespace UserControl
''' <summary>
''' Declares the class in the UserControl namespace with an empty body, so it adds no behaviour.
''' </summary>
Public Class config_Repaints

End Class
End Namespace
