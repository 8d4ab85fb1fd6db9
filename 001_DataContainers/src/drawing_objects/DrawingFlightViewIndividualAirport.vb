' A DrawingVisual paired with one airport_information object through its apt property.
Namespace drawing_objects
Public Class DrawingFlightViewIndividualAirport
    Inherits Windows.Media.DrawingVisual
    Public Property apt As fltinfo.airport_information
End Class
End Namespace
