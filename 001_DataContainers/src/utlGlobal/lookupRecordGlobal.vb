' Holds serializable lookup records: country_information and fallback_information each pair a code
' with a list of strings and clone by copying that list into a new one. parking only carries three
' integer counts.
Namespace utlGlobal
<Serializable()> Public Class country_information : Implements ICloneable
    Public Property code() As String
        Get
            Return Me._code
        End Get
        Set(ByVal value As String)
            Me._code = value
        End Set
    End Property
    Private _code As String = String.Empty

    Public Property name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal value As String)
            Me._name = value
        End Set
    End Property
    Private _name As String = String.Empty

    Public Property iso() As String
        Get
            Return Me._iso
        End Get
        Set(ByVal value As String)
            Me._iso = value
        End Set
    End Property
    Private _iso As String = String.Empty

    Public Property rules() As List(Of String)
        Get
            Return Me._rules
        End Get
        Set(ByVal value As List(Of String))
            Me._rules = value
        End Set
    End Property
    Private _rules As List(Of String) = New List(Of String)

    ''' <summary>
    ''' Copies the rule strings into the clone's own list, so adding or removing rules on the copy
    ''' leaves the original list unchanged; the strings themselves are immutable and need no further
    ''' copying.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim tc As New country_information
        tc.code = Me.code
        tc.name = Me.name
        tc.iso = Me.iso
        For Each item In Me.rules
            tc.rules.Add(item)
        Next
        Return tc
    End Function
End Class

<Serializable()> Public Class fallback_information : Implements ICloneable
    Public Property code() As String
        Get
            Return Me._code
        End Get
        Set(ByVal value As String)
            Me._code = value
        End Set
    End Property
    Private _code As String = String.Empty

    Public Property fallback() As List(Of String)
        Get
            Return Me._fallback
        End Get
        Set(ByVal value As List(Of String))
            Me._fallback = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty list, so Clone and callers can add entries to a new object at once.
    ''' </summary>
    Private _fallback As List(Of String) = New List(Of String)

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim tc As New fallback_information
        tc.code = Me.code
        For Each item In Me.fallback
            tc.fallback.Add(item)
        Next
        Return tc
    End Function
End Class

''' <summary>
''' Unlike the classes above, it has no Serializable attribute and no Clone, and its three counts
''' default to zero.
''' </summary>
<Serializable()> Public Class parking
    Public Property sml_ramp As Integer
    Public Property med_ramp As Integer
    Public Property lrg_ramp As Integer
End Class
End Namespace
