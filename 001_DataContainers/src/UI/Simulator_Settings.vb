Namespace UI
<Serializable()>
Public Class simulator_settings
	Inherits PropertyChange
	Implements ICloneable

    ''' <summary>
    ''' Setters check no range, so zero, a negative number or any other Integer is stored as given.
    ''' </summary>
    Private _maxInject As Integer = 600
    Public Property maxInject() As Integer
        Get
            Return _maxInject
        End Get
        Set(ByVal value As Integer)
            _maxInject = value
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

#Region "Clone..."
    ''' <summary>
    ''' Each value goes through its setter, so the new object raises one notification per property.
    ''' A property added to this class must also be copied here, or the clone keeps its default.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim s As New simulator_settings

        s.maxInject = _maxInject
        s.ongroundAltitude = _ongroundAltitude
        s.ongroundDistance = _ongroundDistance
        s.targetFrameRate = _targetFrameRate

        Return s
    End Function
#End Region
End Class
End Namespace
