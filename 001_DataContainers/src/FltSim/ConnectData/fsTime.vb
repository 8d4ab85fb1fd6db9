' Splits clock readings, given as seconds counts plus weekday numbers, into hour, minute, second
' and weekday fields for zulu and local time, and keeps the raw inputs and the sim rate beside
' them. Only the split fields call the inherited OnPropertyChanged when set; the raw inputs and
' the rate are plain storage. ToString renders the zulu time with a weekday prefix followed by the
' raw inputs, and Clone copies the zulu fields and the rate into a new instance.
Namespace FltSim.ConnectData
Public Class fsTime
    Inherits PropertyChange
    Implements ICloneable

    Private _zHour As Integer = 0
    Private _zMinute As Integer = 0
    Private _zSecond As Integer = 0
    Private _zDow As Integer = 0
    Private _lHour As Integer = 0
    Private _lMinute As Integer = 0
    Private _lSecond As Integer = 0
    Private _lDow As Integer = 0
    Private _simRate As Double
    Private _inZulu As Integer
    Private _inZuluDow As Integer
    Private _inLocal As Integer
    Private _inLocalDow As Integer

    Public Property simRate As Double
        Get
            Return _simRate
        End Get
        Set(value As Double)
            _simRate = value
        End Set
    End Property
    Public Property inZulu As Integer
        Get
            Return _inZulu
        End Get
        Set(value As Integer)
            _inZulu = value
        End Set
    End Property
    Public Property inZuluDow As Integer
        Get
            Return _inZuluDow
        End Get
        Set(value As Integer)
            _inZuluDow = value
        End Set
    End Property
    Public Property inLocal As Integer
        Get
            Return _inLocal
        End Get
        Set(value As Integer)
            _inLocal = value
        End Set
    End Property
    Public Property inLocalDow As Integer
        Get
            Return _inLocalDow
        End Get
        Set(value As Integer)
            _inLocalDow = value
        End Set
    End Property
    Public Property zHour As Integer
        Get
            Return _zHour
        End Get
        Set(ByVal value As Integer)
            _zHour = value
            OnPropertyChanged("zHour")
        End Set
    End Property
    Public Property zMinute As Integer
        Get
            Return _zMinute
        End Get
        Set(ByVal value As Integer)
            _zMinute = value
            OnPropertyChanged("zMinute")
        End Set
    End Property
    Public Property zSecond As Integer
        Get
            Return _zSecond
        End Get
        Set(ByVal value As Integer)
            ' Setting zSecond also overwrites lSecond, so any code that sets both has to set
            ' lSecond afterwards.
            _zSecond = value
            lSecond = value
            OnPropertyChanged("zSecond")
        End Set
    End Property
    Public Property zDow As Integer
        Get
            Return _zDow
        End Get
        Set(ByVal value As Integer)
            _zDow = value
            OnPropertyChanged("zDow")
        End Set
    End Property
    Public Property lHour As Integer
        Get
            Return _lHour
        End Get
        Set(ByVal value As Integer)
            _lHour = value
            OnPropertyChanged("lHour")
        End Set
    End Property
    Public Property lMinute As Integer
        Get
            Return _lMinute
        End Get
        Set(ByVal value As Integer)
            _lMinute = value
            OnPropertyChanged("lMinute")
        End Set
    End Property
    Public Property lSecond As Integer
        Get
            Return _lSecond
        End Get
        Set(ByVal value As Integer)
            _lSecond = value
            OnPropertyChanged("lSecond")
        End Set
    End Property
    Public Property lDow As Integer
        Get
            Return _lDow
        End Get
        Set(ByVal value As Integer)
            _lDow = value
            OnPropertyChanged("lDow")
        End Set
    End Property

    Public Sub New()
        'empty constructor for things not bothered by emptiness
    End Sub

    ''' <summary>
    ''' Fills the raw inputs first and then derives the split fields from them; the integer rate is
    ''' widened into the Double simRate.
    ''' </summary>
    Public Sub New(ByVal fsInput As Integer, ByVal fsDow As Integer,
                   ByVal fsLocalInput As Integer, ByVal fsLocalDow As Integer,
                   ByVal theRate As Integer)
        inZulu = fsInput
        inZuluDow = fsDow
        inLocal = fsLocalInput
        inLocalDow = fsLocalDow
        ' Fix truncates the floating division toward zero; for 45296 seconds this gives hour 12,
        ' minute Fix(2096/60)=34 and second 45296-43200-2040=56.
        zHour = Fix(fsInput / 3600)
        zMinute = Fix((fsInput - zHour * 3600) / 60)
        zSecond = fsInput - zHour * 3600 - zMinute * 60
        ' Shifts the incoming weekday down by one and wraps negatives, so input 0 becomes 6 and
        ' input 1 becomes 0; inputs above 7 are not wrapped.
        zDow = fsDow - 1
        If zDow < 0 Then
            zDow = zDow + 7

        End If

        lHour = Fix(fsLocalInput / 3600)
        lMinute = Fix((fsLocalInput - lHour * 3600) / 60)
        ' Runs after the zSecond assignment, so it replaces the zulu second that setter copied
        ' into lSecond.
        lSecond = fsLocalInput - lHour * 3600 - lMinute * 60
        lDow = fsLocalDow - 1
        If lDow < 0 Then
            lDow = lDow + 7

        End If
        simRate = theRate

    End Sub

    ''' <summary>
    ''' Builds text such as "Mon 12:34:56 zulu / rate: 1.00 (45296, 1, 45296, 1)"; the raw inputs
    ''' and the zulu split fields appear, but the local split fields do not.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim inZ As String = zHour.ToString("00") & ":" &
            zMinute.ToString("00") & ":" &
            zSecond.ToString("00") &
            " zulu / rate: " & simRate.ToString("#0.00")
        inZ = inZ & " (" & inZulu.ToString _
            & ", " & inZuluDow.ToString _
            & ", " & inLocal.ToString _
            & ", " & inLocalDow.ToString & ")"

        ' zDow values 0 to 5 map to Mon to Sat; 6 and any other value, including negatives set
        ' directly, print as Sun.
        Select Case zDow

            Case 0
                Return "Mon " & inZ
            Case 1
                Return "Tue " & inZ
            Case 2
                Return "Wed " & inZ
            Case 3
                Return "Thu " & inZ
            Case 4
                Return "Fri " & inZ
            Case 5
                Return "Sat " & inZ
            Case Else
                Return "Sun " & inZ

        End Select

    End Function

    ''' <summary>
    ''' Goes through the property setters, so the copy raises notifications and its lSecond ends up
    ''' equal to zSecond; the other local fields and the raw inputs stay at their defaults.
    ''' </summary>
    Function Clone() As Object Implements ICloneable.Clone

        Dim t1 As New fsTime

        t1.zHour = zHour
        t1.zMinute = zMinute
        t1.zSecond = zSecond
        t1.zDow = zDow
        t1.simRate = simRate

        Return t1

    End Function

End Class
End Namespace
