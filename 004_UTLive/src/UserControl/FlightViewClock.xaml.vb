' Code-behind class for this user control; it declares no members here.
Namespace UserControl
Public Class FlightViewClock

End Class
End Namespace
