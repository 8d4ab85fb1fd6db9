' Builds the fixed set of WPF pens used for drawing, split into a flight-view set and a statistics
' set that DrawingPens creates together and exposes through globe and stats. Each constructor runs
' the same steps for every pen: make a solid brush from an ARGB color, wrap it in a Pen of a given
' thickness, set any cap or dash style, then freeze it. A frozen pen and its brush become
' read-only, which lets WPF skip change tracking and lets any thread read them. The properties
' keep public setters, so a caller can swap in a whole new pen but cannot alter a frozen one in
' place.
Imports System.Windows.Media

Namespace drawing_objects

''' <summary>
''' Both pen sets are built as soon as this object is constructed, so globe and stats are never
''' Nothing unless a caller assigns Nothing to them later.
''' </summary>
Public Class DrawingPens
    Public Property globe As flightview_pens
    Public Property stats As statistics_pens
    Public Sub New()
        globe = New flightview_pens
        stats = New statistics_pens
    End Sub
End Class
''' <summary>
''' Each pen here is its own instance, even where two pens share a color, so replacing one property
''' leaves the others unchanged.
''' </summary>
Public Class flightview_pens
    Public Property black_outline As Pen
    Public Property outline As Pen
    Public Property grid As Pen
    Public Property city As Pen
    Public Property capitol As Pen
    Public Property blue_airport As Pen
    Public Property blue_airport_text As Pen
    Public Property magenta_airport As Pen
    Public Property magenta_airport_text As Pen
    Public Property runway As Pen
    Public Property runway_background_magenta As Pen
    Public Property runway_background_blue As Pen
    Public Property white05 As Pen
    Public Property borderThick As Pen
    Public Property borderThin As Pen
    Public Property aircraft As Pen
    Public Property aircraft_dark As Pen
    Public Property selAircraft As Pen
    Public Property planThick As Pen
    Public Property planThin As Pen
    Public Property border_1 As Pen
    Public Property border_2 As Pen
    Public Property border_3 As Pen
    Public Property border_inner As Pen

    ''' <summary>
    ''' Thicknesses are in WPF device-independent units of 1/96 inch. Every style setting must come
    ''' before Freeze, because setting a property on a frozen pen throws InvalidOperationException.
    ''' </summary>
    Public Sub New()
        '' Black Outline ''
        black_outline = New Pen(New SolidColorBrush(Color.FromArgb(255, 0, 0, 0)), 0.5)
        ' A brush built from a plain color can always be frozen, so this check passes. It still
        ' guards the pattern if a brush that cannot be frozen is ever used here.
        If black_outline.CanFreeze Then
            black_outline.Freeze()
        End If
        '' Outline ''
        outline = New Pen(New SolidColorBrush(Color.FromArgb(255, 191, 191, 191)), 0.5)
        If outline.CanFreeze Then
            outline.Freeze()
        End If
        '' Grid ''
        grid = New Pen(New SolidColorBrush(Color.FromArgb(128, 128, 128, 128)), 0.25)
        ' An alpha of 128 out of 255 draws the grid at about 50% opacity, so whatever was drawn
        ' beneath it stays visible.
        If grid.CanFreeze Then
            grid.Freeze()
        End If
        '' City Outline ''
        city = New Pen(New SolidColorBrush(Color.FromArgb(255, 32, 32, 32)), 1)
        If city.CanFreeze Then
            city.Freeze()
        End If
        '' Capitol Outline ''
        capitol = New Pen(New SolidColorBrush(Color.FromArgb(255, 37, 6, 9)), 1)
        If capitol.CanFreeze Then
            capitol.Freeze()
        End If
        '' Blue Airport Outline ''
        blue_airport = New Pen(New SolidColorBrush(Color.FromArgb(255, 56, 96, 131)), 1)
        If blue_airport.CanFreeze Then
            blue_airport.Freeze()
        End If
        '' Blue Airport Text ''
        blue_airport_text = New Pen(New SolidColorBrush(Color.FromArgb(255, 32, 57, 77)), 2)
        If blue_airport_text.CanFreeze Then
            blue_airport_text.Freeze()
        End If
        '' Magenta Airport Outline ''
        magenta_airport = New Pen(New SolidColorBrush(Color.FromArgb(255, 56, 34, 62)), 1)
        If magenta_airport.CanFreeze Then
            magenta_airport.Freeze()
        End If
        '' Magenta Airport Text ''
        magenta_airport_text = New Pen(New SolidColorBrush(Color.FromArgb(255, 56, 34, 62)), 2)
        ' This pen uses the same color as magenta_airport and differs only in thickness, 2 instead
        ' of 1.
        If magenta_airport_text.CanFreeze Then
            magenta_airport_text.Freeze()
        End If
        '' Runway Outline ''
        runway = New Pen(New SolidColorBrush(Color.FromArgb(255, 255, 255, 255)), 1.25)
        If runway.CanFreeze Then
            runway.Freeze()
        End If
        '' Runway Background, Magenta ''
        runway_background_magenta = New Pen(New SolidColorBrush(Color.FromRgb(101, 61, 111)), 3)
        ' Square caps extend the stroke by half its thickness past each endpoint. With thickness
        ' 3, each end reaches 1.5 units beyond the given point, where flat caps would stop exactly
        ' at it.
        runway_background_magenta.StartLineCap = PenLineCap.Square
        runway_background_magenta.EndLineCap = PenLineCap.Square
        ' Color.FromRgb sets alpha to 255, so this color is fully opaque, the same as
        ' FromArgb(255, ...).
        If runway_background_magenta.CanFreeze Then
            runway_background_magenta.Freeze()
        End If
        '' Runway Background, Blue ''
        runway_background_blue = New Pen(New SolidColorBrush(Color.FromRgb(56, 96, 131)), 3)
        runway_background_blue.StartLineCap = PenLineCap.Square
        runway_background_blue.EndLineCap = PenLineCap.Square
        ' The color 56, 96, 131 matches blue_airport, but this pen is 3 thick with square caps
        ' instead of 1 thick with flat caps.
        If runway_background_blue.CanFreeze Then
            runway_background_blue.Freeze()
        End If
        '' White05 ''
        white05 = New Pen(New SolidColorBrush(Color.FromArgb(255, 255, 255, 255)), 0.5)
        If white05.CanFreeze Then
            white05.Freeze()
        End If
        '' Border Thick ''
        borderThick = New Pen(New SolidColorBrush(Color.FromArgb(255, 160, 82, 45)), 3)
        If borderThick.CanFreeze Then
            borderThick.Freeze()
        End If
        '' Border Thin ''
        borderThin = New Pen(New SolidColorBrush(Color.FromArgb(255, 255, 215, 0)), 1)
        If borderThin.CanFreeze Then
            borderThin.Freeze()
        End If
        '' Aircraft Outline ''
        aircraft = New Pen(New SolidColorBrush(Color.FromArgb(255, 173, 52, 57)), 0.25)
        If aircraft.CanFreeze Then
            aircraft.Freeze()
        End If
        '' Aircraft Dark ''
        aircraft_dark = New Pen(New SolidColorBrush(Color.FromArgb(255, 213, 115, 119)), 0.5)
        If aircraft_dark.CanFreeze Then
            aircraft_dark.Freeze()
        End If
        '' Aircraft Selected Outline ''
        selAircraft = New Pen(New SolidColorBrush(Color.FromArgb(255, 200, 196, 0)), 0.5)
        If selAircraft.CanFreeze Then
            selAircraft.Freeze()
        End If
        '' Plan Thick ''
        planThick = New Pen(New SolidColorBrush(Color.FromArgb(255, 83, 135, 181)), 3)
        If planThick.CanFreeze Then
            planThick.Freeze()
        End If
        '' Plan Thin ''
        planThin = New Pen(New SolidColorBrush(Color.FromArgb(255, 255, 255, 255)), 1)
        ' The dash pattern is set before Freeze, since it cannot change afterwards. Dash lengths
        ' scale with thickness, so this 1-wide pen uses the base DashDot pattern.
        planThin.DashStyle = DashStyles.DashDot
        If planThin.CanFreeze Then
            planThin.Freeze()
        End If
        '' Border 1 ''
        border_1 = New Pen(New SolidColorBrush(Color.FromArgb(128, 210, 117, 131)), 1)
        ' border_1, border_2 and border_3 share one half-transparent color (alpha 128) and have
        ' thicknesses 1, 2 and 3. Where a stroke overlaps itself, for example at a corner, the
        ' alpha can stack and look darker.
        If border_1.CanFreeze Then
            border_1.Freeze()
        End If
        '' Border 2 ''
        border_2 = New Pen(New SolidColorBrush(Color.FromArgb(128, 210, 117, 131)), 2)
        If border_2.CanFreeze Then
            border_2.Freeze()
        End If
        '' Border 3 ''
        border_3 = New Pen(New SolidColorBrush(Color.FromArgb(128, 210, 117, 131)), 3)
        If border_3.CanFreeze Then
            border_3.Freeze()
        End If
        '' Inner Border''
        border_inner = New Pen(New SolidColorBrush(Color.FromArgb(255, 191, 191, 191)), 1)
        ' DashDotDot repeats a dash followed by two dots. It is set before freezing, like every
        ' other style property in this constructor.
        border_inner.DashStyle = DashStyles.DashDotDot
        If border_inner.CanFreeze Then
            border_inner.Freeze()
        End If
    End Sub
End Class

''' <summary>
''' The Green and Blue pens each form a ladder of four widths, 0.75, 1, 1.5 and 2, in one color
''' apiece. The digits in a name do not track the width exactly: Green05 and Blue05 are 0.75 wide,
''' not 0.5.
''' </summary>
Public Class statistics_pens
    Public Property Outline As Pen
    Public Property DarkBlue10 As Pen
    Public Property AxisLines As Pen
    Public Property AxisTicks As Pen
    Public Property Green05 As Pen
    Public Property Green10 As Pen
    Public Property Green15 As Pen
    Public Property Green20 As Pen
    Public Property Blue05 As Pen
    Public Property Blue10 As Pen
    Public Property Blue15 As Pen
    Public Property Blue20 As Pen
    Public Property Indicator As Pen

    ''' <summary>
    ''' The pens are independent, so the order they are built in, for example Green20 before
    ''' Green05, has no effect on the result.
    ''' </summary>
    Public Sub New()
        '' Outline ''
        Outline = New Pen(New SolidColorBrush(Color.FromArgb(255, 135, 141, 155)), 0.5)
        If Outline.CanFreeze Then
            Outline.Freeze()
        End If
        '' Dark Blue 10 ''
        DarkBlue10 = New Pen(New SolidColorBrush(Color.FromArgb(255, 15, 117, 188)), 1)
        ' DarkBlue10 has the same color and thickness as Blue10, yet it is a separate Pen object,
        ' so the two are never reference-equal.
        If DarkBlue10.CanFreeze Then
            DarkBlue10.Freeze()
        End If
        '' Axis Lines ''
        AxisLines = New Pen(New SolidColorBrush(Color.FromArgb(255, 128, 128, 128)), 1.5)
        ' AxisLines and AxisTicks share a mid-gray color and differ only in width, 1.5 against
        ' 0.75.
        If AxisLines.CanFreeze Then
            AxisLines.Freeze()
        End If
        '' Axis Ticks ''
        AxisTicks = New Pen(New SolidColorBrush(Color.FromArgb(255, 128, 128, 128)), 0.75)
        If AxisTicks.CanFreeze Then
            AxisTicks.Freeze()
        End If
        '' Green 20 ''
        Green20 = New Pen(New SolidColorBrush(Color.FromArgb(255, 10, 128, 59)), 2)
        If Green20.CanFreeze Then
            Green20.Freeze()
        End If
        '' Green 15 ''
        Green15 = New Pen(New SolidColorBrush(Color.FromArgb(255, 10, 128, 59)), 1.5)
        If Green15.CanFreeze Then
            Green15.Freeze()
        End If
        '' Green 10 ''
        Green10 = New Pen(New SolidColorBrush(Color.FromArgb(255, 10, 128, 59)), 1)
        If Green10.CanFreeze Then
            Green10.Freeze()
        End If
        '' Green 05 ''
        Green05 = New Pen(New SolidColorBrush(Color.FromArgb(255, 10, 128, 59)), 0.75)
        If Green05.CanFreeze Then
            Green05.Freeze()
        End If
        '' Blue 05 ''
        Blue05 = New Pen(New SolidColorBrush(Color.FromArgb(255, 15, 117, 188)), 0.75)
        If Blue05.CanFreeze Then
            Blue05.Freeze()
        End If
        '' Blue 10 ''
        Blue10 = New Pen(New SolidColorBrush(Color.FromArgb(255, 15, 117, 188)), 1)
        If Blue10.CanFreeze Then
            Blue10.Freeze()
        End If
        '' Blue 15 ''
        Blue15 = New Pen(New SolidColorBrush(Color.FromArgb(255, 15, 117, 188)), 1.5)
        If Blue15.CanFreeze Then
            Blue15.Freeze()
        End If
        '' Blue 20 ''
        Blue20 = New Pen(New SolidColorBrush(Color.FromArgb(255, 15, 117, 188)), 2)
        If Blue20.CanFreeze Then
            Blue20.Freeze()
        End If
        '' Indicator ''
        Indicator = New Pen(New SolidColorBrush(Color.FromArgb(255, 191, 30, 45)), 1)
        ' Indicator is the only pen in this set that uses the red color 191, 30, 45, at width 1.
        If Indicator.CanFreeze Then
            Indicator.Freeze()
        End If
    End Sub
End Class

End Namespace
