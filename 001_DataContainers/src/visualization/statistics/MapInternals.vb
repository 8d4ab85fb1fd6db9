' Bundles a map view's extent and zoom with its latitude and longitude centre in a structure, so
' assignment copies every field.
Imports System.Windows

Namespace visualization.statistics
 Public Structure MapInternals
    Public MidX As Double
    Public MidY As Double
    Public Width As Double
    Public Height As Double
    Public IntZoom As Integer
    Public Bounds As Rect
    Public Radius As Double
    Public CenterLat As Double
    Public CenterLon As Double
  End Structure

End Namespace
