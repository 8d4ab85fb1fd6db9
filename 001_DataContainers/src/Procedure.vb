' Holds one airport procedure as plain data: identifying fields plus its transitions, grouped as a
' list of runway transitions, a list of procedure transitions and a single common transition. The
' class only stores values and has no Clone of its own. Filling the lists and choosing which
' transition goes where is left to the code that builds a Procedure.
Imports AviationMath.Navigation
Imports System.Math
Imports AviationMath
Imports DataContainers.Navigation

Public Class Procedure
    '_icao String Property
    Private _icao As String = String.Empty
    Public Property icao() As String
        Get
            Return _icao
        End Get
        Set(ByVal value As String)
            _icao = value
        End Set
    End Property


    '_procType procedure_type Property
    Private _procType As procedure_type
    Public Property procType() As procedure_type
        Get
            Return _procType
        End Get
        Set(ByVal value As procedure_type)
            _procType = value
        End Set
    End Property

    '_name String Property
    Private _name As String = String.Empty
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    '_isRNAV Boolean Property
    Private _isRNAV As Boolean = False
    Public Property isRNAV() As Boolean
        Get
            Return _isRNAV
        End Get
        Set(ByVal value As Boolean)
            _isRNAV = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so callers can Add to it at once. The setter
    ''' keeps the caller's list object itself, so later changes through either reference show in
    ''' both; the same holds for procTransition.
    ''' </summary>
    Private _rwyTransition As New Generic.List(Of ProcedureTransition)
    Public Property rwyTransition() As Generic.List(Of ProcedureTransition)
        Get
            Return _rwyTransition
        End Get
        Set(ByVal value As Generic.List(Of ProcedureTransition))
            _rwyTransition = value
        End Set
    End Property

    Private _procTransition As New Generic.List(Of ProcedureTransition)
    Public Property procTransition() As Generic.List(Of ProcedureTransition)
        Get
            Return _procTransition
        End Get
        Set(ByVal value As Generic.List(Of ProcedureTransition))
            _procTransition = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as a fresh, empty ProcedureTransition, so it is not Nothing unless a caller assigns
    ''' Nothing.
    ''' </summary>
    Private _commonTransition As New ProcedureTransition
    Public Property commonTransition() As ProcedureTransition
        Get
            Return _commonTransition
        End Get
        Set(ByVal value As ProcedureTransition)
            _commonTransition = value
        End Set
    End Property

End Class
