Imports System.Xml.Serialization

Namespace fltinfo
''' <summary>
''' Root of a serialized schedule. The flight list is created with each instance, so a new schedule
''' has an empty list rather than Nothing.
''' </summary>
<Serializable()>
Public Class schedule_information
    Property version As Double = 1
    Property name As String = "Summer/Fall 2018"
    Property flight As New List(Of flight_schedule)

End Class

<Serializable()>
Public Class flight_schedule
    Implements ICloneable

    Property cCode As String = String.Empty  'company code
    Property oCode As String = String.Empty  'operating code
    Property fltnum As Integer = -1  'flight number
    Property eCode As String = String.Empty  'equipment code (aircraft type id)
    Property dep As String = String.Empty  'departure airport ident
    Property dep_iso As String = String.Empty  'departure airport ident
    Property dLocal As Integer = -1   'scheduled departure time (local) as DecimalTime format
    Property dZulu As Integer = -1   'scheduled departure time (Zulu) as DecimalTime format
    Property arr As String = String.Empty  'arrival airport ident
    Property arr_iso As String = String.Empty  'arrival airport ident
    Property aLocal As Integer = -1   'scheduled arrival time (local) as DecimalTime format
    Property aZulu As Integer = -1  'scheduled arrival time (Zulu) as DecimalTime format
    ''' <summary>
    ''' Properties marked XmlIgnore hold runtime state that XML serialization skips, so a flight
    ''' read back from XML has them at their defaults.
    ''' </summary>
    <XmlIgnore>
    Property pct As Integer = -1 'Probability of making the connection at the departure airport.  0 to 100, with -1 indicating 100% guarantee or no probability applicable.
    <XmlIgnore>
    Property idx As Integer = -1 'index value assigned for optimized DBGetFlightPtr_new() lookups
    <XmlIgnore>
    Property acftID As Integer = -1 'aircraft ID assigned to flight
    <XmlIgnore>
    Property pID As Integer = -1    'departure airport ID
    <XmlIgnore>
    Property nID As Integer = -1    'arrival airport ID
    <XmlIgnore>
    Property tailNumber As String = String.Empty    'tail number assigned to flight
    <XmlIgnore>
    Property haveSent As Boolean = False    'have info sent to GlobalConnect airport
    <XmlIgnore>
    Property neverMore As Boolean = False    'don't schedule flight again
    <XmlIgnore>
    Property sim As Boolean = False    'leg is loaded as a simulated flight
    ''' <summary>
    ''' Whether the carrier flies domestic only (its airline_information.isDomestic), which
    ''' utlActiveSimulator sets when it loads the schedule and its limit filter reads.
    ''' </summary>
    <XmlIgnore>
    Property carIsDomestic As Boolean = False

    Sub New()

    End Sub

    ''' <summary>
    ''' The raw layout is the same 13 fields, so this reads the record as the constructor below does.
    ''' </summary>
    Sub New(ByVal inString As String, ByVal loadRaw As Boolean)
        'Used by FPS_Init.LoadScheduleFromFile() to load flights from RAW data
        'already generated via ACS_GenerateSchedule() in AIETRAFFIC.asp.
        'Expected string format is:
        '    CA873|ca|873|333|LGA|ZPY|1150|700|SAN|ZPY|2014|655|-1
        Me.New(inString)
    End Sub

    ''' <summary>
    ''' Reads 13 fields: an ISO ident after each airport, with the aircraft ID at index 12.
    ''' </summary>
    Sub New(ByVal inString As String)
        'Used by FPS_schedule_mgt to load flights from DTF information via ACARS flight/DTF updates.
        'Expected string format is:
        '    US1892|US|1892|320|EWR|EWR|JFK|JFK|1100|1100|1224|1224|-1
        Dim e() As String = inString.Split("|")
        ' Split runs outside the Try, so Nothing input throws to the caller. A short record or a
        ' non-numeric field stops parsing silently at that field. Earlier fields keep their parsed
        ' values and later ones keep their defaults.
        Try
            cCode = e(0).Trim
            oCode = e(1).Trim
            fltnum = Integer.Parse(e(2))
            eCode = e(3).Trim
            dep = e(4).Trim
            dep_iso = e(5).Trim
            dLocal = Integer.Parse(e(6))
            dZulu = Integer.Parse(e(7))
            arr = e(8).Trim
            arr_iso = e(9).Trim
            aLocal = Integer.Parse(e(10))
            aZulu = Integer.Parse(e(11))
            acftID = Integer.Parse(e(12))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For the record shown above this gives "US|US(320) EWR to JFK". Trim throws if a code or
    ''' airport has been set to Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        'Used for ListboxItem.  If string contains a pipe character
        'then code assumes updated format.
        Return (cCode.Trim & "|" & oCode.Trim & "(" & eCode.Trim & ") " & dep.Trim & " to " & arr.Trim)
    End Function

    ''' <summary>
    ''' Every copied field is a value type or an immutable string, so member-wise copying gives an
    ''' independent flight. haveSent is not copied, so it starts False in the clone.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        'lets you do this:
        'Dim x As New flight_schedule
        'Dim y as flight_schedule = x.clone
        Dim M As New flight_schedule
        With M
            .cCode = Me.cCode
            .oCode = Me.oCode
            .fltnum = Me.fltnum
            .eCode = Me.eCode
            .dep = Me.dep
            .dep_iso = Me.dep_iso
            .dLocal = Me.dLocal
            .dZulu = Me.dZulu
            .arr = Me.arr
            .arr_iso = Me.arr_iso
            .aLocal = Me.aLocal
            .aZulu = Me.aZulu
            .pct = Me.pct
            .idx = Me.idx
            .acftID = Me.acftID
            .pID = Me.pID
            .nID = Me.nID
            .tailNumber = Me.tailNumber
            .neverMore = Me.neverMore
        End With
        Return M
    End Function
End Class

''' <summary>
''' Pairs an aircraft ID with its tail number. -1 and an empty string mean unassigned.
''' </summary>
Public Class tail_number_values
    Property acftID As Integer = -1 'aircraft ID
    Property tailNumber As String = String.Empty    'tail number
End Class

End Namespace
