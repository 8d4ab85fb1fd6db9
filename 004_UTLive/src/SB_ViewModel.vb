' Backs a flight status board view: it follows the shared settings and simulator singletons,
' mirrors the simulator's board flights into an observable list, keeps that list sorted, tallies
' flights into status groups and shows the simulation clock converted to the selected airport's
' local time. The simulator's once-a-second event refreshes the clock and counts. Its
' board-updated event rebuilds the list from a snapshot on the UI dispatcher, re-sorts it and
' recounts. Changes to the selected airport and board type in the settings are pushed to the
' simulator. The sort column and direction are kept so each refresh reapplies the last choice, and
' airport search input is debounced through a one-shot dispatcher timer.
Imports System.Windows.Input

Public Class SB_ViewModel
    Inherits PropertyChange

#Region "Commands"
    ''' <summary>
    ''' Bound to column header clicks. The command parameter must be a StatusBoardSortType, and the
    ''' command is only enabled while the board holds flights.
    ''' </summary>
    Public Property sortStatusBoard As ICommand
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Settings are fetched and subscribed to before the simulator is obtained. Assigning sim also
    ''' attaches the WithEvents handlers below, so clock and board events start arriving from that
    ''' point. A previously selected airport is put in searchAirports, so the search list starts out
    ''' showing it.
    ''' </summary>
    Public Sub New(thePath As String, lang As DataContainers.UI.language_settings)
        productPath = thePath

        settings = DataContainers.UI.settings_information.GetSingleton(thePath)
        AddHandler settings.PropertyChanged, AddressOf settings_PropertyChanged

        ' The header labels are built from this cloned object, not from the instance the caller
        ' passed in.
        curLang = lang.Clone
        sim = utlSimulator.utlSimulator.GetSingleton(productPath, False)
        If settings.selectedAirport IsNot Nothing Then
            searchAirports.Clear
            searchAirports.Add(settings.selectedAirport)
        End If

        Initialize_Commands
    End Sub

    ''' <summary>
    ''' Property names are compared lower-cased and trimmed, so differences in casing or spacing in
    ''' the raised name still match. boardType is only set when it differs, so an unchanged type is
    ''' not pushed to the simulator again.
    ''' </summary>
    Private Sub settings_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName.ToLower.Trim
            Case "selectedairport"
                sim.boardAirport = settings.selectedAirport

            Case "setupboardtype"
                If boardType <> settings.SetupBoardType Then
                    boardType = settings.SetupBoardType
                End If

        End Select
    End Sub

#End Region

#Region "Simulator Handlers"
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses follow whichever simulator instance is assigned
    ''' through the sim property.
    ''' </summary>
    Private WithEvents _sim As utlSimulator.utlSimulator
    ''' <summary>
    ''' Runs on every simulator clock second: it copies the seconds, then recomputes the local days,
    ''' hours and minutes and the status counts from the current board.
    ''' </summary>
    Private Sub _sim_clock_secondElapsed() Handles _sim.clock_secondElapsed
        seconds = sim.simClock.seconds
        calculate_local_time

        do_board_counts
    End Sub

    Private Sub _sim_sb_boardUpdated() Handles _sim.sb_boardUpdated
        ' Any exception in these steps is caught and discarded, so a failed update leaves the
        ' previous board and counts on display.
        Try
            calculate_local_time

            ' The flights are copied with ToList before being handed to the dispatcher, so the UI
            ' thread rebuilds the observable collection from a snapshot and not from the
            ' simulator's own collection.
            Windows.Application.Current.Dispatcher.BeginInvoke(Sub() finalizeStatusBoardList(sim.sbFlights.ToList))
            sort_status_board(sortOrder, sortDirection)

            do_board_counts
            OnPropertyChanged("sbFlights")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clears and refills the existing collection instead of replacing it, so bindings to sbFlights
    ''' keep the same instance. The re-sort is skipped when the board is empty.
    ''' </summary>
    Private Sub finalizeStatusBoardList(ByRef theFlights As List(Of DataContainers.simulation.sb_flight_info))
        sbFlights.Clear
        For Each flt In theFlights
            sbFlights.Add(flt)
        Next
        If sbFlights.Count > 0 Then sort_status_board(sortOrder, sortDirection)
    End Sub

    ''' <summary>
    ''' Minutes since the start of the simulated week (days*1440 + hours*60 + minutes) are shifted
    ''' by the UTC offset of the selected airport's Tzdb zone, with Europe/London used when no
    ''' airport is selected. The result is wrapped into one 10080-minute week. Example: day 0 at
    ''' 00:30 is 30; a -300 minute offset gives -270, which wraps to 9810, giving day 6, 19:30.
    ''' </summary>
    Private Sub calculate_local_time()
        Dim utlZulu As Integer = sim.simClock.days * 1440 + sim.simClock.hours * 60 + sim.simClock.minutes

        Try
            If settings.selectedAirport IsNot Nothing Then
                Dim dtzProvider As NodaTime.IDateTimeZoneProvider = NodaTime.DateTimeZoneProviders.Tzdb
                Dim dtz As NodaTime.DateTimeZone = dtzProvider.Item(settings.selectedAirport.isoTZ.Trim)
                ' The offset is looked up at an instant built from today's real date plus the
                ' simulated time of day, so daylight saving follows the current calendar date, not
                ' the simulated day.
                Dim instant As NodaTime.Instant = NodaTime.Instant.FromUnixTimeSeconds(get_epoch_seconds(utlZulu))
                Dim offset As NodaTime.Offset = dtz.GetUtcOffset(instant)
                Dim localMins As Integer = utlZulu + offset.ToTimeSpan.TotalMinutes
                ' Wraps by at most one week. For utlZulu in 0..10079 plus an offset of under a
                ' day, this brings the value back into 0..10079.
                If localMins >= 10080 Then localMins -= 10080
                If localMins < 0 Then localMins += 10080

                ' Splits the wrapped minutes into day, hour and minute. Each setter raises its own
                ' change notification.
                days = localMins \ 1440
                hours = (localMins - days * 1440) \ 60
                minutes = localMins - days * 1440 - hours * 60
            Else
                Dim dtzProvider As NodaTime.IDateTimeZoneProvider = NodaTime.DateTimeZoneProviders.Tzdb
                Dim dtz As NodaTime.DateTimeZone = dtzProvider.Item("Europe/London")
                Dim instant As NodaTime.Instant = NodaTime.Instant.FromUnixTimeSeconds(get_epoch_seconds(utlZulu))
                Dim offset As NodaTime.Offset = dtz.GetUtcOffset(instant)
                Dim localMins As Integer = utlZulu + offset.ToTimeSpan.TotalMinutes
                If localMins >= 10080 Then localMins -= 10080
                If localMins < 0 Then localMins += 10080

                days = localMins \ 1440
                hours = (localMins - days * 1440) \ 60
                minutes = localMins - days * 1440 - hours * 60
            End If
        Catch ex As Exception
            ' Reached when the zone lookup or the offset step throws, for example for an isoTZ id
            ' that Tzdb does not know. The clock then shows simulator time with no offset applied.
            Dim localMins As Integer = utlZulu
            If localMins >= 10080 Then localMins -= 10080
            If localMins < 0 Then localMins += 10080

            days = localMins \ 1440
            hours = (localMins - days * 1440) \ 60
            minutes = localMins - days * 1440 - hours * 60
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only the minute of the day (utlZulu Mod 1440), adds it to midnight of the machine's
    ''' current local date and returns the seconds since 1970-01-01. Example: utlZulu 2910 gives 30,
    ''' so today at 00:30, and the simulated day is dropped.
    ''' </summary>
    Private Function get_epoch_seconds(utlZulu As Integer) As Long
        Dim mins_since_midnight As Integer = utlZulu Mod 1440
        Dim dtMidnight As New DateTime(1970, 1, 1, 0, 0, 0)       'Epoch time
        Dim dtNow As New DateTime(Now.Year, Now.Month, Now.Day, 0, 0, 0)
        dtNow = dtNow.AddMinutes(mins_since_midnight)

        Dim tsFromMidnight As TimeSpan = dtNow - dtMidnight
        Dim epochSeconds As Long = tsFromMidnight.TotalSeconds

        Return epochSeconds
    End Function
#End Region

#Region "Timers"
    ''' <summary>
    ''' One-shot debounce timer: every searchString change restarts it, and its Tick stops it before
    ''' searching.
    ''' </summary>
    Private WithEvents sbSearchTimer As New Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' The value goes into the milliseconds field of the TimeSpan, so 250 means a quarter second.
    ''' Stopping first makes each call restart the full interval.
    ''' </summary>
    Private Sub ResetTimer(ByRef t As Windows.Threading.DispatcherTimer, ticks As Long)
        If t.IsEnabled Then t.Stop
        t.Interval = New TimeSpan(0, 0, 0, 0, ticks)
        t.Start
    End Sub

    ''' <summary>
    ''' A search needs at least three non-blank characters; shorter input leaves the previous
    ''' results in place. Matches are case-insensitive substrings of the name, ICAO, IATA or city,
    ''' airports whose IATA is "***" are left out, and the resulting list replaces searchAirports.
    ''' </summary>
    Private Sub sbSearchTimer_Tick(sender As Object, e As EventArgs) Handles sbSearchTimer.Tick
        sbSearchTimer.Stop
        If searchString.Trim.Length > 2 Then
            searchAirports = (From apt As DataContainers.fltinfo.airport_information In sim.info.airports
                              Where Not apt.iata = "***" AndAlso (apt.name.ToLower.Contains(searchString.ToLower) Or apt.icao.ToLower.Contains(searchString.ToLower) Or apt.iata.ToLower.Contains(searchString.ToLower) Or apt.city.ToLower.Contains(searchString.ToLower))).ToList
        End If
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Calculate the number of each statusboard flight status
    ''' </summary>
    Private Sub do_board_counts()
        Dim utlZulu As Integer = sim.simClock.days * 1440 + sim.simClock.hours * 60 + sim.simClock.minutes

        ' The counters are zeroed on the existing counts object, so the counts setter and its
        ' notification are not involved.
        With counts
            .total = 0
            .action = 0
            .arrdep = 0
            .delayed = 0
            .ontime = 0
        End With

        ' Iterates a ToList snapshot, so the loop works on a fixed copy of the board.
        For Each flt In sbFlights.ToList
            ' Taxi-out, take-off and in-flight phases are tallied as delayed. Pre-ground and
            ' diverted count as action, post-ground and landed count as arrdep, and any phase not
            ' listed counts as on time.
            Select Case flt.status
                Case DataContainers.fltinfo.flight_phase.taxi_out,
                     DataContainers.fltinfo.flight_phase.take_off,
                     DataContainers.fltinfo.flight_phase.in_flight
                    counts.delayed += 1

                Case DataContainers.fltinfo.flight_phase.pre_ground
                    counts.action += 1

                Case DataContainers.fltinfo.flight_phase.post_ground
                    counts.arrdep += 1

                ' Post-flight departures count as arrdep. Post-flight arrivals are split by
                ' landing minus scheduled arrival: scheduled 600 and landed 615 gives 15, which is
                ' delayed, while landed 590 gives -10, which is on time. Differences below -1000
                ' also count as delayed. Post-flight flights of any other board type land in no
                ' bucket.
                Case DataContainers.fltinfo.flight_phase.post_flight
                    Select Case flt.bType
                        Case DataContainers.StatusBoardType.departures
                            counts.arrdep += 1

                        Case DataContainers.StatusBoardType.arrivals
                            Dim delay As Integer = flt.times.zulu.land - flt.times.zulu.schedArrival
                            If delay > 0 Or delay < -1000 Then
                                counts.delayed += 1
                            Else
                                counts.ontime += 1
                            End If
                    End Select

                Case DataContainers.fltinfo.flight_phase.landed
                    counts.arrdep += 1

                Case DataContainers.fltinfo.flight_phase.diverted
                    counts.action += 1

                Case Else
                    counts.ontime += 1

            End Select
        Next
        ' The total is the sum of the four buckets rather than sbFlights.Count, so it leaves out
        ' post-flight flights that are neither departures nor arrivals.
        counts.total = counts.action + counts.arrdep + counts.delayed + counts.ontime
    End Sub

    ''' <summary>
    ''' Count the flights with a particular flight_phase
    ''' </summary>
    ''' <param name="countStatus">the flight_phase we want to know about</param>
    ''' <returns>the count of this flight_phase</returns>
    Private Function count_status(countStatus As DataContainers.fltinfo.flight_phase) As Integer
        Dim totalFoundStatus As Integer = 0

        ' Counts matches directly in the live sbFlights collection, not in a snapshot.
        totalFoundStatus += Aggregate sb As DataContainers.simulation.sb_flight_info
                            In sbFlights
                            Where sb.status = countStatus
                            Into Count

        Return totalFoundStatus
    End Function

    ''' <summary>
    ''' Count the arrivals that are delayed after we have landed
    ''' </summary>
    ''' <returns>total number of arrivals delayed</returns>
    Private Function count_arrival_delays()
        Dim totalDelays As Integer = 0

        ' Applies the same rule as the arrivals branch of do_board_counts (a difference above zero
        ' or below -1000), but to every post-flight flight whatever its board type.
        totalDelays += Aggregate sb As DataContainers.simulation.sb_flight_info
                       In sbFlights
                       Where sb.status = DataContainers.fltinfo.flight_phase.post_flight
                       Select differenceTime = sb.times.zulu.land - sb.times.zulu.schedArrival
                       Into Count(differenceTime > 0 Or differenceTime < -1000)

        Return totalDelays
    End Function

    Private Function count_arrivals()
        Dim utlZulu As Integer = sim.simClock.days * 1440 + sim.simClock.hours * 60 + sim.simClock.minutes
        Dim totalArrivals As Integer = 0

        ' Compares each post-flight landing minute with the current simulator week minute.
        ' Landings later than now, or more than 1000 minutes before now, are counted.
        totalArrivals += Aggregate sb As DataContainers.simulation.sb_flight_info
                         In sbFlights
                         Where sb.status = DataContainers.fltinfo.flight_phase.post_flight
                         Select differenceTime = sb.times.zulu.land - utlZulu
                         Into Count(differenceTime > 0 Or differenceTime < -1000)

        Return totalArrivals
    End Function

    Public Sub Initialize_Commands()
        ' CanExecute reads sbFlights.Count, so the sort command is disabled while the board is
        ' empty.
        sortStatusBoard = New RelayCommand(AddressOf execute_sortStatusBoard, AddressOf can_sortStatusBoard)
    End Sub
    Private Function can_sortStatusBoard() As Boolean
        If sbFlights.Count > 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Clicking the active column toggles its direction, clicking another column switches to it in
    ''' ascending order, and none is ignored. Example: from time ascending, time again gives
    ''' descending, then aircraft gives aircraft ascending. DirectCast needs a boxed
    ''' StatusBoardSortType; any other parameter type throws InvalidCastException.
    ''' </summary>
    Private Sub execute_sortStatusBoard(param As Object)
        Dim newSortOrder As DataContainers.StatusBoardSortType = DirectCast(param, DataContainers.StatusBoardSortType)
        Select Case newSortOrder
            Case DataContainers.StatusBoardSortType.none

            Case Else
                If newSortOrder = sortOrder Then
                    If sortDirection = DataContainers.StatusBoardSortDirection.ascending Then
                        sortDirection = DataContainers.StatusBoardSortDirection.descending
                    Else
                        sortDirection = DataContainers.StatusBoardSortDirection.ascending
                    End If
                Else
                    sortOrder = newSortOrder
                    sortDirection = DataContainers.StatusBoardSortDirection.ascending
                End If

                sort_status_board(sortOrder, sortDirection)
        End Select
    End Sub

    ''' <summary>
    ''' Stores the chosen column and direction first, so later board updates reapply them. It then
    ''' passes sbFlights with indices 0 to Count-1 to the matching ascending or descending routine.
    ''' The none order falls back to the airline-name routines.
    ''' </summary>
    Private Sub sort_status_board(sOrder As DataContainers.StatusBoardSortType, sDir As DataContainers.StatusBoardSortDirection)
        sortOrder = sOrder
        sortDirection = sDir

        Select Case sOrder
            Case DataContainers.StatusBoardSortType.none, DataContainers.StatusBoardSortType.airline
                If sortDirection = DataContainers.StatusBoardSortDirection.ascending Then
                    sort.ascending.SortRoutines.AirlineName(0, sbFlights.Count - 1, sbFlights)
                Else
                    sort.descending.SortRoutines.AirlineName(0, sbFlights.Count - 1, sbFlights)
                End If

            Case DataContainers.StatusBoardSortType.aircraft
                If sortDirection = DataContainers.StatusBoardSortDirection.ascending Then
                    sort.ascending.SortRoutines.Aircraft(0, sbFlights.Count - 1, sbFlights)
                Else
                    sort.descending.SortRoutines.Aircraft(0, sbFlights.Count - 1, sbFlights)
                End If

            Case DataContainers.StatusBoardSortType.direction_city
                If sortDirection = DataContainers.StatusBoardSortDirection.ascending Then
                    sort.ascending.SortRoutines.City(0, sbFlights.Count - 1, sbFlights)
                Else
                    sort.descending.SortRoutines.City(0, sbFlights.Count - 1, sbFlights)
                End If

            Case DataContainers.StatusBoardSortType.air_no
                If sortDirection = DataContainers.StatusBoardSortDirection.ascending Then
                    sort.ascending.SortRoutines.FltNum(0, sbFlights.Count - 1, sbFlights)
                Else
                    sort.descending.SortRoutines.FltNum(0, sbFlights.Count - 1, sbFlights)
                End If

            Case DataContainers.StatusBoardSortType.time
                If sortDirection = DataContainers.StatusBoardSortDirection.ascending Then
                    sort.ascending.SortRoutines.Time(0, sbFlights.Count - 1, sbFlights)
                Else
                    sort.descending.SortRoutines.Time(0, sbFlights.Count - 1, sbFlights)
                End If
        End Select

        ' Headers are rebuilt after every sort, so they reflect the current board type, order,
        ' direction and language.
        headerLabels.set_headers(boardType, sortOrder, sortDirection, curLang)
        OnPropertyChanged("sbFlights")
    End Sub
#End Region

#Region "Properties"
    Public Property settings As DataContainers.UI.settings_information
        Get
            Return _settings
        End Get
        Set(value As DataContainers.UI.settings_information)
            _settings = value
            OnPropertyChanged("settings")
        End Set
    End Property
    Private _settings As DataContainers.UI.settings_information

    ''' <summary>
    ''' Assigning here also rebinds the WithEvents _sim field, so the clock and board handlers move
    ''' to the new instance.
    ''' </summary>
    Public Property sim As utlSimulator.utlSimulator
        Get
            Return _sim
        End Get
        Set(value As utlSimulator.utlSimulator)
            _sim = value
            OnPropertyChanged("sim")
        End Set
    End Property
    Public Property productPath As String
        Get
            Return _productPath
        End Get
        Set(value As String)
            _productPath = value
            OnPropertyChanged("productPath")
        End Set
    End Property
    Private _productPath As String

    ''' <summary>
    ''' The setter forwards the type to the simulator, so sim must already be assigned before
    ''' boardType is set.
    ''' </summary>
    Public Property boardType As DataContainers.StatusBoardType
        Get
            Return _boardType
        End Get
        Set(value As DataContainers.StatusBoardType)
            _boardType = value

            sim.boardType = value

            OnPropertyChanged("boardType")
        End Set
    End Property
    Private _boardType As DataContainers.StatusBoardType

    Public Property headerLabels As DataContainers.visualization.statusboard.header_labels
        Get
            Return _headerLabels
        End Get
        Set(value As DataContainers.visualization.statusboard.header_labels)
            _headerLabels = value
            OnPropertyChanged("headerLabels")
        End Set
    End Property
    Private _headerLabels As New DataContainers.visualization.statusboard.header_labels

    ''' <summary>
    ''' Changed only by clearing and re-adding in finalizeStatusBoardList. The instance is never
    ''' reassigned, so views can bind to it once.
    ''' </summary>
    Public Property sbFlights As New ObjectModel.ObservableCollection(Of DataContainers.simulation.sb_flight_info)
    Public Property sortOrder As DataContainers.StatusBoardSortType
        Get
            Return _sortOrder
        End Get
        Set(value As DataContainers.StatusBoardSortType)
            _sortOrder = value
            OnPropertyChanged("sortOrder")
        End Set
    End Property
    ''' <summary>
    ''' Starts at none, which sort_status_board sorts in airline order.
    ''' </summary>
    Private _sortOrder As DataContainers.StatusBoardSortType = DataContainers.StatusBoardSortType.none

    Public Property sortDirection As DataContainers.StatusBoardSortDirection
        Get
            Return _sortDirection
        End Get
        Set(value As DataContainers.StatusBoardSortDirection)
            _sortDirection = value
            OnPropertyChanged("sortDirection")
        End Set
    End Property
    Private _sortDirection As DataContainers.StatusBoardSortDirection = DataContainers.StatusBoardSortDirection.ascending

#Region "clock"
    ''' <summary>
    ''' Local simulated clock shown on the board. The starting values hold until the first clock
    ''' tick or board update recalculates them.
    ''' </summary>
    Public Property days As Integer
        Get
            Return _days
        End Get
        Set(value As Integer)
            _days = value
            OnPropertyChanged("days")
        End Set
    End Property
    Private _days As Integer = 0

    Public Property hours As Integer
        Get
            Return _hours
        End Get
        Set(value As Integer)
            _hours = value
            OnPropertyChanged("hours")
        End Set
    End Property
    Private _hours As Integer = 12

    Public Property minutes As Integer
        Get
            Return _minutes
        End Get
        Set(value As Integer)
            _minutes = value
            OnPropertyChanged("minutes")
        End Set
    End Property
    Private _minutes As Integer = 48

    Public Property seconds As Integer
        Get
            Return _seconds
        End Get
        Set(value As Integer)
            _seconds = value
            OnPropertyChanged("seconds")
        End Set
    End Property
    Private _seconds As Integer = 0
#End Region

    ''' <summary>
    ''' do_board_counts changes this object's fields rather than assigning a new one, so recounts do
    ''' not pass through this setter.
    ''' </summary>
    Public Property counts As DataContainers.visualization.statusboard.flight_counts
        Get
            Return _counts
        End Get
        Set(value As DataContainers.visualization.statusboard.flight_counts)
            _counts = value
            OnPropertyChanged("counts")
        End Set
    End Property
    Private _counts As New DataContainers.visualization.statusboard.flight_counts

    Public Property searchString As String
        Get
            Return _searchString
        End Get
        Set(value As String)
            _searchString = value
            ' Nothing and the placeholder text do not restart the search timer. Any other edit
            ' does, including text under three characters, which the tick then ignores.
            If value IsNot Nothing AndAlso value <> "search for..." Then ResetTimer(sbSearchTimer, 250)

            OnPropertyChanged("searchString")
        End Set
    End Property
    ''' <summary>
    ''' Starts as the placeholder text that the setter skips.
    ''' </summary>
    Private _searchString As String = "search for..."

    ''' <summary>
    ''' Replaced as a whole by each successful search tick; the constructor seeds it with the
    ''' selected airport.
    ''' </summary>
    Public Property searchAirports As Collections.Generic.List(Of DataContainers.fltinfo.airport_information)
        Get
            Return _searchAirports
        End Get
        Set(value As Collections.Generic.List(Of DataContainers.fltinfo.airport_information))
            _searchAirports = value
            OnPropertyChanged("searchAirports")
        End Set
    End Property
    Private _searchAirports As New Collections.Generic.List(Of DataContainers.fltinfo.airport_information)

    Public Property curLang As DataContainers.UI.language_settings
        Get
            Return _curLang
        End Get
        Set(value As DataContainers.UI.language_settings)
            _curLang = value
            OnPropertyChanged("curLang")
        End Set
    End Property
    Private _curLang As New DataContainers.UI.language_settings
#End Region

End Class
