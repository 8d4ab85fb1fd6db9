' Holds the simulator's tunable limits as integer properties that tell listeners about each
' change, and can copy itself. Each property pairs a private field, whose initializer supplies the
' default, with a setter that stores the value and then calls the inherited OnPropertyChanged with
' the property's own name as a string. Clone builds a fresh instance and copies every field into
' it through those same setters. The result is an independent copy with identical values.
Namespace UI
<Serializable()>
Public Class simulator_settings
	Inherits PropertyChange
	Implements ICloneable

    Private _maxInject As Integer = 600
    Public Property maxInject() As Integer
        Get
            Return _maxInject
        End Get
        Set(ByVal value As Integer)
            _maxInject = value
            ' The field is assigned before the notification, so a handler that reads maxInject
            ' already sees the new value. The name string must match the property name exactly,
            ' because listeners match on it and the compiler does not check it.
            OnPropertyChanged("maxInject")
        End Set
    End Property

    Private _ongroundAltitude As Integer = 18000
    Public Property ongroundAltitude() As Integer
        Get
            Return _ongroundAltitude
        End Get
        Set(ByVal value As Integer)
            _ongroundAltitude = value
            OnPropertyChanged("ongroundAltitude")
        End Set
    End Property

    Private _ongroundDistance As Integer = 15
    Public Property ongroundDistance() As Integer
        Get
            Return _ongroundDistance
        End Get
        Set(ByVal value As Integer)
            _ongroundDistance = value
            OnPropertyChanged("ongroundDistance")
        End Set
    End Property

    ''' <summary>
    ''' No setter in this class checks ranges, so negative values such as this default are stored
    ''' and announced unchanged. Whatever a particular value means is decided by the code that reads
    ''' the property.
    ''' </summary>
    Private _targetFrameRate As Integer = -1
    Public Property targetFrameRate() As Integer
        Get
            Return _targetFrameRate
        End Get
        Set(ByVal value As Integer)
            _targetFrameRate = value
            OnPropertyChanged("targetFrameRate")
        End Set
    End Property

    ''' <summary>
    ''' Distances in nautical miles from the user, runway lengths in feet: en-route aircraft are injected
    ''' between enrouteInSimDistance and enrouteRemovalDistance, ground aircraft at airports within
    ''' simulatedWorldRadius, touch-and-go aircraft at airports between tngMinDistance and
    ''' tngMaxDistance with a runway of tngMinRunway; flight-plan aircraft need minSimMaxRunway and
    ''' arrMinMaxRunway at their arrival airport.
    ''' </summary>
    Private _enrouteRemovalDistance As Integer = 60
    ''' <summary>
    ''' Nothing here keeps enrouteInSimDistance below enrouteRemovalDistance (10 and 60 by default).
    ''' Setting either one alone can leave the band empty or inverted.
    ''' </summary>
    Public Property enrouteRemovalDistance() As Integer
        Get
            Return _enrouteRemovalDistance
        End Get
        Set(ByVal value As Integer)
            _enrouteRemovalDistance = value
            OnPropertyChanged("enrouteRemovalDistance")
        End Set
    End Property

    Private _enrouteInSimDistance As Integer = 10
    Public Property enrouteInSimDistance() As Integer
        Get
            Return _enrouteInSimDistance
        End Get
        Set(ByVal value As Integer)
            _enrouteInSimDistance = value
            OnPropertyChanged("enrouteInSimDistance")
        End Set
    End Property

    Private _simulatedWorldRadius As Integer = 40
    Public Property simulatedWorldRadius() As Integer
        Get
            Return _simulatedWorldRadius
        End Get
        Set(ByVal value As Integer)
            _simulatedWorldRadius = value
            OnPropertyChanged("simulatedWorldRadius")
        End Set
    End Property

    ''' <summary>
    ''' tngMinDistance and tngMaxDistance form a band, 5 to 30 by default, that is likewise not kept
    ''' in order here. A caller that sets both must keep the minimum below the maximum itself.
    ''' </summary>
    Private _tngMinDistance As Integer = 5
    Public Property tngMinDistance() As Integer
        Get
            Return _tngMinDistance
        End Get
        Set(ByVal value As Integer)
            _tngMinDistance = value
            OnPropertyChanged("tngMinDistance")
        End Set
    End Property

    Private _tngMaxDistance As Integer = 30
    Public Property tngMaxDistance() As Integer
        Get
            Return _tngMaxDistance
        End Get
        Set(ByVal value As Integer)
            _tngMaxDistance = value
            OnPropertyChanged("tngMaxDistance")
        End Set
    End Property

    Private _minSimMaxRunway As Integer = 5000
    Public Property minSimMaxRunway() As Integer
        Get
            Return _minSimMaxRunway
        End Get
        Set(ByVal value As Integer)
            _minSimMaxRunway = value
            OnPropertyChanged("minSimMaxRunway")
        End Set
    End Property

    ''' <summary>
    ''' This threshold is independent of minSimMaxRunway even though both default to 5000, so
    ''' changing one never moves the other.
    ''' </summary>
    Private _arrMinMaxRunway As Integer = 5000
    Public Property arrMinMaxRunway() As Integer
        Get
            Return _arrMinMaxRunway
        End Get
        Set(ByVal value As Integer)
            _arrMinMaxRunway = value
            OnPropertyChanged("arrMinMaxRunway")
        End Set
    End Property

    Private _tngMinRunway As Integer = 2500
    Public Property tngMinRunway() As Integer
        Get
            Return _tngMinRunway
        End Get
        Set(ByVal value As Integer)
            _tngMinRunway = value
            OnPropertyChanged("tngMinRunway")
        End Set
    End Property

#Region "Clone..."
    ''' <summary>
    ''' The copy is complete because every field is an Integer value with no shared reference. The
    ''' function returns Object, as ICloneable requires, so callers must cast the result back to
    ''' simulator_settings.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' The new instance starts with the field-initializer defaults. A property added later must
        ' also be copied below, or its clone silently keeps the default instead of the current
        ' value.
        Dim s As New simulator_settings

        s.maxInject = _maxInject
        s.ongroundAltitude = _ongroundAltitude
        s.ongroundDistance = _ongroundDistance
        s.targetFrameRate = _targetFrameRate
        s.enrouteRemovalDistance = _enrouteRemovalDistance
        s.enrouteInSimDistance = _enrouteInSimDistance
        s.simulatedWorldRadius = _simulatedWorldRadius
        s.tngMinDistance = _tngMinDistance
        s.tngMaxDistance = _tngMaxDistance
        s.minSimMaxRunway = _minSimMaxRunway
        s.arrMinMaxRunway = _arrMinMaxRunway
        s.tngMinRunway = _tngMinRunway

        Return s
    End Function
#End Region
End Class
End Namespace
