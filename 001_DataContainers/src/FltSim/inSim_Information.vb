' Plain data holders for aircraft tracked in three situations: in the simulator, on the ground at
' an airport, and passed by. None of them calls another or keeps shared state. Numeric ids and
' flight numbers start at -1, counters and percentages at 0, and strings at String.Empty.
' onGround_Information can be seeded from a flight_schedule, and it also works out whether a leg
' crosses a border by comparing the two ISO fields. inSim_Information shows its callsign as its
' text, so lists displaying these objects show callsigns.
Namespace FltSim
    Public Class inSim_Information
        ''' <summary>
        ''' The utlID and fsID identifiers are kept as strings here, while
        ''' passedAircraft_Information stores its fsID as an Integer. Code that maps one class to
        ''' the other must convert between them.
        ''' </summary>
        Private _utlID As String = String.Empty
        Private _fsID As String = String.Empty
        ''' <summary>
        ''' acftID and fltnum default to -1, not 0, until a caller or constructor assigns them.
        ''' </summary>
        Private _acftID As Integer = -1
        Private _tailNumber As String = String.Empty
        Private _callsign As String = String.Empty
        Private _fsTitle As String = String.Empty
        Private _fltnum As Integer = -1
        Private _state As String = String.Empty
        ''' <summary>
        ''' retryCount, pct and inSimCount start at 0 and only change through their setters. This
        ''' class never increments them itself.
        ''' </summary>
        Private _retryCount As Integer = 0
        ''' <summary>
        ''' pct is an Integer here, but in passedAircraft_Information it is a Double. Copying
        ''' between the two classes needs a rounding or truncation choice.
        ''' </summary>
        Private _pct As Integer = 0
        Private _isGA As Boolean = False
        Private _dep As String = String.Empty
        Private _arr As String = String.Empty

        Private _inSimCount As Integer = 0
        Private _rwy As String = String.Empty


        Public Property utlID As String
            Get
                Return Me._utlID
            End Get
            Set(value As String)
                Me._utlID = value
            End Set
        End Property

        Public Property fsID As String
            Get
                Return Me._fsID
            End Get
            Set(value As String)
                Me._fsID = value
            End Set
        End Property

        Public Property acftID As Integer
            Get
                Return Me._acftID
            End Get
            Set(value As Integer)
                Me._acftID = value
            End Set
        End Property

        Public Property tailNumber As String
            Get
                Return Me._tailNumber
            End Get
            Set(value As String)
                Me._tailNumber = value
            End Set
        End Property

        Public Property callsign As String
            Get
                Return Me._callsign
            End Get
            Set(value As String)
                Me._callsign = value
            End Set
        End Property

        Public Property fsTitle As String
            Get
                Return Me._fsTitle
            End Get
            Set(value As String)
                Me._fsTitle = value
            End Set
        End Property

        Public Property fltnum As Integer
            Get
                Return Me._fltnum
            End Get
            Set(value As Integer)
                Me._fltnum = value
            End Set
        End Property

        ''' <summary>
        ''' state is a free-form string, and nothing in this class restricts which values it may
        ''' hold.
        ''' </summary>
        Public Property state As String
            Get
                Return Me._state
            End Get
            Set(value As String)
                Me._state = value
            End Set
        End Property

        Public Property retryCount As Integer
            Get
                Return Me._retryCount
            End Get
            Set(value As Integer)
                Me._retryCount = value
            End Set
        End Property

        Public Property pct As Integer
            Get
                Return Me._pct
            End Get
            Set(value As Integer)
                Me._pct = value
            End Set
        End Property

        Public Property isGA As Boolean
            Get
                Return Me._isGA
            End Get
            Set(value As Boolean)
                Me._isGA = value
            End Set
        End Property

        Public Property dep As String
            Get
                Return Me._dep
            End Get
            Set(value As String)
                Me._dep = value
            End Set
        End Property

        Public Property arr As String
            Get
                Return Me._arr
            End Get
            Set(value As String)
                Me._arr = value
            End Set
        End Property

        Public Property inSimCount As Integer
            Get
                Return Me._inSimCount
            End Get
            Set(value As Integer)
                Me._inSimCount = value
            End Set
        End Property

        Public Property rwy As String
            Get
                Return Me._rwy
            End Get
            Set(value As String)
                Me._rwy = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves every field at its declared default, so ToString returns an empty string until
        ''' callsign is set.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Fills only the five identifying values. The flight number, state, route, runway and
        ''' counters keep their defaults (-1, empty or 0) until set separately.
        ''' </summary>
        Public Sub New(ByVal uID As String, ByVal fID As String, ByVal aID As Integer, ByVal tail As String, ByVal cs As String)

            utlID = uID
            fsID = fID
            acftID = aID
            tailNumber = tail
            callsign = cs
        End Sub

        ''' <summary>
        ''' Returns the callsign as stored, without trimming. An unset callsign gives an empty
        ''' string, not the type name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return callsign
        End Function

    End Class

    ''' <summary>
    ''' Describes an aircraft sitting at an airport, with its three codes, times, identifiers and
    ''' route endpoints. Each endpoint has a second field for its ISO code, which intl compares.
    ''' </summary>
    Public Class onGround_Information
        Private _cCode As String = String.Empty
        Private _oCode As String = String.Empty
        Private _eCode As String = String.Empty

        ''' <summary>
        ''' aTime and dTime start at -1, and neither the constructors nor the property code here
        ''' ever assign them.
        ''' </summary>
        Private _aTime As Integer = -1
        Private _dTime As Integer = -1

        Private _icao As String = String.Empty
        Private _tailNumber As String = String.Empty
        Private _callsign As String = String.Empty
        Private _fltnum As Integer = -1
        Private _acftID As Integer = -1
        Private _simID As String = String.Empty
        Private _title As String = String.Empty
        ''' <summary>
        ''' density defaults to 0 and is never set by the constructors shown here.
        ''' </summary>
        Private _density As Integer = 0
        Private _isGA As Boolean = False

        Private _dep As String = String.Empty
        ''' <summary>
        ''' dep_iso and arr_iso are read only by intl, and they are never filled by the schedule
        ''' constructor.
        ''' </summary>
        Private _dep_iso As String = String.Empty
        Private _arr As String = String.Empty
        Private _arr_iso As String = String.Empty

        Public Property cCode As String
            Get
                Return Me._cCode
            End Get
            Set(value As String)
                Me._cCode = value
            End Set
        End Property

        Public Property oCode As String
            Get
                Return Me._oCode
            End Get
            Set(value As String)
                Me._oCode = value
            End Set
        End Property

        Public Property eCode As String
            Get
                Return Me._eCode
            End Get
            Set(value As String)
                Me._eCode = value
            End Set
        End Property


        Public Property aTime As Integer
            Get
                Return Me._aTime
            End Get
            Set(value As Integer)
                Me._aTime = value
            End Set
        End Property


        Public Property dTime As Integer
            Get
                Return Me._dTime
            End Get
            Set(value As Integer)
                Me._dTime = value
            End Set
        End Property

        Public Property icao As String
            Get
                Return Me._icao
            End Get
            Set(value As String)
                Me._icao = value
            End Set
        End Property


        Public Property tailNumber As String
            Get
                Return Me._tailNumber
            End Get
            Set(value As String)
                Me._tailNumber = value
            End Set
        End Property

        Public Property callsign As String
            Get
                Return Me._callsign
            End Get
            Set(value As String)
                Me._callsign = value
            End Set
        End Property

        Public Property fltnum As Integer
            Get
                Return Me._fltnum
            End Get
            Set(value As Integer)
                Me._fltnum = value
            End Set
        End Property

        Public Property acftID As Integer
            Get
                Return Me._acftID
            End Get
            Set(value As Integer)
                Me._acftID = value
            End Set
        End Property

        Public Property simID As String
            Get
                Return Me._simID
            End Get
            Set(value As String)
                Me._simID = value
            End Set
        End Property

        Public Property title As String
            Get
                Return Me._title
            End Get
            Set(value As String)
                Me._title = value
            End Set
        End Property

        Public Property density As Integer
            Get
                Return Me._density
            End Get
            Set(value As Integer)
                Me._density = value
            End Set
        End Property

        Public Property isGA As Boolean
            Get
                Return Me._isGA
            End Get
            Set(value As Boolean)
                Me._isGA = value
            End Set
        End Property

        Public Property dep As String
            Get
                Return Me._dep
            End Get
            Set(value As String)
                Me._dep = value
            End Set
        End Property


        Public Property dep_iso As String
            Get
                Return Me._dep_iso
            End Get
            Set(value As String)
                Me._dep_iso = value
            End Set
        End Property

        Public Property arr As String
            Get
                Return Me._arr
            End Get
            Set(value As String)
                Me._arr = value
            End Set
        End Property

        Public Property arr_iso As String
            Get
                Return Me._arr_iso
            End Get
            Set(value As String)
                Me._arr_iso = value
            End Set
        End Property

        ''' <summary>
        ''' The aircraft's next leg leaves for another country.
        ''' </summary>
        Public ReadOnly Property intl As Boolean
            Get
                ' Both codes are trimmed before the comparison, so "US " and "US" count as the
                ' same, giving False. Two empty codes also give False. One empty code and one
                ' filled code give True, so a half-filled route reads as crossing a border.
                Return Me._dep_iso.Trim <> Me._arr_iso.Trim
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies the three codes, acftID and fltnum from the schedule and stores apt as icao.
        ''' Times, tail number, callsign, title and all four route fields stay at their defaults.
        ''' Because both ISO codes stay empty, intl returns False until they are set.
        ''' </summary>
        Public Sub New(ByRef fs As DataContainers.fltinfo.flight_schedule, ByVal apt As String)
            cCode = fs.cCode
            oCode = fs.oCode
            eCode = fs.eCode
            acftID = fs.acftID
            icao = apt
            fltnum = fs.fltnum
        End Sub
    End Class


    ''' <summary>
    ''' Describes an aircraft that has been passed. Unlike the other two holders, it has no
    ''' constructor besides the implicit empty one, so every value must be assigned after creation.
    ''' </summary>
    Public Class passedAircraft_Information
        Private _cCode As String = String.Empty
        Private _oCode As String = String.Empty
        Private _eCode As String = String.Empty
        Private _tailNumber As String = String.Empty
        Private _callsign As String = String.Empty
        Private _fltnum As Integer = -1
        Private _acftID As Integer = -1
        ''' <summary>
        ''' fsID is an Integer defaulting to -1 here, while inSim_Information keeps fsID as a
        ''' string.
        ''' </summary>
        Private _fsID As Integer = -1
        Private _title As String = String.Empty
        Private _planName As String = String.Empty
        ''' <summary>
        ''' pct and dist are Doubles starting at 0.0. Nothing here limits their range, so any scale
        ''' is set by whoever writes them.
        ''' </summary>
        Private _pct As Double = 0.0
        Private _dist As Double = 0.0
        Private _density As Integer = 0
        Private _isGA As Boolean = False

        Private _dep As String = String.Empty
        Private _dep_iso As String = String.Empty
        Private _arr As String = String.Empty
        Private _arr_iso As String = String.Empty

        ''' <summary>
        ''' dTime and aTime default to -1, like the matching fields in onGround_Information.
        ''' </summary>
        Private _dTime As Integer = -1
        Private _aTime As Integer = -1

        Public Property cCode As String
            Get
                Return Me._cCode
            End Get
            Set(value As String)
                Me._cCode = value
            End Set
        End Property

        Public Property oCode As String
            Get
                Return Me._oCode
            End Get
            Set(value As String)
                Me._oCode = value
            End Set
        End Property

        Public Property eCode As String
            Get
                Return Me._eCode
            End Get
            Set(value As String)
                Me._eCode = value
            End Set
        End Property

        Public Property tailNumber As String
            Get
                Return Me._tailNumber
            End Get
            Set(value As String)
                Me._tailNumber = value
            End Set
        End Property

        Public Property callsign As String
            Get
                Return Me._callsign
            End Get
            Set(value As String)
                Me._callsign = value
            End Set
        End Property

        Public Property fltnum As Integer
            Get
                Return Me._fltnum
            End Get
            Set(value As Integer)
                Me._fltnum = value
            End Set
        End Property

        Public Property acftID As Integer
            Get
                Return Me._acftID
            End Get
            Set(value As Integer)
                Me._acftID = value
            End Set
        End Property

        Public Property fsID As Integer
            Get
                Return Me._fsID
            End Get
            Set(value As Integer)
                Me._fsID = value
            End Set
        End Property

        Public Property title As String
            Get
                Return Me._title
            End Get
            Set(value As String)
                Me._title = value
            End Set
        End Property

        Public Property planName As String
            Get
                Return Me._planName
            End Get
            Set(value As String)
                Me._planName = value
            End Set
        End Property

        ''' <summary>
        ''' Stores the value unchanged, with no clamping, so callers should decide whether it holds
        ''' a fraction or a whole percentage before writing.
        ''' </summary>
        Public Property pct As Double
            Get
                Return Me._pct
            End Get
            Set(value As Double)
                Me._pct = value
            End Set
        End Property

        Public Property dist As Double
            Get
                Return Me._dist
            End Get
            Set(value As Double)
                Me._dist = value
            End Set
        End Property

        Public Property density As Integer
            Get
                Return Me._density
            End Get
            Set(value As Integer)
                Me._density = value
            End Set
        End Property

        Public Property isGA As Boolean
            Get
                Return Me._isGA
            End Get
            Set(value As Boolean)
                Me._isGA = value
            End Set
        End Property

        Public Property dep As String
            Get
                Return Me._dep
            End Get
            Set(value As String)
                Me._dep = value
            End Set
        End Property


        Public Property dep_iso As String
            Get
                Return Me._dep_iso
            End Get
            Set(value As String)
                Me._dep_iso = value
            End Set
        End Property

        Public Property arr As String
            Get
                Return Me._arr
            End Get
            Set(value As String)
                Me._arr = value
            End Set
        End Property

        Public Property arr_iso As String
            Get
                Return Me._arr_iso
            End Get
            Set(value As String)
                Me._arr_iso = value
            End Set
        End Property

        ''' <summary>
        ''' Stores the departure time as a plain Integer with no unit conversion. Comparisons with
        ''' aTime depend on both being written in the same unit.
        ''' </summary>
        Public Property dTime As Integer
            Get
                Return Me._dTime
            End Get
            Set(value As Integer)
                Me._dTime = value
            End Set
        End Property

        Public Property aTime As Integer
            Get
                Return Me._aTime
            End Get
            Set(value As Integer)
                Me._aTime = value
            End Set
        End Property

    End Class

End Namespace
