' Places an empty class in UserControl; no fields, members or handlers added.
Namespace UserControl
Public Class dayDisplay
End Class
End Namespace
