' Places an empty class in UserControl; no fields, members or handlers added.
Namespace UserControl
Public Class status_NonCritical
End Class
End Namespace
