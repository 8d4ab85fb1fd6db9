' Represents one outgoing link from an airway point to a neighbouring fix, with its airway name,
' low/high class, and the distance and heading from that origin point. It is built either by the
' parsing constructor, from a comma-separated record plus the origin AirwayPoint, or field by
' field by the binary loader. Clone gives an independent copy.
Imports AviationMath

Public Class AirwayConnection
    Implements ICloneable
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Reads ident from field 4, latitude and longitude from fields 5 and 6, and the class letter
    ''' from field 10. Any missing or unparsable field ends construction silently, and properties
    ''' assigned before the failure keep their values.
    ''' </summary>
    Public Sub New(inString As String, awyString As String, ByRef pt As AirwayPoint)
        Try
            Dim splts() As String = inString.Split(",")
            Dim id As String = splts(4).Trim
            Dim lat As Double = Double.Parse(splts(5))
            Dim lon As Double = Double.Parse(splts(6))
            Dim aTypeStr As String = splts(10).Trim

            Me.ident = id
            Me.loc = New Location(lat, lon)
            Me.airway = awyString

            ' B sets both flags, and L and H set one each; any other letter leaves aType as none.
            Select Case aTypeStr.Trim.ToUpper
                Case "B"
                    Me.aType = airway_type.low Or airway_type.high
                Case "L"
                    Me.aType = airway_type.low
                Case "H"
                    Me.aType = airway_type.high
            End Select

            Me.distance = AviationMath.DistanceBetweenPoints(pt.loc, Me.loc)
            Me.heading = AviationMath.HeadingBetweenPoints(pt.loc, Me.loc)

        Catch ex As Exception

        End Try
    End Sub
    Public Property ident As String = String.Empty
    Public Property loc As Location
    Public Property aType As airway_type = airway_type.none
    Public Property airway As String = String.Empty
    Public Property idx As Integer = -1
    Public Property distance As Double = 0
    Public Property heading As Double = 0
    Public Property diffAngle As Double

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim target As New AirwayConnection
        target.ident = Me.ident
        target.loc = Me.loc.Clone
        target.aType = Me.aType
        target.airway = Me.airway
        target.distance = Me.distance
        target.heading = Me.heading

        Return target
    End Function


End Class
