' Stand-in for the flight simulator's managed connection library (its SimConnect .NET API), which
' comes with the simulator and which no registry serves. It has only the members the in-simulator
' client (002_utlclient) calls, under the library's own names, and no simulator behind it: a test
' plays the simulator through Simulator.Current. It sets the time, the user aircraft and the AI
' aircraft's simulation variables that the connection hands back, and it reads what the client
' handed in (Calls, and the AI objects the client created). As in the real library, answers wait
' in a queue until the client calls ReceiveMessage; the wait handle given to New is set whenever
' one is waiting.
Imports System.Threading

Namespace Microsoft.FlightSimulator.SimConnect

    Public Enum SIMCONNECT_DATATYPE
        INT32
        FLOAT64
        STRING64
        STRING256
    End Enum

    Public Enum SIMCONNECT_PERIOD
        SECOND
    End Enum

    Public Enum SIMCONNECT_DATA_REQUEST_FLAG
        [DEFAULT] = 0
    End Enum

    Public Enum SIMCONNECT_SIMOBJECT_TYPE
        AIRCRAFT
    End Enum

    Public Class SIMCONNECT_RECV
    End Class

    Public Class SIMCONNECT_RECV_OPEN : Inherits SIMCONNECT_RECV
    End Class

    Public Class SIMCONNECT_RECV_EVENT : Inherits SIMCONNECT_RECV
        Public dwData As UInteger
    End Class

    Public Class SIMCONNECT_RECV_EVENT_OBJECT_ADDREMOVE : Inherits SIMCONNECT_RECV_EVENT
    End Class

    Public Class SIMCONNECT_RECV_SIMOBJECT_DATA : Inherits SIMCONNECT_RECV
        Public dwRequestID As UInteger
        Public dwObjectID As UInteger
        Public dwDefineID As UInteger
        Public dwData As Object()
    End Class

    Public Class SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE : Inherits SIMCONNECT_RECV_SIMOBJECT_DATA
    End Class

    Public Class SIMCONNECT_RECV_ASSIGNED_OBJECT_ID : Inherits SIMCONNECT_RECV
        Public dwRequestID As UInteger
        Public dwObjectID As UInteger
    End Class

    Public Delegate Sub RecvOpenEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_OPEN)
    Public Delegate Sub RecvEventObjectAddremoveEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_EVENT_OBJECT_ADDREMOVE)
    Public Delegate Sub RecvSimobjectDataEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_SIMOBJECT_DATA)
    Public Delegate Sub RecvSimobjectDataBytypeEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE)
    Public Delegate Sub RecvAssignedObjectIdEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_ASSIGNED_OBJECT_ID)

    ''' <summary>A connection to the simulator (Simulator.Current).</summary>
    Public Class SimConnect
        Implements IDisposable

        Public Const SIMCONNECT_OBJECT_ID_USER As UInteger = 0

        Public Event OnRecvOpen As RecvOpenEventHandler
        Public Event OnRecvEventObjectAddremove As RecvEventObjectAddremoveEventHandler
        Public Event OnRecvSimobjectData As RecvSimobjectDataEventHandler
        Public Event OnRecvSimobjectDataBytype As RecvSimobjectDataBytypeEventHandler
        Public Event OnRecvAssignedObjectId As RecvAssignedObjectIdEventHandler

        Private ReadOnly _signal As WaitHandle
        Private ReadOnly _queue As New Queue(Of SIMCONNECT_RECV)
        Private ReadOnly _structs As New Dictionary(Of UInteger, Type)
        Private ReadOnly _datums As New Dictionary(Of UInteger, List(Of String))
        Private ReadOnly _everySecond As New List(Of SIMCONNECT_RECV_SIMOBJECT_DATA)
        Private ReadOnly _events As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Unlike the real library, which fails when no simulator is running, this constructor
        ''' always connects to Simulator.Current and queues the open message at once, ignoring the
        ''' name, window handle, user event and config index.
        ''' </summary>
        Public Sub New(szName As String, hWnd As IntPtr, UserEventWin32 As UInteger, hEventHandle As WaitHandle, ConfigIndex As UInteger)
            _signal = hEventHandle
            Simulator.Current.Connect(Me)
            Post(New SIMCONNECT_RECV_OPEN)
        End Sub

        ''' <summary>
        ''' Units, data type, epsilon and datum id are ignored: the real library converts each value
        ''' to the named units, while this stub hands back the stored value converted only to the
        ''' type of the structure's field.
        ''' </summary>
        Public Sub AddToDataDefinition(DefineID As [Enum], DatumName As String, UnitsName As String, DatumType As SIMCONNECT_DATATYPE, fEpsilon As Single, DatumID As UInteger)
            Dim id = Convert.ToUInt32(DefineID)
            If Not _datums.ContainsKey(id) Then _datums(id) = New List(Of String)
            _datums(id).Add(DatumName)
        End Sub

        Public Sub RegisterDataDefineStruct(Of T)(dwID As [Enum])
            _structs(Convert.ToUInt32(dwID)) = GetType(T)
        End Sub

        Public Sub SubscribeToSystemEvent(EventID As [Enum], SystemEventName As String)
            _events.Add(SystemEventName)
        End Sub

        ''' <summary>
        ''' Flags, origin, interval and limit are ignored, and a SECOND request is answered only
        ''' when a test calls Simulator.SetTime, not once a second by a clock.
        ''' </summary>
        Public Sub RequestDataOnSimObject(RequestID As [Enum], DefineID As [Enum], ObjectID As UInteger, Period As SIMCONNECT_PERIOD, Flags As SIMCONNECT_DATA_REQUEST_FLAG, origin As UInteger, interval As UInteger, limit As UInteger)
            ' The user aircraft's id 0 is turned into Simulator.UserObjectID, because that is the
            ' key its variables are stored under.
            Dim request As New SIMCONNECT_RECV_SIMOBJECT_DATA With {.dwRequestID = Convert.ToUInt32(RequestID), .dwDefineID = Convert.ToUInt32(DefineID),
                .dwObjectID = If(ObjectID = SIMCONNECT_OBJECT_ID_USER, Simulator.UserObjectID, ObjectID)}
            If Period = SIMCONNECT_PERIOD.SECOND Then
                SyncLock _queue
                    _everySecond.Add(request)
                End SyncLock
            Else
                Answer(request)
            End If
        End Sub

        ''' <summary>
        ''' Radius and object type are ignored here: every object, the user aircraft included, gets
        ''' an answer, where the real library answers only for objects of that type within the
        ''' radius.
        ''' </summary>
        Public Sub RequestDataOnSimObjectType(RequestID As [Enum], DefineID As [Enum], dwRadiusMeters As UInteger, type As SIMCONNECT_SIMOBJECT_TYPE)
            Simulator.Current.Record("RequestDataOnSimObjectType", dwRadiusMeters, type)
            Dim objects = Simulator.Current.ObjectIDs
            For i = 0 To objects.Count - 1
                Answer(New SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE With {.dwRequestID = Convert.ToUInt32(RequestID), .dwDefineID = Convert.ToUInt32(DefineID),
                    .dwObjectID = objects(i)})
            Next
        End Sub

        Public Sub AICreateParkedATCAircraft(szContainerTitle As String, szTailNumber As String, szAirportID As String, RequestID As [Enum])
            Dim id = Simulator.Current.Create("AICreateParkedATCAircraft", szContainerTitle, szTailNumber, szAirportID, String.Empty, 0, False)
            Post(New SIMCONNECT_RECV_ASSIGNED_OBJECT_ID With {.dwRequestID = Convert.ToUInt32(RequestID), .dwObjectID = id})
        End Sub

        Public Sub AICreateEnrouteATCAircraft(szContainerTitle As String, szTailNumber As String, iFlightNumber As Integer, szFlightPlanPath As String, dFlightPlanPosition As Double, bTouchAndGo As Boolean, RequestID As [Enum])
            Dim id = Simulator.Current.Create("AICreateEnrouteATCAircraft", szContainerTitle, szTailNumber, String.Empty, szFlightPlanPath, dFlightPlanPosition, bTouchAndGo, iFlightNumber)
            Post(New SIMCONNECT_RECV_ASSIGNED_OBJECT_ID With {.dwRequestID = Convert.ToUInt32(RequestID), .dwObjectID = id})
        End Sub

        Public Sub AISetAircraftFlightPlan(ObjectID As UInteger, szFlightPlanPath As String, RequestID As [Enum])
            Simulator.Current.Record("AISetAircraftFlightPlan", ObjectID, szFlightPlanPath)
            If Simulator.Current.Objects.ContainsKey(ObjectID) Then Simulator.Current.Objects(ObjectID)("FLIGHT PLAN") = szFlightPlanPath
        End Sub

        Public Sub AIRemoveObject(ObjectID As UInteger, RequestID As [Enum])
            Simulator.Current.Record("AIRemoveObject", ObjectID)
            SyncLock Simulator.Current
                Simulator.Current.Objects.Remove(ObjectID)
            End SyncLock
            ObjectRemoved(ObjectID)
        End Sub

        ''' <summary>Hands every waiting answer to the events, on the caller's thread.</summary>
        Public Sub ReceiveMessage()
            Do
                Dim msg As SIMCONNECT_RECV
                SyncLock _queue
                    If _queue.Count = 0 Then Exit Do
                    msg = _queue.Dequeue()
                End SyncLock
                If TypeOf msg Is SIMCONNECT_RECV_OPEN Then
                    RaiseEvent OnRecvOpen(Me, DirectCast(msg, SIMCONNECT_RECV_OPEN))
                ElseIf TypeOf msg Is SIMCONNECT_RECV_EVENT_OBJECT_ADDREMOVE Then
                    RaiseEvent OnRecvEventObjectAddremove(Me, DirectCast(msg, SIMCONNECT_RECV_EVENT_OBJECT_ADDREMOVE))
                ElseIf TypeOf msg Is SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE Then
                    RaiseEvent OnRecvSimobjectDataBytype(Me, DirectCast(msg, SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE))
                ElseIf TypeOf msg Is SIMCONNECT_RECV_SIMOBJECT_DATA Then
                    RaiseEvent OnRecvSimobjectData(Me, DirectCast(msg, SIMCONNECT_RECV_SIMOBJECT_DATA))
                ElseIf TypeOf msg Is SIMCONNECT_RECV_ASSIGNED_OBJECT_ID Then
                    RaiseEvent OnRecvAssignedObjectId(Me, DirectCast(msg, SIMCONNECT_RECV_ASSIGNED_OBJECT_ID))
                End If
            Loop
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Simulator.Current.Disconnect(Me)
        End Sub

        Friend Sub SecondPassed()
            Dim requests As List(Of SIMCONNECT_RECV_SIMOBJECT_DATA)
            SyncLock _queue
                requests = _everySecond.ToList
            End SyncLock
            For Each r In requests
                Answer(New SIMCONNECT_RECV_SIMOBJECT_DATA With {.dwRequestID = r.dwRequestID, .dwDefineID = r.dwDefineID, .dwObjectID = r.dwObjectID})
            Next
        End Sub

        Private Sub ObjectRemoved(objectID As UInteger)
            If _events.Contains("ObjectRemoved") Then
                Post(New SIMCONNECT_RECV_EVENT_OBJECT_ADDREMOVE With {.dwData = objectID})
            End If
        End Sub

        ' Fills the registered structure, field by field in declaration order, from the object's
        ' simulation variables named in the definition.
        Private Sub Answer(data As SIMCONNECT_RECV_SIMOBJECT_DATA)
            Dim t = _structs(data.dwDefineID)
            Dim names = _datums(data.dwDefineID)
            Dim values As Dictionary(Of String, Object) = Nothing
            If Not Simulator.Current.Objects.TryGetValue(data.dwObjectID, values) Then Exit Sub
            Dim fields = t.GetFields().OrderBy(Function(f) f.MetadataToken).ToArray
            Dim filled(fields.Length - 1) As Object
            For i = 0 To fields.Length - 1
                Dim ft = fields(i).FieldType
                If i < names.Count AndAlso values.ContainsKey(names(i)) Then
                    filled(i) = Convert.ChangeType(values(names(i)), ft)
                Else
                    filled(i) = If(ft Is GetType(String), String.Empty, Activator.CreateInstance(ft))
                End If
            Next
            ' The structure is filled through the box that PopulateObjectMembers hands back (VB copies
            ' a boxed structure where it passes it on).
            Dim box = System.Runtime.Serialization.FormatterServices.PopulateObjectMembers(Activator.CreateInstance(t), fields, filled)
            data.dwData = New Object() {box}
            Post(data)
        End Sub

        Private Sub Post(msg As SIMCONNECT_RECV)
            SyncLock _queue
                _queue.Enqueue(msg)
            End SyncLock
            Dim ev = TryCast(_signal, EventWaitHandle)
            If ev IsNot Nothing Then ev.Set()
        End Sub
    End Class

    ''' <summary>
    ''' The simulator that the stand-in's connections talk to, played by a test: its simulation
    ''' variables by object (the user aircraft and the AI objects created through a connection), and
    ''' what the connections were handed.
    ''' </summary>
    Public Class Simulator
        Public Const UserObjectID As UInteger = 1

        Public Shared Property Current As New Simulator

        ''' <summary>Simulation variables by object id, each by its variable name.</summary>
        Public ReadOnly Property Objects As New Dictionary(Of UInteger, Dictionary(Of String, Object))
        ''' <summary>Each call handed to the simulator: its name and its arguments, joined by "|".</summary>
        Public ReadOnly Property Calls As New List(Of String)

        Private ReadOnly _connections As New List(Of SimConnect)
        Private _nextID As UInteger = 100

        Public Sub New()
            Objects(UserObjectID) = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        End Sub

        Private ReadOnly Property User As Dictionary(Of String, Object)
            Get
                Return Objects(UserObjectID)
            End Get
        End Property

        ''' <summary>The AI objects created through a connection and still in the simulator.</summary>
        Public ReadOnly Property AIObjects As List(Of Dictionary(Of String, Object))
            Get
                SyncLock Me
                    Return Objects.Where(Function(o) o.Key <> UserObjectID).Select(Function(o) o.Value).ToList
                End SyncLock
            End Get
        End Property

        ''' <summary>Sets the time (seconds after midnight and day of week, zulu and local alike) and tells every connection that a second passed.</summary>
        Public Sub SetTime(dayOfWeek As Integer, hour As Integer, minute As Integer, second As Integer)
            Dim secs = hour * 3600 + minute * 60 + second
            User("ZULU TIME") = secs
            User("LOCAL TIME") = secs
            User("ZULU DAY OF WEEK") = dayOfWeek
            User("LOCAL DAY OF WEEK") = dayOfWeek
            User("SIMULATION RATE") = 1
            For Each c In Connections()
                c.SecondPassed()
            Next
        End Sub

        Public Sub SetUserPosition(lat As Double, lon As Double, altitudeFeet As Double)
            User("PLANE LATITUDE") = lat
            User("PLANE LONGITUDE") = lon
            User("PLANE ALTITUDE") = altitudeFeet
        End Sub

        Friend Sub Connect(c As SimConnect)
            SyncLock Me
                _connections.Add(c)
            End SyncLock
        End Sub

        Friend Sub Disconnect(c As SimConnect)
            SyncLock Me
                _connections.Remove(c)
            End SyncLock
        End Sub

        Friend Sub Record(name As String, ParamArray args As Object())
            SyncLock Me
                Calls.Add(name & "|" & String.Join("|", args))
            End SyncLock
        End Sub

        Friend Function Create(name As String, title As String, tail As String, airport As String, plan As String, position As Double, touchAndGo As Boolean, Optional flightNumber As Integer = 0) As UInteger
            SyncLock Me
                _nextID += 1UI
                ' A new AI aircraft reports "sleep" when parked, "cruise" when created en route,
                ' until a test sets another state.
                Objects(_nextID) = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"TITLE", title}, {"ATC ID", tail}, {"ATC FLIGHT NUMBER", flightNumber}, {"AI TRAFFIC FROMAIRPORT", airport},
                    {"FLIGHT PLAN", plan}, {"FLIGHT PLAN POSITION", position}, {"TOUCH AND GO", touchAndGo},
                    {"AI TRAFFIC STATE", If(name = "AICreateParkedATCAircraft", "sleep", "cruise")}}
                If name = "AICreateParkedATCAircraft" Then
                    Calls.Add(name & "|" & String.Join("|", title, tail, airport))
                Else
                    Calls.Add(name & "|" & String.Join("|", title, tail, flightNumber, plan, position, touchAndGo))
                End If
                Return _nextID
            End SyncLock
        End Function

        Friend ReadOnly Property ObjectIDs As List(Of UInteger)
            Get
                SyncLock Me
                    Return Objects.Keys.ToList
                End SyncLock
            End Get
        End Property

        Private Function Connections() As List(Of SimConnect)
            SyncLock Me
                Return _connections.ToList
            End SyncLock
        End Function
    End Class
End Namespace
