' Declares flightviewAircraftInformation in UserControl; its body adds no state or behavior.
Namespace UserControl
Public Class flightviewAircraftInformation

End Class
End Namespace
