' A DrawingVisual holding an airport_information object and an AviationMath Location.
Imports AviationMath
Namespace drawing_objects
Public Class DrawingVisualAirport
    Inherits Windows.Media.DrawingVisual

    Public Property info As fltinfo.airport_information
    Public Property loc As Location
End Class
End Namespace
