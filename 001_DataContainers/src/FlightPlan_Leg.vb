''' <summary>
''' Holds one flight-plan leg: ident, location, via and region, with heading and distance starting
''' at negative infinity. The second constructor copies ident, a cloned location and via from a
''' plan_leg_information.
''' </summary>
Public Class FlightPlan_Leg

    Public Property ident As String = String.Empty
    Public Property loc As AviationMath.Location
    Public Property via As String = String.Empty
    Public Property region As String = String.Empty
    Public Property heading As Double = Double.NegativeInfinity
    Public Property distance As Double = Double.NegativeInfinity

    Public Sub New()

    End Sub
    Public Sub New(ByRef pli As fltinfo.plan_leg_information)
        ident = pli.ident
        loc = pli.loc.Clone
        via = pli.via
    End Sub

End Class
