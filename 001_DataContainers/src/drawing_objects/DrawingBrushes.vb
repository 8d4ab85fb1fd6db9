' Builds a fixed palette of WPF brushes for the flight-view drawing and for the statistics
' drawing. DrawingBrushes is the entry point: its constructor creates one flightview_brushes and
' one statistics_brushes, and each of those constructors creates all of its brushes at once, so no
' property is left Nothing after construction. Each brush is frozen right after it is made when
' CanFreeze allows, which makes it read-only. To use another colour, a caller assigns a new brush
' to the property, because changing a frozen brush throws. Each new DrawingBrushes builds its own
' separate set of brush objects.
Imports System.Windows
Imports System.Windows.Media

Namespace drawing_objects
Public Class DrawingBrushes
    Public Property globe As flightview_brushes
    Public Property stats As statistics_brushes

    ''' <summary>
    ''' Both groups are built here, so a DrawingBrushes is usable straight after New with no further
    ''' setup call.
    ''' </summary>
    Public Sub New()
        globe = New flightview_brushes
        stats = New statistics_brushes
    End Sub
End Class

Public Class flightview_brushes
    Public Property background As Brush
    Public Property water As RadialGradientBrush

    Public Property text_ocean As Brush
    Public Property text_sea As Brush
    Public Property city As Brush

    Public Property label_city As Brush
    Public Property capitol As Brush
    Public Property label_capitol As Brush
    Public Property blue_airport As Brush
    Public Property blue_airport_text As Brush
    Public Property magenta_airport As Brush
    Public Property magenta_airport_text As Brush

    Public Property delay As Brush
    Public Property ontime As Brush
    Public Property label_white As Brush
    Public Property label_aqua As Brush
    Public Property white_airport As Brush
    Public Property aircraft As Brush
    Public Property aircraft_dark As Brush
    Public Property selAircraft As Brush

    Public Property waypoint As Brush

    ''' <summary>
    ''' Every brush in this group is created and frozen in this constructor. The properties stay
    ''' settable, so a caller can later swap in a different brush.
    ''' </summary>
    Public Sub New()
        background = New SolidColorBrush(Color.FromRgb(CByte(230), CByte(230), CByte(230)))
        ' A frozen brush skips change notifications and can be read from any thread. CanFreeze is
        ' checked first because Freeze throws on an object that cannot be frozen.
        If background.CanFreeze = True Then background.Freeze()

        ' Two stops: opaque near-white at the centre and a quarter-opaque blue (alpha 64 of 255)
        ' at offset 0.65. Past 0.65 the last colour holds.
        Dim gsc As New GradientStopCollection
        gsc.Add(New GradientStop(Color.FromArgb(CByte(255), CByte(241), CByte(246), CByte(250)), 0))
        gsc.Add(New GradientStop(Color.FromArgb(CByte(64), CByte(190), CByte(212), CByte(230)), 0.65))
        water = New RadialGradientBrush(gsc)
        ' With RadiusX and RadiusY at 1 in the default box-relative units, the gradient reaches a
        ' full box width from the centre. An edge midpoint, 0.5 away, sits at offset 0.5, about
        ' 77% of the way (0.5 / 0.65) to the blue stop. A corner, about 0.71 away, lies past 0.65
        ' and takes the plain blue.
        water.Center = New Point(0.5, 0.5)
        water.RadiusX = 1
        water.RadiusY = 1
        water.GradientOrigin = New Point(0.5, 0.5)

        If water.CanFreeze = True Then water.Freeze()

        text_ocean = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(54), CByte(101), CByte(140)))

        If text_ocean.CanFreeze = True Then text_ocean.Freeze()

        text_sea = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(118), CByte(164), CByte(202)))
        If text_sea.CanFreeze = True Then text_sea.Freeze()

        city = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(96), CByte(96), CByte(96)))
        If city.CanFreeze = True Then city.Freeze()
        label_city = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(32), CByte(32), CByte(32)))
        If label_city.CanFreeze = True Then label_city.Freeze()

        capitol = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(125), CByte(20), CByte(30)))
        capitol.Freeze()
        label_capitol = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(59), CByte(9), CByte(15)))
        If label_capitol.CanFreeze = True Then label_capitol.Freeze()

        blue_airport = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(56), CByte(96), CByte(131)))
        If blue_airport.CanFreeze = True Then blue_airport.Freeze()

        blue_airport_text = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(32), CByte(57), CByte(77)))
        If blue_airport_text.CanFreeze = True Then blue_airport_text.Freeze()

        magenta_airport = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(101), CByte(61), CByte(111)))
        If magenta_airport.CanFreeze = True Then magenta_airport.Freeze()

        magenta_airport_text = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(56), CByte(34), CByte(62)))
        If magenta_airport_text.CanFreeze = True Then magenta_airport_text.Freeze()

        delay = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(191), CByte(30), CByte(45)))
        If delay.CanFreeze = True Then delay.Freeze()

        ontime = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(10), CByte(128), CByte(59)))
        If ontime.CanFreeze = True Then ontime.Freeze()

        ' Alpha 128 of 255 makes this brush about half transparent, so whatever is drawn beneath
        ' stays visible. label_aqua below uses the same alpha.
        label_white = New SolidColorBrush(Color.FromArgb(CByte(128), CByte(225), CByte(225), CByte(225)))
        If label_white.CanFreeze = True Then label_white.Freeze()

        label_aqua = New SolidColorBrush(Color.FromArgb(CByte(128), CByte(0), CByte(111), CByte(222)))
        If label_aqua.CanFreeze = True Then label_aqua.Freeze()

        white_airport = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(254), CByte(251), CByte(255)))
        If white_airport.CanFreeze = True Then white_airport.Freeze()

        aircraft = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(213), CByte(115), CByte(119)))
        If aircraft.CanFreeze = True Then aircraft.Freeze()

        aircraft_dark = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(213), CByte(115), CByte(119)))
        If aircraft_dark.CanFreeze = True Then aircraft_dark.Freeze()

        selAircraft = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(227), CByte(225), CByte(128)))
        If selAircraft.CanFreeze = True Then selAircraft.Freeze()

        waypoint = New SolidColorBrush(Color.FromArgb(CByte(255), CByte(83), CByte(135), CByte(181)))
        If waypoint.CanFreeze = True Then waypoint.Freeze()


    End Sub
End Class

Public Class statistics_brushes
    Public Property normal As Brush
    Public Property selected As Brush
    Public Property highlighted As Brush

    Public Property text As Brush
    Public Property text_dark As Brush
    Public Property text_light As Brush

    Public Property base As Brush
    Public Property green_very_light As Brush
    Public Property green_light As Brush
    Public Property green_dark As Brush

    Public Property blue_very_light As Brush
    Public Property blue_light As Brush
    Public Property blue_dark As Brush

    Public Property highlight As RadialGradientBrush

    ''' <summary>
    ''' Same pattern as flightview_brushes: each brush gets an opaque RGB colour from FromRgb and is
    ''' frozen before the next is made.
    ''' </summary>
    Public Sub New()
        normal = New SolidColorBrush(Color.FromRgb(CByte(210), CByte(210), CByte(210)))
        If normal.CanFreeze = True Then normal.Freeze()
        selected = New SolidColorBrush(Color.FromRgb(CByte(164), CByte(164), CByte(164)))
        If selected.CanFreeze = True Then selected.Freeze()
        highlighted = New SolidColorBrush(Color.FromRgb(CByte(142), CByte(199), CByte(239)))
        If highlighted.CanFreeze = True Then highlighted.Freeze()

        text = New SolidColorBrush(Color.FromRgb(CByte(95), CByte(95), CByte(95)))
        If text.CanFreeze = True Then text.Freeze()
        text_dark = New SolidColorBrush(Color.FromRgb(CByte(45), CByte(45), CByte(45)))
        If text_dark.CanFreeze = True Then text_dark.Freeze()
        text_light = New SolidColorBrush(Color.FromRgb(CByte(254), CByte(251), CByte(255)))
        If text_light.CanFreeze = True Then text_light.Freeze()

        base = New SolidColorBrush(Color.FromRgb(CByte(245), CByte(245), CByte(245)))
        If base.CanFreeze = True Then base.Freeze()

        green_very_light = New SolidColorBrush(Color.FromRgb(CByte(224), CByte(251), CByte(236)))
        If green_very_light.CanFreeze = True Then green_very_light.Freeze()
        green_light = New SolidColorBrush(Color.FromRgb(CByte(16), CByte(200), CByte(92)))
        If green_light.CanFreeze = True Then green_light.Freeze()
        green_dark = New SolidColorBrush(Color.FromRgb(CByte(10), CByte(128), CByte(59)))
        If green_dark.CanFreeze = True Then green_dark.Freeze()

        blue_very_light = New SolidColorBrush(Color.FromRgb(CByte(235), CByte(249), CByte(254)))
        If blue_very_light.CanFreeze = True Then blue_very_light.Freeze()
        blue_light = New SolidColorBrush(Color.FromRgb(CByte(43), CByte(158), CByte(238)))
        If blue_light.CanFreeze = True Then blue_light.Freeze()
        blue_dark = New SolidColorBrush(Color.FromRgb(CByte(15), CByte(117), CByte(188)))
        If blue_dark.CanFreeze = True Then blue_dark.Freeze()

        ' Both stops are a quarter opaque (alpha 64): white at offset 0 fading to black at offset
        ' 1. The brush therefore lightens or darkens what lies beneath rather than covering it.
        Dim gs As New GradientStopCollection
        gs.Add(New GradientStop(Color.FromArgb(CByte(64), CByte(255), CByte(255), CByte(255)), 0))
        gs.Add(New GradientStop(Color.FromArgb(CByte(64), CByte(0), CByte(0), CByte(0)), 1))
        highlight = New RadialGradientBrush(gs)
        ' Centre and origin sit near the top-left at (0.1, 0.1). The box middle is about 0.57 away
        ' and gets a colour about 57% toward the black stop. The far corner, about 1.27 away, lies
        ' past offset 1 and takes the plain dark stop.
        highlight.Center = New Point(0.1, 0.1)
        highlight.RadiusX = 1
        highlight.RadiusY = 1
        highlight.GradientOrigin = New Point(0.1, 0.1)
        highlight.GradientStops = gs
        ' The rotation pivots on the same (0.1, 0.1) point as the centre and origin, in the
        ' brush's box-relative coordinates.
        highlight.RelativeTransform = New RotateTransform(45, 0.1, 0.1)
        If highlight.CanFreeze = True Then highlight.Freeze()


    End Sub
End Class
End Namespace
