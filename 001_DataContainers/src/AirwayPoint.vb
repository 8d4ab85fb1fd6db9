' Holds an airway fix with its location, type and list of outgoing AirwayConnection links, making
' it a node of an airway network. Parsing failures are stored in initializationError instead of
' being thrown. Clone returns a copy whose connection list is new and holds a clone of each link.
Imports AviationMath

Public Class AirwayPoint
    Implements ICloneable
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Reads ident, latitude and longitude from fields 1 to 3 of the comma-separated record.
    ''' </summary>
    Public Sub New(inString As String, awy As String)
        Try
            Dim splts() As String = inString.Split(",")
            Dim id As String = splts(1).Trim
            Dim lat As Double = Double.Parse(splts(2))
            Dim lon As Double = Double.Parse(splts(3))

            Me.ident = id
            Me.loc = New Location(lat, lon)

        Catch ex As Exception
            initializationError = ex
        End Try
    End Sub

    Public Property ident As String = String.Empty
    Public Property loc As Location
    Public Property pType As airway_type
    Public Property connections As New List(Of AirwayConnection)
    ''' <summary>
    ''' cost and weightedValue start at positive infinity and prev at -1; nothing in this class
    ''' changes them.
    ''' </summary>
    Public Property cost As Double = Double.PositiveInfinity
    Public Property prev As Integer = -1
    Public Property awy As String = String.Empty
    Public Property initializationError As Exception = Nothing
    Public Property weightedValue As Double = Double.PositiveInfinity

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim target As New AirwayPoint
        target.ident = Me.ident
        target.loc = Me.loc.Clone
        target.pType = Me.pType
        target.weightedValue = Me.weightedValue
        For Each con In Me.connections
            target.connections.Add(con.Clone)
        Next

        Return target
    End Function


End Class
