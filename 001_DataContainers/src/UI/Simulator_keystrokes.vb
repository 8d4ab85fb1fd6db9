' Holds the key-combination texts for five simulator actions as string properties that raise a
' change notification when set, and can copy itself through its setters.
Namespace UI
<Serializable()>
Public Class simulator_keystrokes
	Inherits PropertyChange
	Implements ICloneable

    ''' <summary>
    ''' The texts are free-form and are not parsed or checked here. Any string, including an empty
    ''' one, is stored and announced as given.
    ''' </summary>
    Private _clear_approach As String = "ctrl + shift + A"
    Public Property clear_approach() As String
        Get
            Return _clear_approach
        End Get
        Set(ByVal value As String)
            _clear_approach = value
            ' The string passed must match the property name, because listeners match on it.
            OnPropertyChanged("clear_approach")
        End Set
    End Property

    Private _traffic_toggle As String = "ctrl + shift + T"
    Public Property traffic_toggle() As String
        Get
            Return _traffic_toggle
        End Get
        Set(ByVal value As String)
            _traffic_toggle = value
            OnPropertyChanged("traffic_toggle")
        End Set
    End Property


    Private _traffic_reset As String = "ctrl + shift + R"
    Public Property traffic_reset() As String
        Get
            Return _traffic_reset
        End Get
        Set(ByVal value As String)
            _traffic_reset = value
            OnPropertyChanged("traffic_reset")
        End Set
    End Property

    Private _density_increase As String = "ctrl + shift + F12"
    Public Property density_increase() As String
        Get
            Return _density_increase
        End Get
        Set(ByVal value As String)
            _density_increase = value
            OnPropertyChanged("density_increase")
        End Set
    End Property

    Private _density_decrease As String = "ctrl + shift + F11"
    Public Property density_decrease() As String
        Get
            Return _density_decrease
        End Get
        Set(ByVal value As String)
            _density_decrease = value
            OnPropertyChanged("density_decrease")
        End Set
    End Property
#Region "Clone..."
    ''' <summary>
    ''' The new instance begins with the default texts and then all five are overwritten. Strings
    ''' are immutable, so sharing them between the original and the copy lets neither one change the
    ''' other.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim s As New simulator_keystrokes

        s.clear_approach = _clear_approach
        s.traffic_toggle = _traffic_toggle
        s.traffic_reset = _traffic_reset
        s.density_increase = _density_increase
        s.density_decrease = _density_decrease

        Return s
    End Function

#End Region
End Class
End Namespace
