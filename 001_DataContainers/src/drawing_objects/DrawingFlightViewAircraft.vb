' A WPF DrawingVisual that also carries an aircraft_drawing_information object.
Namespace drawing_objects
Public Class DrawingFlightViewAircraft
    Inherits Windows.Media.DrawingVisual

    Public Property info As fltinfo.aircraft_drawing_information
End Class
End Namespace
