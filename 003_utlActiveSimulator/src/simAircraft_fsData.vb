''' <summary>
''' Holds six bindable values for one aircraft record: gate, runway, alt, spd, hdg and state. Each
''' setter stores the field first and then calls OnPropertyChanged with the property's own name, so
''' a handler that reads the property back sees the new value. The notice is raised on every
''' assignment, even when the value is unchanged. The constructor sets only state, to an empty
''' string; gate and runway start as Nothing, and alt, spd and hdg start at 0.
''' </summary>
Public Class simAircraft_fsData
    Inherits PropertyChange

    Public Sub New()
        _state = String.Empty

    End Sub
    Private _gate As String
    Public Property gate() As String
        Get
            Return _gate
        End Get
        Set(value As String)
            _gate = value
            OnPropertyChanged("gate")
        End Set
    End Property
    Private _runway As String
    Public Property runway() As String
        Get
            Return _runway
        End Get
        Set(value As String)
            _runway = value
            OnPropertyChanged("runway")
        End Set
    End Property

    Private _alt As Integer
    Public Property alt() As Integer
        Get
            Return _alt
        End Get
        Set(value As Integer)
            _alt = value
            OnPropertyChanged("alt")
        End Set
    End Property
    Private _spd As Integer
    Public Property spd() As Integer
        Get
            Return _spd
        End Get
        Set(value As Integer)
            _spd = value
            OnPropertyChanged("spd")
        End Set
    End Property
    Private _hdg As Integer
    Public Property hdg() As Integer
        Get
            Return _hdg
        End Get
        Set(value As Integer)
            _hdg = value
            OnPropertyChanged("hdg")
        End Set
    End Property
    Private _state As String
    Public Property state() As String
        Get
            Return _state
        End Get
        Set(value As String)
            _state = value
            OnPropertyChanged("state")
        End Set
    End Property
End Class
