' Groups an ordered list of ProcedureLegs under a transition type, a name and a heading. Clone
' builds a new transition and adds a clone of each leg to the new object's own list. That list can
' then change without touching the original's.
Imports AviationMath.Navigation
Imports System.Math
Imports AviationMath

Public Class ProcedureTransition
    Implements ICloneable


    '_transType transition_type Property
    Private _transType As transition_type
    Public Property transType() As transition_type
        Get
            Return _transType
        End Get
        Set(ByVal value As transition_type)
            _transType = value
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

    '_heading Double Property
    Private _heading As Double = Double.MinValue
    ''' <summary>
    ''' Stays Double.MinValue until assigned, a value that no real heading, such as 0 or 270, takes.
    ''' </summary>
    Public Property heading() As Double
        Get
            Return _heading
        End Get
        Set(ByVal value As Double)
            _heading = value
        End Set
    End Property

    '_legs List(Of ProcedureLeg) Property
    Private _legs As New Generic.List(Of ProcedureLeg)
    Public Property legs() As Generic.List(Of ProcedureLeg)
        Get
            Return _legs
        End Get
        Set(ByVal value As Generic.List(Of ProcedureLeg))
            _legs = value
        End Set
    End Property

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim pTrans As New ProcedureTransition

        pTrans.transType = Me.transType
        pTrans.name = Me.name
        pTrans.heading = Me.heading

        Dim retPT As ProcedureTransition = pTrans

        ' Legs are cloned in order, so leg order is kept. An empty list gives an empty copy, and a
        ' leg whose loc is Nothing makes this throw.
        For Each leg As ProcedureLeg In Me.legs
            retPT.legs.Add(CType(leg.Clone, ProcedureLeg))
        Next
        Return retPT
    End Function

End Class
