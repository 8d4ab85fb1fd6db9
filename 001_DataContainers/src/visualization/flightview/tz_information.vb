' Holds a name, an opaque color, an abbreviation and a flag, and raises a change notification
' through the PropertyChange base each time a property is set. One constructor fills the first
' three from a delimited text line.
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Windows.Media

Namespace visualization.flightview
<Serializable()> _
Public Class tz_information
    Inherits PropertyChange

    Private _name As String = String.Empty
    Private _tzColor As Color
    Private _abbrev As String = String.Empty
    Private _hasNoda As Boolean = False

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal newValue As String)
            _name = newValue
            OnPropertyChanged("name")
        End Set
    End Property

    Public Property tzColor() As Color
        Get
            Return _tzColor
        End Get
        Set(ByVal newValue As Color)
            _tzColor = newValue
            OnPropertyChanged("tzColor")
        End Set
    End Property

    Public Property abbrev() As String
        Get
            Return _abbrev
        End Get
        Set(ByVal newValue As String)
            _abbrev = newValue
            OnPropertyChanged("abbrev")
        End Set
    End Property

    Public Property hasNoda() As Boolean
        Get
            Return _hasNoda
        End Get
        Set(ByVal newValue As Boolean)
            _hasNoda = newValue
            OnPropertyChanged("hasNoda")
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Parses name|r,g,b|abbrev: "A | 10, 20, 30|B" gives name "A", color 10, 20, 30 at alpha 255,
    ''' and abbrev "B". The name and color parts are trimmed, but the abbreviation is not. Any
    ''' failure, such as a missing part, a non-number or a channel above 255 failing CByte, is
    ''' swallowed. The properties set before it are kept.
    ''' </summary>
    Public Sub New(ByVal inString As String)
        Dim temp() As String
        Dim rgbcolor() As String
        Dim blue, green, red As Integer

        Try
            temp = inString.Split("|"c)
            name = temp(0).Trim
            rgbcolor = temp(1).Split(","c)
            red = Integer.Parse(rgbcolor(0).Trim)
            green = Integer.Parse(rgbcolor(1).Trim)
            blue = Integer.Parse(rgbcolor(2).Trim)
            tzColor = Color.FromArgb(255, CByte(red), CByte(green), CByte(blue))
            abbrev = temp(2)
        Catch ex As Exception

        End Try
    End Sub


End Class

End Namespace
