Namespace fltinfo
''' <summary>
''' One waypoint of a flight plan. hdg and dist are the course and distance from the previous leg.
''' </summary>
<Serializable()>
Public Class plan_leg_information
    Public Property ident As String = String.Empty
    Public Property loc As New AviationMath.Location
    Public Property via As String = String.Empty
    Public Property hdg As Double
    Public Property dist As Double

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Reads a leg of a .utp plan: ident, latitude, longitude, and for route legs (not procedure
    ''' legs) the airway it is flown by.
    ''' </summary>
    Public Sub New(ByRef rdr As IO.BinaryReader, isProcedure As Boolean)
        ident = rdr.ReadString
        loc = New AviationMath.Location(rdr.ReadDouble, rdr.ReadDouble)
        If Not isProcedure Then via = rdr.ReadString
    End Sub
End Class

''' <summary>
''' The legs a flight flies from its departure airport to its arrival airport, and their length in
''' nautical miles.
''' </summary>
Public Class flight_plan
    Public Property legs As New List(Of plan_leg_information)
    Public Property distance As Double

    ''' <summary>
    ''' A stored plan: departure, the SID, the route, the STAR, arrival.
    ''' </summary>
    Public Sub New(full As flight_plan_full, dep As airport_information, arr As airport_information)
        legs.Add(airport_leg(dep))
        If full.has_sid Then legs.AddRange(full.sid.legs)
        legs.AddRange(full.legs)
        If full.has_star Then legs.AddRange(full.star.legs)
        legs.Add(airport_leg(arr))
        measure()
    End Sub
    ''' <summary>
    ''' A direct plan from the departure airport to the arrival airport.
    ''' </summary>
    Public Sub New(dep As airport_information, arr As airport_information)
        legs.Add(airport_leg(dep))
        legs.Add(airport_leg(arr))
        measure()
    End Sub

    Private Shared Function airport_leg(apt As airport_information) As plan_leg_information
        Return New plan_leg_information With {.ident = apt.icao, .loc = apt.loc.Clone}
    End Function

    Private Sub measure()
        distance = 0
        For idx As Integer = 1 To legs.Count - 1
            distance += AviationMath.AviationMath.DistanceBetweenPoints(legs(idx - 1).loc, legs(idx).loc)
        Next
    End Sub
End Class

''' <summary>
''' Minutes of the week at which a flight passes each phase.
''' </summary>
Public Class phase_times
    Public Property load As Integer
    Public Property board As Integer
    Public Property depart As Integer
    Public Property takeoff As Integer
    Public Property land As Integer
    Public Property arrive As Integer
    Public Property complete As Integer
    Public Property cancel As Integer
    Public Property taxiOutAmount As Integer
    Public Property taxiInAmount As Integer
    Public Property emplaneAmount As Integer
    Public Property deplaneAmount As Integer
    Public Property schedDeparture As Integer
    Public Property schedArrival As Integer

    Friend Function Copy() As phase_times
        Return DirectCast(MemberwiseClone(), phase_times)
    End Function
End Class

''' <summary>
''' A flight's phase times in zulu and in local time, with the local offsets of its two airports.
''' </summary>
Public Class flight_times
    Implements ICloneable

    Public Property zulu As New phase_times
    Public Property local As New phase_times
    Public Property dOffset As Integer
    Public Property aOffset As Integer

    Public Function Clone() As Object Implements ICloneable.Clone
        Return New flight_times With {.zulu = zulu.Copy,
                                      .local = local.Copy,
                                      .dOffset = dOffset, .aOffset = aOffset}
    End Function
End Class

''' <summary>
''' Where an aircraft is: location, altitude, heading, speed and the share of its current leg flown.
''' </summary>
Public Class position
    Implements ICloneable

    Public Property loc As New AviationMath.Location
    Public Property alt As Integer
    Public Property hdg As Integer
    Public Property spd As Integer
    Public Property pct As Double

    Public Function Clone() As Object Implements ICloneable.Clone
        Return New position With {.loc = loc.Clone, .alt = alt, .hdg = hdg, .spd = spd, .pct = pct}
    End Function
End Class
End Namespace
