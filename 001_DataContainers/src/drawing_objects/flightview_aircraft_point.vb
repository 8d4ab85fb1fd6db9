' An angle-and-distance pair; the parameterless constructor leaves both values at zero.
Namespace drawing_objects
Public Class flightview_aircraft_point
    Public Property angle As Double
    Public Property dist As Double

    Public Sub New()

    End Sub
    Public Sub New(a As Double, d As Double)
        angle = a
        dist = d
    End Sub
End Class
End Namespace
