Namespace UserControl
''' <summary>
''' Declares the class inside the UserControl namespace but adds no fields, methods or event
''' handlers.
''' </summary>
Public Class config_SimSelectionxaml

End Class
End Namespace
