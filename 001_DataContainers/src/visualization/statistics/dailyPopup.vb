Namespace visualization.statistics
''' <summary>
''' Holds one day's domestic, international and total counts, with header labels and formatted
''' display text, for a view to bind to. Each setter stores its value and then raises change
''' notifications through the inherited OnPropertyChanged. The integer setters also announce the
''' read-only property derived from that value, so the displayed text refreshes with it. DayName
''' turns the stored day index into a full weekday name by selecting a pipe-joined pair and keeping
''' its second half.
''' </summary>
Public Class DailyPopup
    Inherits PropertyChange

    ''' <summary>
    ''' Raw day index read by DayName; the setter does no range check, so any integer is kept as
    ''' given.
    ''' </summary>
    Private _dayValue As Integer

    ''' <summary>
    ''' The header labels start with these defaults until a setter replaces them, and the setters
    ''' accept any string.
    ''' </summary>
    Private _domesticHeader As String = "Domestic:"
    Private _internationalHeader As String = "International:"
    Private _totalHeader As String = "TOTAL:"
    Private _domesticValue As Integer
    Private _internationalValue As Integer
    ''' <summary>
    ''' The total is set by the caller on its own and is never computed from the other two values,
    ''' so it can differ from their sum.
    ''' </summary>
    Private _totalValue As Integer

    Public Property DayValue() As Integer
        Get
            Return _dayValue
        End Get
        Set(ByVal newValue As Integer)
            _dayValue = newValue
            OnPropertyChanged("dayValue")
            ' DayName has no field of its own and is computed from _dayValue, so it is announced
            ' here; without this, a bound day label would keep showing the old name.
            OnPropertyChanged("DayName")
        End Set
    End Property

    Public Property DomesticHeader() As String
        Get
            Return _domesticHeader
        End Get
        Set(ByVal newValue As String)
            _domesticHeader = newValue
            OnPropertyChanged("domesticHeader")
        End Set
    End Property

    Public Property InternationalHeader() As String
        Get
            Return _internationalHeader
        End Get
        Set(ByVal newValue As String)
            _internationalHeader = newValue
            OnPropertyChanged("internationalHeader")
        End Set
    End Property

    Public Property TotalHeader() As String
        Get
            Return _totalHeader
        End Get
        Set(ByVal newValue As String)
            _totalHeader = newValue
            OnPropertyChanged("totalHeader")
        End Set
    End Property

    Public Property DomesticValue() As Integer
        Get
            Return _domesticValue
        End Get
        Set(ByVal newValue As Integer)
            _domesticValue = newValue
            OnPropertyChanged("domesticValue")
            ' DomesticDisplay has no setter, so this second notification is its only signal that
            ' the formatted text changed.
            OnPropertyChanged("DomesticDisplay")
        End Set
    End Property

    Public Property InternationalValue() As Integer
        Get
            Return _internationalValue
        End Get
        Set(ByVal newValue As Integer)
            _internationalValue = newValue
            OnPropertyChanged("internationalValue")
            OnPropertyChanged("InternationalDisplay")
        End Set
    End Property

    Public Property TotalValue() As Integer
        Get
            Return _totalValue
        End Get
        Set(ByVal newValue As Integer)
            _totalValue = newValue
            OnPropertyChanged("totalValue")
            OnPropertyChanged("TotalDisplay")
        End Set
    End Property

    ''' <summary>
    ''' N0 formats with group separators and no decimals in the current culture, so 12345 gives
    ''' "12,345" under en-US.
    ''' </summary>
    Public ReadOnly Property DomesticDisplay() As String
        Get
            Return _domesticValue.ToString("N0")
        End Get
    End Property

    Public ReadOnly Property InternationalDisplay() As String
        Get
            Return _internationalValue.ToString("N0")
        End Get
    End Property

    ''' <summary>
    ''' Negative totals keep the culture's minus sign, so -1500 gives "-1,500" under en-US.
    ''' </summary>
    Public ReadOnly Property TotalDisplay() As String
        Get
            Return _totalValue.ToString("N0")
        End Get
    End Property

    ''' <summary>
    ''' 0 is Monday. Every other value, including negatives and anything above 6, gives Sunday. This
    ''' differs from System.DayOfWeek, where 0 is Sunday.
    ''' </summary>
    Public ReadOnly Property DayName() As String
        Get
            ' Break out the substring and get the part
            ' after the medial pipe.
            Dim dayTemp As String = ""
            ' Example: DayValue 3 picks "Thu|Thursday", Split returns {"Thu", "Thursday"} and
            ' "Thursday" comes back; DayValue 7 falls to Case Else and gives "Sunday".
            Select Case _dayValue
                Case 0
                    dayTemp = "Mon|Monday"
                Case 1
                    dayTemp = "Tue|Tuesday"
                Case 2
                    dayTemp = "Wed|Wednesday"
                Case 3
                    dayTemp = "Thu|Thursday"
                Case 4
                    dayTemp = "Fri|Friday"
                Case 5
                    dayTemp = "Sat|Saturday"
                Case Else
                    dayTemp = "Sun|Sunday"
            End Select

            ' Index 1 always exists because every case string holds exactly one pipe.
            Dim temp2() As String = dayTemp.Split("|"c)
            Return temp2(1)
        End Get
    End Property

End Class
End Namespace
