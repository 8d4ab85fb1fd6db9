Imports System.Xml.Serialization

Namespace fltinfo
''' <summary>
''' Root of Data\information.xml: the airports, airlines and aircraft that the schedules name, with
''' the country tail-number rules and the equipment fallbacks.
''' </summary>
<Serializable()>
Public Class default_information
    ''' <summary>
    ''' Each list starts empty, so a list missing from the file reads as an empty list, not Nothing.
    ''' </summary>
    Public Property airports As New List(Of airport_information)
    Public Property airlines As New List(Of airline_information)
    Public Property aircraft As New List(Of aircraft_information)
    Public Property country_rules As New List(Of utlGlobal.country_information)
    Public Property fallbacks As New List(Of utlGlobal.fallback_information)
End Class

''' <summary>
''' Ramp counts of an airport by parking size.
''' </summary>
<Serializable()>
Public Class parking_information
    Inherits utlGlobal.parking
End Class

''' <summary>
''' An airport as read from information.xml or an add-on schedule. The properties marked XmlIgnore
''' are filled at run time and are not written to or read from the XML.
''' </summary>
<Serializable()>
Public Class airport_information
    Inherits PropertyChange
    Implements ICloneable

    ''' <summary>
    ''' flight_plan uses icao as the ident of the airport's own leg, so a plan from or to this
    ''' airport carries it as its first or last waypoint.
    ''' </summary>
    Public Property icao As String = String.Empty
    Public Property iata As String = String.Empty
    Public Property name As String = String.Empty
    Public Property city As String = String.Empty
    Public Property state As String = String.Empty
    Public Property country As String = String.Empty
    Public Property iso As String = String.Empty
    Public Property isoTZ As String = String.Empty
    Public Property location_name As String = String.Empty
    Public Property alt As Integer
    Public Property loc As New AviationMath.Location
    Public Property hasIntl As Boolean
    Public Property isLarge As Boolean
    Public Property radioNavAid As Boolean
    Public Property defaultSet As Boolean
    Public Property inSim As Boolean
    Public Property maxRwyLen As Integer
    Public Property subMode As Integer
    ''' <summary>
    ''' Clone copies the three ramp counts into a new parking_information, so a clone's counts can
    ''' change without touching the original's.
    ''' </summary>
    Public Property parking As New parking_information
    ''' <summary>
    ''' Pipe-separated ICAO codes of the general-aviation destinations of each ramp size.
    ''' </summary>
    Public Property smlDestinations As String
        Get
            Return _smlDestinations
        End Get
        Set(value As String)
            ' Setting the string drops the cached list, so the next read of smlDest splits the new
            ' value. The medium and large strings below work the same way.
            _smlDestinations = value
            _smlDest = Nothing
        End Set
    End Property
    Private _smlDestinations As String = String.Empty
    Public Property medDestinations As String
        Get
            Return _medDestinations
        End Get
        Set(value As String)
            _medDestinations = value
            _medDest = Nothing
        End Set
    End Property
    Private _medDestinations As String = String.Empty
    Public Property lrgDestinations As String
        Get
            Return _lrgDestinations
        End Get
        Set(value As String)
            _lrgDestinations = value
            _lrgDest = Nothing
        End Set
    End Property
    Private _lrgDestinations As String = String.Empty

    ''' <summary>
    ''' The destination strings as lists, made on first use; callers may shuffle or trim them.
    ''' </summary>
    <XmlIgnore> Public ReadOnly Property smlDest As List(Of String)
        Get
            ' The list is built on the first read and then kept. The list itself is returned, so a
            ' caller's shuffle or removal lasts until the string is set again.
            If _smlDest Is Nothing Then _smlDest = split_codes(_smlDestinations)
            Return _smlDest
        End Get
    End Property
    Private _smlDest As List(Of String)
    <XmlIgnore> Public ReadOnly Property medDest As List(Of String)
        Get
            If _medDest Is Nothing Then _medDest = split_codes(_medDestinations)
            Return _medDest
        End Get
    End Property
    Private _medDest As List(Of String)
    <XmlIgnore> Public ReadOnly Property lrgDest As List(Of String)
        Get
            If _lrgDest Is Nothing Then _lrgDest = split_codes(_lrgDestinations)
            Return _lrgDest
        End Get
    End Property
    Private _lrgDest As List(Of String)

    ''' <summary>
    ''' Run-time state: the METAR flight category, the distance from the user and whether
    ''' touch-and-go traffic was set up here.
    ''' </summary>
    <XmlIgnore> Public Property fltCategory As String = String.Empty
    <XmlIgnore> Public Property dist As Double
    <XmlIgnore> Public Property tgSet As Boolean

    ''' <summary>
    ''' For example, " EGLL| |LFPG " splits into " EGLL", " ", "LFPG ". These trim to "EGLL", "",
    ''' "LFPG", and the empty entry is dropped, leaving two codes. A null, empty or all-blank string
    ''' gives an empty list.
    ''' </summary>
    Private Shared Function split_codes(codes As String) As List(Of String)
        If String.IsNullOrWhiteSpace(codes) Then Return New List(Of String)
        Return codes.Split("|"c).Select(Function(c) c.Trim).Where(Function(c) c <> String.Empty).ToList
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone shares every reference field with the original. The steps below give the
        ' clone its own location and parking. They also null its cached destination lists, so the
        ' clone splits the strings afresh on first read rather than sharing a list a caller may
        ' have shuffled or trimmed. The strings and the run-time fields are copied as they stand.
        Dim apt As airport_information = DirectCast(MemberwiseClone(), airport_information)
        apt.loc = loc.Clone
        apt.parking = New parking_information With {.sml_ramp = parking.sml_ramp, .med_ramp = parking.med_ramp, .lrg_ramp = parking.lrg_ramp}
        apt._smlDest = Nothing
        apt._medDest = Nothing
        apt._lrgDest = Nothing
        Return apt
    End Function
End Class

<Serializable()>
Public Class airline_information
    Implements ICloneable

    Public Property code As String = String.Empty
    Public Property name As String = String.Empty
    Public Property iata As String = String.Empty
    Public Property callsign As String = String.Empty
    Public Property country As String = String.Empty
    Public Property isDomestic As Boolean
    Public Property hasLeft As Boolean
    Public Property index As Integer
    ''' <summary>
    ''' Tail-number rules of the airline.
    ''' </summary>
    Public Property rules As New List(Of String)

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim al As airline_information = DirectCast(MemberwiseClone(), airline_information)
        ' rules gets a new list holding the same strings, so adding or removing a rule on the
        ' clone leaves the original's list as it was. The other properties are strings, booleans
        ' and an integer, which need no deeper copy.
        al.rules = New List(Of String)(rules)
        Return al
    End Function
End Class

<Serializable()>
Public Class aircraft_information
    Implements ICloneable

    Public Property code As String = String.Empty
    Public Property name As String = String.Empty
    Public Property useCode As String = String.Empty
    Public Property rwyType As String = String.Empty
    Public Property crzSpd As Integer
    Public Property crzAlt As Integer
    Public Property range As Integer
    Public Property minRunway As Integer
    Public Property radius As Integer
    Public Property drawSize As Integer
    Public Property useProc As Boolean
    Public Property useRNAV As Boolean
    Public Property useLow As Boolean

    Public Function Clone() As Object Implements ICloneable.Clone
        ' A shallow copy is enough here: every property is a string, an integer or a boolean.
        Return MemberwiseClone()
    End Function
End Class

''' <summary>
''' An add-on schedule (Schedules\*.xml): its own airports, airlines and aircraft, and its flights
''' as lines in the schedule file's layout, which create_flight_schedule turns into flight.
''' </summary>
<Serializable()>
Public Class addon_schedule
    Public Property name As String = String.Empty
    Public Property airports As New List(Of airport_information)
    Public Property airlines As New List(Of airline_information)
    Public Property aircraft As New List(Of aircraft_information)
    Public Property schedule As New List(Of String)
    ''' <summary>
    ''' flight is not part of the XML. It stays empty after loading until create_flight_schedule is
    ''' called.
    ''' </summary>
    <XmlIgnore> Public Property flight As New List(Of flight_schedule)

    ''' <summary>
    ''' Each call replaces flight with a new list, so calling it twice does not duplicate flights.
    ''' Blank and whitespace-only lines are skipped. Each other line becomes one flight_schedule, in
    ''' the order of the file.
    ''' </summary>
    Public Sub create_flight_schedule()
        flight = New List(Of flight_schedule)
        For Each line In schedule
            If Not String.IsNullOrWhiteSpace(line) Then flight.Add(New flight_schedule(line))
        Next
    End Sub
End Class

<Serializable()>
Public Class addon_schedule_information
    Implements ICloneable

    Public Property name As String = String.Empty
    Public Property IsSelected As Boolean

    ''' <summary>
    ''' A shallow copy is enough, since both properties are a string and a boolean.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class
End Namespace
