Imports AviationMath
''' <summary>
''' A named point with a position and a region.
''' </summary>
Public Class Waypoint
    Implements ICloneable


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


    '_region String Property
    Private _region As String = String.Empty
    Public Property region() As String
        Get
            Return _region
        End Get
        Set(ByVal value As String)
            _region = value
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


    'Creates a new Instance of Waypoint
    Public Sub New()
        ident = String.Empty
        region = String.Empty
    End Sub


    ''' <summary>
    ''' Record fields are 0 = ident, 1 = latitude, 2 = longitude, 3 = region. Any exception is
    ''' swallowed, and values set before the failure remain. For example, a three-field record gives
    ''' ident and loc with an empty region, and a bad latitude leaves loc as Nothing.
    ''' </summary>
    Public Sub New(ByVal inString As String)

        ident = String.Empty
        region = String.Empty

        Try
            Dim inStringDat As String()

            Dim inStringLon As Double
            Dim inStringLat As Double

            inStringDat = inString.Split(","c)


            ident = inStringDat(0).Trim

            inStringLat = Double.Parse(inStringDat(1))
            inStringLon = Double.Parse(inStringDat(2))

            loc = New Location(inStringLat, inStringLon)

            region = inStringDat(3).Trim

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Clones the location, so loc must be set before cloning.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim awpt As New Waypoint

        awpt.ident = Me.ident
        awpt.region = Me.region
        awpt.loc = CType(Me.loc.Clone, Location)

        Return awpt
    End Function


End Class
