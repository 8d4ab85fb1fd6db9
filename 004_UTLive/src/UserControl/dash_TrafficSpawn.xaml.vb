' Places an empty class in UserControl; no fields, members or handlers added.
Namespace UserControl
Public Class dash_TrafficSpawn

End Class
End Namespace
