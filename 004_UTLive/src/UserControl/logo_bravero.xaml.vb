' Places an empty class in UserControl; no fields, members or handlers added.
Namespace UserControl
Public Class logo_bravero
End Class
End Namespace
