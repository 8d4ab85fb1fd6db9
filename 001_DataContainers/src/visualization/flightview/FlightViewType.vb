' Holds the data types for a map-based flight view: bounding boxes, border outlines read from a
' binary stream, map presets, labels, corner coordinates and a simulated clock. border_information
' fills its point list from a BinaryReader and then widens its minmaxCoordinates to cover every
' point. Clock polls a one-shot System.Timers.Timer every millisecond, compares wall-clock elapsed
' time with its intervals, and advances a days/hours/minutes/seconds counter. Each field carries
' into the next larger one through the property setters. map_location raises property-change
' notifications from its setters and can be parsed from a pipe-delimited string.
Imports DataContainers.visualization.flightview
Imports System.Windows
Imports AviationMath

Namespace visualization.flightview
''' <summary>
''' Bounding box over latitude and longitude, widened point by point with Math.Min and Math.Max.
''' </summary>
Public Class minmaxCoordinates
    Public Property minLat() As Double
    Public Property maxLat() As Double
    Public Property minLon() As Double
    Public Property maxLon() As Double
    Public Sub New()
        ' Starting at the opposite infinities makes the first point's values win each comparison;
        ' with no points the bounds stay infinite.
        minLat = Double.PositiveInfinity
        maxLat = Double.NegativeInfinity
        minLon = Double.PositiveInfinity
        maxLon = Double.NegativeInfinity
    End Sub
End Class

Public Class border_information
    Public Property pt() As New List(Of Location)
    Public Property minmax() As New minmaxCoordinates
    Public Sub New()
        Return
    End Sub
    ''' <summary>
    ''' Reads an Int32 count followed by pairs of Singles, passed to Location in the order its
    ''' constructor takes them; the reader is left positioned after the last pair read.
    ''' </summary>
    Public Sub New(ByRef rdr As System.IO.BinaryReader)
        Dim nPoints As Integer
        Dim i As Integer
        Dim ptr As Location

        nPoints = rdr.ReadInt32
        For i = 0 To nPoints
            pt.Add(New Location(rdr.ReadSingle, rdr.ReadSingle))
        Next

        ' Determine the min/max latitude and longitude.
        For Each ptr In Me.pt
            With minmax
                .minLat = Math.Min(ptr.Lat, .minLat)
                .maxLat = Math.Max(ptr.Lat, .maxLat)
                .minLon = Math.Min(ptr.Lon, .minLon)
                .maxLon = Math.Max(ptr.Lon, .maxLon)
            End With
        Next
    End Sub
End Class

''' <summary>
''' Simulated weekly clock whose counters wrap through the property setters and which raises
''' intervalElapsed each time the chosen wall-clock interval has passed.
''' </summary>
Public Class Clock
    Public Event intervalElapsed()
    Private ReadOnly theTimer As System.Timers.Timer
    Private timerSeconds As Integer, timerMS As Long
    Private isStopped As Boolean = False
 
    ''' <summary>
    ''' Poll period in milliseconds; the timer is re-armed at this period and the elapsed check
    ''' happens in OnTimedEvent, not in the timer.
    ''' </summary>
    Private Const _intervalMS As Long = 1

    Public Property clockInterval() As Integer
        Get
            Return _clockInterval
        End Get
        Set (Value As Integer)
            _clockInterval = Value
        End Set
    End Property
    Private _clockInterval As Integer

    Public Property rateInterval() As Integer
        Get
            Return _rateInterval
        End Get
        Set (Value As Integer)
            _rateInterval = Value
        End Set
    End Property
    Private _rateInterval As Integer

    ' The clock state: Paused/Running
    Public Property isPaused() As Boolean = False

    ' The current seconds value.
    Public Property seconds() As Integer
        Get
            Return _seconds
        End Get
        Set (Value As Integer)
            ' An overflowing value resets to zero and carries one minute, e.g. 45 + 15 = 60 gives
            ' seconds 0 and minutes + 1; negative values are stored as given.
            If (Value >= 60) Then
                _seconds = 0
                Me.minutes += 1
            Else
                _seconds = Value
            End If
        End Set
    End Property
    Private _seconds As Integer

    ' The current minutes value.
    Public Property minutes() As Integer
        Get
            Return _minutes
        End Get
        Set (Value As Integer)
            ' Minutes wrap both ways: 60 or more resets to 0 and adds an hour; below zero becomes
            ' 59 and takes an hour away, which can in turn wrap hours and days.
            If (Value >= 60) Then
                _minutes = 0
                Me.hours += 1
            ElseIf (Value < 0) Then
                _minutes = 59
                Me.hours -= 1
            Else
                _minutes = Value
            End If
        End Set
    End Property
    Private _minutes As Integer

    ' The current hours value.
    Public Property hours() As Integer
        Get
            Return _hours
        End Get
        Set (Value As Integer)
            If (Value >= 24) Then
                _hours = 0
                Me.days += 1
            ElseIf (Value < 0) Then
                _hours = 23
                Me.days -= 1
            Else
                _hours = Value
            End If
        End Set
    End Property
    Private _hours As Integer

    ' The current days value.
    Public Property days() As Integer
        Get
            Return _days
        End Get
        Set (Value As Integer)
            ' Days cycle 0..6 with no further carry, so the clock repeats weekly.
            If (Value >= 7) Then
                _days = 0
            ElseIf (Value < 0) Then
                _days = 6
            Else
                _days = Value
            End If
        End Set
    End Property
    Private _days As Integer

    Public Sub New(ByVal rate As Integer, ByVal interval As Integer, _
            ByVal d As Integer, ByVal h As Integer, ByVal m As Integer)
        ' Assigning through the setters lets out-of-range inputs wrap, e.g. d = 6, h = 24 sets
        ' hours 0 and carries days to 7, which wraps to 0.
        days = d
        hours = h
        minutes = m
        clockInterval = interval
        rateInterval = rate

        theTimer = New System.Timers.Timer(_intervalMS)
      
        ' Hook up the Elapsed event for the timer.
        AddHandler theTimer.Elapsed, AddressOf OnTimedEvent
        ' One-shot mode: each Elapsed handler run re-arms the timer itself, so a slow handler
        ' never overlaps the next tick.
        theTimer.AutoReset = False
        theTimer.Enabled = False
        isPaused = True

        GC.KeepAlive(theTimer)
    End Sub

    Public Sub pauseClock()
        isPaused = True
    End Sub

    Public Sub restartClock()
        isPaused = False
    End Sub

    Public Sub startClock()
        ' Baselines for both elapsed-time branches; OnTimedEvent measures from these until an
        ' interval fires.
        timerSeconds = System.DateTime.Now.TimeOfDay.TotalSeconds
        timerMS = System.DateTime.Now.TimeOfDay.TotalMilliseconds()
        ' The lock pairs with the re-arm block in OnTimedEvent so stopClock cannot be undone by a
        ' callback already in flight.
        SyncLock theTimer
            isStopped = False
            theTimer.Interval = _intervalMS
            theTimer.AutoReset = False
            theTimer.Enabled = True
        End SyncLock
        isPaused = False
    End Sub

    Public Sub stopClock()
        SyncLock theTimer
            isStopped = True
            theTimer.Stop()
        End SyncLock
        isPaused = True
    End Sub

    ''' <summary>
    ''' With no SynchronizingObject set, this runs on a thread-pool thread, so intervalElapsed
    ''' handlers are raised off the UI thread.
    ''' </summary>
    Private Sub OnTimedEvent(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Dim currentTimeMS, dMS, currentTimeS, dS As Long

        if (Not isPaused) Then
            ' A rateInterval below 1000 compares elapsed milliseconds against rateInterval;
            ' otherwise whole elapsed seconds are compared against clockInterval.
            If ((Me.rateInterval) < 1000) Then
                currentTimeMS = System.DateTime.Now.TimeOfDay.TotalMilliseconds
                ' Handles passing midnight, where time of day restarts, e.g. timerMS = 86,399,900
                ' and currentTimeMS = 50 give 86,400,000 − 86,399,900 + 50 = 150 ms.
                dMS = IIf(currentTimeMS < timerMS, _
                        86400000 - timerMS + currentTimeMS, _
                        currentTimeMS - timerMS)

                If (dMS >= rateInterval) Then
                    timerMS = System.DateTime.Now.TimeOfDay.TotalMilliseconds
                    ' Each firing adds clockInterval simulated seconds, and the seconds setter
                    ' carries any overflow upward.
                    seconds += clockInterval
                    RaiseEvent intervalElapsed()
                End If
            Else
                ' Same midnight wrap as above, in seconds with 86,400 per day.
                currentTimeS = System.DateTime.Now.TimeOfDay.TotalSeconds
                If (currentTimeS < timerSeconds) Then
                    dS = 86400 - timerSeconds + currentTimeS
                Else
                    dS = currentTimeS - timerSeconds
                End If

                If (dS >= clockInterval) Then
                    timerSeconds = System.DateTime.Now.TimeOfDay.TotalSeconds
                    seconds += clockInterval
                    RaiseEvent intervalElapsed()
                End If
            End If
        End If

        ' The timer is re-armed even while paused, so polling continues and resumes counting as
        ' soon as isPaused is cleared.
        SyncLock theTimer
            If (Not isStopped) Then
                theTimer.Interval = _intervalMS
                theTimer.AutoReset = False
                theTimer.Enabled = True
            End If
        End SyncLock
    End Sub
End Class

<System.Serializable()> _
Public Class flightview_data
    Public Property presets() As New List(Of map_location)
    Public Property tzInfo() As New List(Of tz_information)
    Public Property labels() As New List(Of map_label_information)
End Class

Public Class map_coordinates
    Public Property tlc As New Location
    Public Property blc As New Location
    Public Property trc As New Location
    Public Property brc As New Location
End Class

Public Class map_image_information
    Public Property minRow As Integer
    Public Property maxRow As Integer
    Public Property minColumn As Integer
    Public Property maxColumn As Integer
End Class

<System.Serializable()> _
Public Class map_label_information
    Public Property theLabel() As String = String.Empty
    Public Property loc() As Location
    Public Property colorIndex() As Integer
    Public Sub New()
        Return
    End Sub
    ''' <summary>
    ''' Label text, position and colour index in one call; no validation is done.
    ''' </summary>
    Public Sub New(ByVal theText As String, ByVal lat As Double, _
            ByVal lon As Double, ByVal c As Integer)
        theLabel = theText
        loc = New Location(lat, lon)
        colorIndex = c
    End Sub
End Class

<System.Serializable()> _
Public Class map_location
    Inherits PropertyChange
    Implements ICloneable

    Public Property label() As String
        Get
            Return _label
        End Get
        Set(ByVal value As String)
            _label = value
            OnPropertyChanged("label")
        End Set
    End Property
    Private _label As String

    Public Property loc() As Location
        Get
            Return _loc
        End Get
        Set (ByVal value As Location)
            _loc = value
            OnPropertyChanged("loc")
        End Set
    End Property
    Private _loc As Location

    Public Property zoom() As Integer
        Get
            Return _zoom
        End Get
        Set (ByVal value As Integer)
            _zoom = value
            OnPropertyChanged("zoom")
        End Set
    End Property
    Private _zoom As Integer

    Public Overrides Function toString() As String
        Return label.Trim
    End Function

    Public Sub New()
        _label = String.Empty
        _loc = New Location(0.0, 0.0)
        _zoom = 0
    End Sub

    ''' <summary>
    ''' Expects "label|lat|lon|zoom". Fields are assigned in that order, so on a parse error the
    ''' earlier ones keep their parsed values and the rest stay at their defaults.
    ''' </summary>
    Public Sub New(ByVal inString As String)
        _label = String.Empty
        _loc = New Location(0.0, 0.0)
        _zoom = 0

        Dim data() As String
        data = inString.Split("|"c)
     
        ' Failures are swallowed, e.g. "Home|10|x" leaves label "Home", loc at (0, 0) and zoom 0,
        ' because Double.Parse("x") throws before loc is assigned.
        Try
            label = data(0)
            loc = New Location(Double.Parse(data(1)), Double.Parse(data(2)))
            zoom = Integer.Parse(data(3))
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Assigns through the setters of the new object and stores the result of loc.Clone rather than
    ''' the same Location reference.
    ''' </summary>
    Function Clone() As Object Implements System.ICloneable.Clone
        Dim ptr As New map_location
        ptr.label = label
        ptr.zoom = zoom
        ptr.loc = loc.Clone

        Return ptr
    End Function
End Class


''' <summary>
''' Pairs a map Location with a System.Windows Point.
''' </summary>
Public Class sunLineCoordinates
    Public Property loc() As Location
    Public Property pt() As Point
End Class

End Namespace
