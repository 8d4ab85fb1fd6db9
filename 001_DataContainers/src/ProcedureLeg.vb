' Represents one leg of a procedure: a leg type, an ident, a Location and an airway connection
' value. A leg can be parsed from a comma-separated record, built from a tmpProcedureLegInfo, or
' copied with Clone, which calls Location.Clone to get the copy's Location.
Imports AviationMath.Navigation
Imports System.Math
Imports AviationMath

Public Class ProcedureLeg
    Implements ICloneable


    '_legType String Property
    Private _legType As String = String.Empty
    Public Property legType() As String
        Get
            Return _legType
        End Get
        Set(ByVal value As String)
            _legType = value
        End Set
    End Property


    '_ident String Property
    Private _ident As String = String.Empty
    Public Property ident() As String
        Get
            Return _ident
        End Get
        Set(ByVal value As String)
            _ident = value
        End Set
    End Property


    '_loc Location Property
    Private _loc As Location
    Public Property loc() As Location
        Get
            Return _loc
        End Get
        Set(ByVal value As Location)
            _loc = value
        End Set
    End Property


    '_awyConnection airway_type Property
    Private _awyConnection As airway_type = airway_type.none
    Public Property awyConnection() As airway_type
        Get
            Return _awyConnection
        End Get
        Set(ByVal value As airway_type)
            _awyConnection = value
        End Set
    End Property


    'Creates a new Instance of ProcedureLeg
    Public Sub New()
        legType = String.Empty
        ident = String.Empty
    End Sub

    ''' <summary>
    ''' Example: "TF,WPT01, 50.5,8.25" gives ident WPT01 and a Location with latitude 50.5 and
    ''' longitude 8.25. The leg type is trimmed and upper-cased before matching, so " tf" is
    ''' accepted too.
    ''' </summary>
    Public Sub New(ByVal inString As String)
        Dim inStringDat As String()
        Dim inStringVal As String
        Dim inStringLon As Double
        Dim inStringLat As Double
        inStringDat = inString.Split(","c)

        inStringVal = inStringDat(0).Trim
        Select Case inStringVal.Trim.ToUpper
            ' For these types, field 1 is the ident, field 2 the latitude and field 3 the
            ' longitude. A short or non-numeric record throws.
            Case "IF", "DF", "TF", "CF"

                inStringVal = inStringDat(1).Trim
                inStringLat = Double.Parse(inStringDat(2))
                inStringLon = Double.Parse(inStringDat(3))

                ident = inStringVal.Trim
                loc = New Location(inStringLat, inStringLon)

            Case Else
                ' Any other leg type leaves ident empty, loc Nothing and awyConnection at none,
                ' without raising an exception.
                Return
        End Select

    End Sub

    ''' <summary>
    ''' awyConnection stays none here. leg.loc must be set, because its Clone is called without a
    ''' check.
    ''' </summary>
    Public Sub New(ByVal leg As tmpProcedureLegInfo)
        legType = leg.lType
        ident = leg.ident
        loc = CType(leg.loc.Clone, Location)
    End Sub

    ''' <summary>
    ''' loc must be set before cloning, because Location.Clone is called on it without a check.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim pLeg As New ProcedureLeg

        pLeg.legType = Me.legType
        pLeg.ident = Me.ident
        pLeg.loc = CType(Me.loc.Clone, Location)
        pLeg.awyConnection = Me.awyConnection

        Dim retleg As ProcedureLeg = pLeg
        Return retleg
    End Function
End Class
