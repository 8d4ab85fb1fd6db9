' Declares popup_Statistics in UserControl; no fields or methods appear here.
Namespace UserControl
Public Class popup_Statistics
 
End Class
End Namespace
