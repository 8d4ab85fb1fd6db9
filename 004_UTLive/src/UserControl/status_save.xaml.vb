' Places an empty class in UserControl; no fields, members or handlers added.
Namespace UserControl
Public Class status_Save
End Class
End Namespace
