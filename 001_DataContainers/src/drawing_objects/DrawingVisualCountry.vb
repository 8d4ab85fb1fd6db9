' A DrawingVisual carrying a SelectedCountryData object from the statistics visualization
' namespace.
Namespace drawing_objects
Public Class DrawingVisualCountry
    Inherits Windows.Media.DrawingVisual

    Public Property info As visualization.statistics.SelectedCountryData
End Class
End Namespace
