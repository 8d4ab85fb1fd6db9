''' <summary>
''' Holds the header of one airport procedure read from a comma-separated record: airport code, SID
''' or STAR kind, name, ident, transition kind and an RNAV flag. The parsing constructor sets the
''' kind from field 0. It then maps the numeric code in field 3 to a transition type, using the kind
''' and, for some codes, a runway lookup. Clone copies each field into a new object, and
''' tmpProcedureLegInfo keeps such a clone as its base.
''' </summary>
Public Class tmpProcedureInfo
    Implements ICloneable


    '_icao String Property
    Private _icao As String
    Public Property icao() As String
        Get
            Return _icao
        End Get
        Set(ByVal value As String)
            _icao = value
        End Set
    End Property


    '_pType procedure_type Property
    Private _pType As procedure_type
    Public Property pType() As procedure_type
        Get
            Return _pType
        End Get
        Set(ByVal value As procedure_type)
            _pType = value
        End Set
    End Property


    '_tType transition_type Property
    Private _tType As transition_type
    Public Property tType() As transition_type
        Get
            Return _tType
        End Get
        Set(ByVal value As transition_type)
            _tType = value
        End Set
    End Property

    '_name String Property
    Private _name As String
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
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

    '_isRNAV Boolean Property
    Private _isRNAV As Boolean
    Public Property isRNAV() As Boolean
        Get
            Return _isRNAV
        End Get
        Set(ByVal value As Boolean)
            _isRNAV = value
        End Set
    End Property


    'Creates a new Instance of tmpProcedureInfo
    Public Sub New()
        name = String.Empty
        ident = String.Empty
        isRNAV = False
    End Sub


    ''' <summary>
    ''' Fields are 0 = SID or STAR, 1 = name, 2 = ident and 3 = numeric code. A record with fewer
    ''' than four fields, or a code that is not an integer, throws. rwyList is only read.
    ''' </summary>
    Public Sub New(ByVal inString As String, ByVal apt As String, ByRef rwyList As Generic.List(Of String))
        name = String.Empty
        ident = String.Empty
        isRNAV = False

        Dim inStringDat As String()
        inStringDat = inString.Split(","c)


        Me.icao = apt
        ' Any other text leaves pType at its default value, and the IIf checks below then treat it
        ' as not sid.
        Select Case inStringDat(0).Trim.ToUpper
            Case "SID"
                pType = procedure_type.sid
            Case "STAR"
                pType = procedure_type.star
        End Select

        name = inStringDat(1).Trim
        ident = inStringDat(2).Trim

        ' Codes 1 to 3 leave isRNAV False and codes 4 to 6 set it True. Apart from that, codes 4,
        ' 5 and 6 map to transition types just as 1, 2 and 3 do.
        Select Case Integer.Parse(inStringDat(3))
            Case 1
                '1 - ALL - Can be used as SID/STAR (without transition) - Departure/Arrival
                Me.tType = IIf(Me.pType = procedure_type.sid, transition_type.runway, transition_type.arrival)
                isRNAV = False
            Case 2
                '2 - RWY - Can be used as SID/STAR (with runway connection) - Runway/Common
                If Not ident.Trim.ToUpper = "ALL" AndAlso runwayInIdent(ident, rwyList) Then
                    Me.tType = IIf(Me.pType = procedure_type.sid, transition_type.runway, transition_type.runway)
                Else
                    Me.tType = IIf(Me.pType = procedure_type.sid, transition_type.common, transition_type.common)
                End If

                isRNAV = False
            Case 3
                '3 - ENR - Can be used as SID/STAR (with transition select) - Departure/Runway
                Me.tType = IIf(Me.pType = procedure_type.sid, transition_type.departure, transition_type.runway)
                isRNAV = False
            Case 4
                'Type 4 Routings
                Me.tType = IIf(Me.pType = procedure_type.sid, transition_type.runway, transition_type.arrival)
                isRNAV = True
            Case 5
                '5 - RWY - Can be used as SID/STAR (with runway connection) - Runway/Common
                If Not ident.Trim.ToUpper = "ALL" AndAlso runwayInIdent(ident, rwyList) Then
                    Me.tType = IIf(Me.pType = procedure_type.sid, transition_type.runway, transition_type.runway)
                Else
                    Me.tType = IIf(Me.pType = procedure_type.sid, transition_type.common, transition_type.common)
                End If
                isRNAV = True
            Case 6
                '6 - ENR - Can be used as SID/STAR (with transition select) - Departure/Runway
                Me.tType = IIf(Me.pType = procedure_type.sid, transition_type.departure, transition_type.runway)
                isRNAV = True
            ' An unknown code leaves tType at its default value and isRNAV False.
            Case Else
                Beep()
        End Select
    End Sub

    ''' <summary>
    ''' Copies each field one by one. All of them are strings, enums or a Boolean, so the copy holds
    ''' no nested object shared with the source.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim tInfo As New tmpProcedureInfo

        tInfo.icao = Me.icao
        tInfo.ident = Me.ident
        tInfo.isRNAV = Me.isRNAV
        tInfo.name = Me.name
        tInfo.pType = Me.pType
        tInfo.tType = Me.tType

        Return tInfo
    End Function

    ''' <summary>
    ''' Returns True at the first entry that equals identString once both are trimmed and
    ''' upper-cased. An empty list gives False.
    ''' </summary>
    Private Function runwayInIdent(ByVal identString As String, ByRef rwyList As Generic.List(Of String)) As Boolean


        For Each itm As String In rwyList
            If itm.Trim.ToUpper = identString.Trim.ToUpper Then Return True
        Next

        Return False
    End Function
End Class
