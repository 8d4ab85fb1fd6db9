Namespace simulation
    ''' <summary>
    ''' Holds one flight as shown on a departure or arrival status board, and formats its values for
    ''' display. sb_fs_flight stores raw values, with -1 and the empty string marking unset fields.
    ''' Its read-only display_ properties turn those values into text: minute counts become a
    ''' weekday plus a 12- or 24-hour clock according to use24, and altitude, speed and heading
    ''' appear only in moving phases. Its setters raise no change notifications. sb_flight_info is a
    ''' plainer holder that keeps its times in a flight_times object and derives nothing.
    ''' </summary>
    Public Class sb_fs_flight
        Inherits DataContainers.PropertyChange

        Private _acID As String = String.Empty
        Private _tail As String = String.Empty
        ''' <summary>
        ''' car and oper start as Nothing; display_flight and display_flight_code read oper.code, so
        ''' oper must be assigned before either is used.
        ''' </summary>
        Private _car As fltinfo.airline_information
        Private _oper As fltinfo.airline_information
        ''' <summary>
        ''' -1 marks an unset flight number. It is still appended as is, so operator code ABC with
        ''' an unset number shows as ABC-1.
        ''' </summary>
        Private _fltNum As Integer = -1
        Private _equip_code As String = String.Empty
        Private _equip_name As String = String.Empty
        Private _equip_title As String = String.Empty
        Private _dep_city As String = String.Empty
        Private _dep_icao As String = String.Empty
        ''' <summary>
        ''' Minutes counted from the start of a Monday-based week, as read by display_dep_time; -1
        ''' until set.
        ''' </summary>
        Private _dep_time As Integer = -1
        Private _arr_city As String = String.Empty
        Private _arr_icao As String = String.Empty
        Private _arr_time As Integer = -1
        Private _display_city As String = String.Empty
        ''' <summary>
        ''' Minutes after midnight. display_sched_time removes whole days first, so values past one
        ''' day are accepted.
        ''' </summary>
        Private _sched_time As Integer = -1
        Private _zulu_sched As Integer = -1
        Private _zulu_land As Integer = -1
        ''' <summary>
        ''' Starts in sleep, which is outside the phases that show altitude, speed and heading, so
        ''' those stay blank until the status moves on.
        ''' </summary>
        Private _status As fltinfo.flight_phase = fltinfo.flight_phase.sleep
        Private _utlstatus As fltinfo.flight_phase = fltinfo.flight_phase.sleep
        Private _fsStatus As String = String.Empty
        Private _gate As String = String.Empty
        Private _runway As String = String.Empty
        ''' <summary>
        ''' Altitude, speed and heading start at -1, which their display properties treat as blank.
        ''' </summary>
        Private _alt As Integer = -1
        Private _ias As Integer = -1
        Private _hdg As Integer = -1
        Private _sbType As StatusBoardType = StatusBoardType.departure
        ''' <summary>
        ''' False selects the 12-hour form with an a or p suffix; True selects plain H:mm.
        ''' </summary>
        Private _use24 As Boolean = False

        ''' <summary>
        ''' Getter and setter pass the same array reference, so changes made through either side are
        ''' shared.
        ''' </summary>
        Private _fsFreq() As Byte
        ''' <summary>
        ''' Read by opacity to dim flights that are not present in the simulator.
        ''' </summary>
        Private _inSim As Boolean = False


        Public Property fsFreq As Byte()
            Get
                Return _fsFreq
            End Get
            Set(ByVal value As Byte())
                _fsFreq = value
            End Set
        End Property

        Public Property inSim As Boolean
            Get
                Return _inSim
            End Get
            Set(ByVal value As Boolean)
                _inSim = value
            End Set
        End Property

        Public Property acID As String
            Get
                Return _acID
            End Get
            Set(ByVal value As String)
                _acID = value
            End Set
        End Property

        Public Property tail As String
            Get
                Return _tail
            End Get
            Set(ByVal value As String)
                _tail = value
            End Set
        End Property

        Public Property car As fltinfo.airline_information
            Get
                Return _car
            End Get
            Set(ByVal value As fltinfo.airline_information)
                _car = value
            End Set
        End Property

        Public Property oper As fltinfo.airline_information
            Get
                Return _oper
            End Get
            Set(ByVal value As fltinfo.airline_information)
                _oper = value
            End Set
        End Property

        Public Property fltNum As Integer
            Get
                Return _fltNum
            End Get
            Set(ByVal value As Integer)
                _fltNum = value
            End Set
        End Property

        Public Property equip_code As String
            Get
                Return _equip_code
            End Get
            Set(ByVal value As String)
                _equip_code = value
            End Set
        End Property

        Public Property equip_name As String
            Get
                Return _equip_name
            End Get
            Set(ByVal value As String)
                _equip_name = value
            End Set
        End Property

        Public Property equip_title As String
            Get
                Return _equip_title
            End Get
            Set(ByVal value As String)
                _equip_title = value
            End Set
        End Property

        Public Property dep_city As String
            Get
                Return _dep_city
            End Get
            Set(ByVal value As String)
                _dep_city = value
            End Set
        End Property

        Public Property dep_icao As String
            Get
                Return _dep_icao
            End Get
            Set(ByVal value As String)
                _dep_icao = value
            End Set
        End Property

        Public Property dep_time As Integer
            Get
                Return _dep_time
            End Get
            Set(ByVal value As Integer)
                _dep_time = value
            End Set
        End Property

        Public Property arr_city As String
            Get
                Return _arr_city
            End Get
            Set(ByVal value As String)
                _arr_city = value
            End Set
        End Property

        Public Property arr_icao As String
            Get
                Return _arr_icao
            End Get
            Set(ByVal value As String)
                _arr_icao = value
            End Set
        End Property

        Public Property arr_time As Integer
            Get
                Return _arr_time
            End Get
            Set(ByVal value As Integer)
                _arr_time = value
            End Set
        End Property

        Public Property display_city As String
            Get
                Return _display_city
            End Get
            Set(ByVal value As String)
                _display_city = value
            End Set
        End Property

        Public Property sched_time As Integer
            Get
                Return _sched_time
            End Get
            Set(ByVal value As Integer)
                _sched_time = value
            End Set
        End Property

        Public Property zulu_sched As Integer
            Get
                Return _zulu_sched
            End Get
            Set(ByVal value As Integer)
                _zulu_sched = value
            End Set
        End Property

        Public Property zulu_land As Integer
            Get
                Return _zulu_land
            End Get
            Set(ByVal value As Integer)
                _zulu_land = value
            End Set
        End Property

        Public Property status As fltinfo.flight_phase
            Get
                Return _status
            End Get
            Set(ByVal value As fltinfo.flight_phase)
                _status = value
            End Set
        End Property

        Public Property utlstatus As fltinfo.flight_phase
            Get
                Return _utlstatus
            End Get
            Set(ByVal value As fltinfo.flight_phase)
                _utlstatus = value
            End Set
        End Property

        Public Property fsStatus As String
            Get
                Return _fsStatus
            End Get
            Set(ByVal value As String)
                _fsStatus = value
            End Set
        End Property

        Public Property gate As String
            Get
                Return _gate
            End Get
            Set(ByVal value As String)
                _gate = value
            End Set
        End Property

        Public Property runway As String
            Get
                Return _runway
            End Get
            Set(ByVal value As String)
                _runway = value
            End Set
        End Property

        Public Property alt As Integer
            Get
                Return _alt
            End Get
            Set(ByVal value As Integer)
                _alt = value
            End Set
        End Property

        Public Property ias As Integer
            Get
                Return _ias
            End Get
            Set(ByVal value As Integer)
                _ias = value
            End Set
        End Property

        Public Property hdg As Integer
            Get
                Return _hdg
            End Get
            Set(ByVal value As Integer)
                _hdg = value
            End Set
        End Property

        Public Property sbType As StatusBoardType
            Get
                Return _sbType
            End Get
            Set(ByVal value As StatusBoardType)
                _sbType = value
            End Set
        End Property

        Public Property use24 As Boolean
            Get
                Return _use24
            End Get
            Set(ByVal value As Boolean)
                _use24 = value
            End Set
        End Property

        ''' <summary>
        ''' The code XXX yields GA. Any other operator code is joined to the flight number, for
        ''' example code ABC and fltNum 123 give ABC123.
        ''' </summary>
        Public ReadOnly Property display_flight As String
            Get
                If oper.code <> "XXX" Then
                    Dim s As String = oper.code & fltNum.ToString
                    Return s
                Else
                    Return "GA"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same as display_flight, except that the XXX case shows the trimmed tail instead of GA.
        ''' </summary>
        Public ReadOnly Property display_flight_code As String
            Get
                If oper.code <> "XXX" Then
                    Dim s As String = oper.code & fltNum.ToString
                    Return s
                Else
                    Return tail.Trim
                End If
            End Get
        End Property

        ''' <summary>
        ''' sched_time is minutes after midnight. Whole days are removed, and the remainder is split
        ''' into hours and minutes. For example, 1530 becomes 90, shown as 1:30 with use24 or as
        ''' 1:30a without it.
        ''' </summary>
        Public ReadOnly Property display_sched_time As String
            Get
                Dim hours As Integer
                Dim scheddtime As Integer = sched_time

                ' The >= test reduces exactly 1440 to 0, so hours here always fall in 0 to 23.
                While scheddtime >= 1440
                    scheddtime = scheddtime - 1440
                End While

                Dim minutes As Integer

                ' VB's / returns a Double and Fix truncates it toward zero, so 90 gives hours 1;
                ' the remainder, 30, becomes minutes.
                hours = Fix(scheddtime / 60)
                minutes = scheddtime - (hours * 60)
                Dim r As String
                If use24 Then
                    r = hours.ToString + ":" + minutes.ToString("00")
                Else
                    Dim t As String = "a"
                    ' 12-hour mapping: 0 becomes 12a, 1 to 11 keep a, 12 becomes 12p, and 13 to 23
                    ' lose 12 and take p, so 18:05 shows as 6:05p.
                    If hours >= 13 Then
                        If hours = 24 Then
                            t = "a"
                            hours = 12
                        Else
                            t = "p"
                            hours = hours - 12
                        End If
                    Else
                        If hours = 0 Then
                            t = "a"
                            hours = 12
                        ElseIf hours = 12 Then
                            t = "p"
                        End If
                    End If
                    r = hours.ToString + ":" + minutes.ToString("00") + t
                End If
                Return r
            End Get
        End Property

        Public ReadOnly Property display_alt As String
            Get
                ' Altitude is shown only in taxi_out, enroute and taxi_in, and only when positive,
                ' so 0 or the -1 default stays blank. The format drops leading zeros but keeps at
                ' least one digit.
                Select Case status
                    Case fltinfo.flight_phase.taxi_out, fltinfo.flight_phase.enroute, fltinfo.flight_phase.taxi_in
                        If alt > 0 Then
                            Return alt.ToString("####0")
                        Else
                            Return String.Empty
                        End If
                    Case Else
                        Return String.Empty
                End Select
            End Get
        End Property

        Public ReadOnly Property display_ias As String
            Get
                ' Same phase and positivity rule as display_alt, applied to indicated airspeed
                ' with up to three digits and no leading zeros.
                Select Case status
                    Case fltinfo.flight_phase.taxi_out, fltinfo.flight_phase.enroute, fltinfo.flight_phase.taxi_in
                        If ias > 0 Then
                            Return ias.ToString("##0")
                        Else
                            Return String.Empty
                        End If
                    Case Else
                        Return String.Empty
                End Select
            End Get
        End Property

        Public ReadOnly Property display_hdg As String
            Get
                Select Case status
                    Case fltinfo.flight_phase.taxi_out, fltinfo.flight_phase.enroute, fltinfo.flight_phase.taxi_in
                        ' Unlike altitude and speed, a heading of 0 is shown. Values are padded to
                        ' three digits, so 5 shows as 005; only negative values such as the -1
                        ' default stay blank.
                        If hdg >= 0 Then
                            Return hdg.ToString("000")
                        Else
                            Return String.Empty
                        End If
                    Case Else
                        Return String.Empty
                End Select
            End Get
        End Property

        ''' <summary>
        ''' dep_time counts minutes from Monday 00:00 at 1440 minutes per day. The range picks the
        ''' weekday, and any value from 8640 up, or below 0, falls to sun. Example: 4500 is thu;
        ''' reduced to 180, it gives thu 3:00a, or thu 3:00 with use24.
        ''' </summary>
        Public ReadOnly Property display_dep_time As String
            Get
                Dim day As String = String.Empty
                Dim depdtime As Integer = dep_time

                Select Case depdtime
                    Case 0 To 1439
                        day = "mon"
                    Case 1440 To 2879
                        day = "tue"
                    Case 2880 To 4319
                        day = "wed"
                    Case 4320 To 5759
                        day = "thu"
                    Case 5760 To 7199
                        day = "fri"
                    Case 7200 To 8639
                        day = "sat"
                    Case Else
                        day = "sun"
                End Select

                ' The > test leaves an exact day multiple at 1440 rather than 0. So 2880 gives
                ' hours 24, shown as wed 24:00 in 24-hour form and as wed 12:00a in 12-hour form
                ' through the hours = 24 branch.
                While depdtime > 1440
                    depdtime = depdtime - 1440
                End While

                Dim hours As Integer
                Dim minutes As Integer
                Dim speriod As String

                ' Fix on the floating division truncates, so after reduction 1530 gives hours 1
                ' and minutes 30.
                hours = Fix(depdtime / 60)
                minutes = depdtime - (hours * 60)
                If use24 Then
                    speriod = hours.ToString + ":" + minutes.ToString("00")
                Else
                    Dim t As String = "a"
                    If hours >= 13 Then
                        If hours = 24 Then
                            t = "a"
                            hours = 12
                        Else
                            t = "p"
                            hours = hours - 12
                        End If
                    Else
                        If hours = 0 Then
                            t = "a"
                            hours = 12
                        ElseIf hours = 12 Then
                            t = "p"
                        End If
                    End If
                    speriod = hours.ToString + ":" + minutes.ToString("00") + t
                End If

                Return day + " " + speriod
            End Get
        End Property

        ''' <summary>
        ''' Applies the same weekday ranges, day reduction and clock formatting as display_dep_time
        ''' to arr_time, including the 1440 case that yields hours 24.
        ''' </summary>
        Public ReadOnly Property display_arr_time As String
            Get
                Dim day As String = String.Empty
                Dim arrdtime As Integer = arr_time

                Select Case arrdtime
                    Case 0 To 1439
                        day = "mon"
                    Case 1440 To 2879
                        day = "tue"
                    Case 2880 To 4319
                        day = "wed"
                    Case 4320 To 5759
                        day = "thu"
                    Case 5760 To 7199
                        day = "fri"
                    Case 7200 To 8639
                        day = "sat"
                    Case Else
                        day = "sun"
                End Select

                ' Matches display_dep_time's > comparison, so departure and arrival boards reduce
                ' day multiples the same way.
                While arrdtime > 1440
                    arrdtime = arrdtime - 1440
                End While


                Dim hours As Integer
                Dim minutes As Integer
                Dim speriod As String

                hours = Fix(arrdtime / 60)
                minutes = arrdtime - (hours * 60)
                If use24 Then
                    speriod = hours.ToString + ":" + minutes.ToString("00")
                Else
                    Dim t As String = "a"
                    If hours >= 13 Then
                        If hours = 24 Then
                            t = "a"
                            hours = 12
                        Else
                            t = "p"
                            hours = hours - 12
                        End If
                    Else
                        If hours = 0 Then
                            t = "a"
                            hours = 12
                        ElseIf hours = 12 Then
                            t = "p"
                        End If
                    End If
                    speriod = hours.ToString + ":" + minutes.ToString("00") + t
                End If

                Return day + " " + speriod
            End Get
        End Property


        ' UI rendering

        Public ReadOnly Property opacity As Double
            Get
                ' Flights present in the simulator are fully opaque, and the rest are drawn at 75
                ' percent.
                If inSim Then
                    Return 1.0
                Else
                    Return 0.75
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Plain holder with no base class and no notifications. times starts as a new flight_times
    ''' instance, so it is never Nothing by default, while car and oper stay Nothing until assigned.
    ''' </summary>
    Public Class sb_flight_info
        Private _acID As String = String.Empty
        Private _car As fltinfo.airline_information
        Private _oper As fltinfo.airline_information
        Private _fltNum As Integer = -1
        Private _equip_code As String = String.Empty
        Private _equip_name As String = String.Empty
        Private _display_city As String = String.Empty
        ''' <summary>
        ''' -1 marks an unset time; nothing in this class formats it.
        ''' </summary>
        Private _display_time As Integer = -1

        Private _times As New fltinfo.flight_times
        Private _status As fltinfo.flight_phase = fltinfo.flight_phase.sleep
        Private _fsStatus As String = String.Empty
        Private _tailNumber As String = String.Empty
        ''' <summary>
        ''' Defaults to departure, like sbType in sb_fs_flight.
        ''' </summary>
        Private _bType As StatusBoardType = StatusBoardType.departure

        Public Property acID As String
            Get
                Return _acID
            End Get
            Set(ByVal value As String)
                _acID = value
            End Set
        End Property

        Public Property car As fltinfo.airline_information
            Get
                Return _car
            End Get
            Set(ByVal value As fltinfo.airline_information)
                _car = value
            End Set
        End Property

        Public Property oper As fltinfo.airline_information
            Get
                Return _oper
            End Get
            Set(ByVal value As fltinfo.airline_information)
                _oper = value
            End Set
        End Property

        Public Property fltNum As Integer
            Get
                Return _fltNum
            End Get
            Set(ByVal value As Integer)
                _fltNum = value
            End Set
        End Property

        Public Property equip_code As String
            Get
                Return _equip_code
            End Get
            Set(ByVal value As String)
                _equip_code = value
            End Set
        End Property

        Public Property equip_name As String
            Get
                Return _equip_name
            End Get
            Set(ByVal value As String)
                _equip_name = value
            End Set
        End Property

        Public Property display_city As String
            Get
                Return _display_city
            End Get
            Set(ByVal value As String)
                _display_city = value
            End Set
        End Property

        Public Property display_time As Integer
            Get
                Return _display_time
            End Get
            Set(ByVal value As Integer)
                _display_time = value
            End Set
        End Property

        Public Property times As fltinfo.flight_times
            Get
                Return _times
            End Get
            Set(ByVal value As fltinfo.flight_times)
                _times = value
            End Set
        End Property

        Public Property status As fltinfo.flight_phase
            Get
                Return _status
            End Get
            Set(ByVal value As fltinfo.flight_phase)
                _status = value
            End Set
        End Property

        Public Property fsStatus As String
            Get
                Return _fsStatus
            End Get
            Set(ByVal value As String)
                _fsStatus = value
            End Set
        End Property

        Public Property tailNumber As String
            Get
                Return _tailNumber
            End Get
            Set(ByVal value As String)
                _tailNumber = value
            End Set
        End Property

        Public Property bType As StatusBoardType
            Get
                Return _bType
            End Get
            Set(ByVal value As StatusBoardType)
                _bType = value
            End Set
        End Property
    End Class
End Namespace
