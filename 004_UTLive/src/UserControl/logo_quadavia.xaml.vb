' Places an empty class in UserControl; no fields, members or handlers added.
Namespace UserControl
Public Class logo_quadavia
End Class
End Namespace
