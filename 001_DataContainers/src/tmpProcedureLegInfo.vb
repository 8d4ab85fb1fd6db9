''' <summary>
''' Holds one leg record together with its own copy of the procedure header it belongs to.
''' </summary>
Public Class tmpProcedureLegInfo

    '_base tmpProcedureInfo Property
    Private _base As tmpProcedureInfo
    Public Property base() As tmpProcedureInfo
        Get
            Return _base
        End Get
        Set(ByVal value As tmpProcedureInfo)
            _base = value
        End Set
    End Property


    '_lType String Property
    Private _lType As String
    Public Property lType() As String
        Get
            Return _lType
        End Get
        Set(ByVal value As String)
            _lType = value
        End Set
    End Property

    '_ident String Property
    Private _ident As String
    Public Property ident() As String
        Get
            Return _ident
        End Get
        Set(ByVal value As String)
            _ident = value
        End Set
    End Property


    '_loc Location Property
    Private _loc As AviationMath.Location
    Public Property loc() As AviationMath.Location
        Get
            Return _loc
        End Get
        Set(ByVal value As AviationMath.Location)
            _loc = value
        End Set
    End Property


    'Creates a new Instance of tmpProcedureLegInfo
    Public Sub New()
        base = New tmpProcedureInfo
        lType = String.Empty
        ident = String.Empty

    End Sub


    ''' <summary>
    ''' Record fields are 0 = leg type, 1 = ident, 2 = latitude, 3 = longitude. Double.Parse follows
    ''' the current culture, so the decimal separator depends on the thread's culture.
    ''' </summary>
    Public Sub New(ByVal inString As String, ByVal pInfo As tmpProcedureInfo)
        base = New tmpProcedureInfo
        lType = String.Empty
        ident = String.Empty

        Dim inStringDat As String()
        Dim inStringLon As Double
        Dim inStringLat As Double

        ' Replaces the blank header made above with a clone, so later edits to pInfo do not reach
        ' this leg.
        Me.base = CType(pInfo.Clone, tmpProcedureInfo)
        inStringDat = inString.Split(","c)
        Me.lType = inStringDat(0).Trim
        Me.ident = inStringDat(1).Trim

        inStringLat = Double.Parse(inStringDat(2))
        inStringLon = Double.Parse(inStringDat(3))
        Me.loc = New AviationMath.Location(inStringLat, inStringLon)

    End Sub
End Class
