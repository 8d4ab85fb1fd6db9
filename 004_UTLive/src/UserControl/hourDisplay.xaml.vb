' Places an empty class in UserControl; no fields, members or handlers added.
Namespace UserControl
Public Class hourDisplay
End Class
End Namespace
