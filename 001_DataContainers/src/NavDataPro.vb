' Loads navigation data from four binary files in one folder (airways.utl, navaids.utl,
' waypoints.utl and procedures.utl) into lists of airway points, navaids, waypoints and
' procedures. Each reader opens its file read-only with shared read access, reads an Int32 record
' count, then reads that many records through a BinaryReader, so the field order must match the
' writer byte for byte. A missing file or any read error makes that reader return Nothing.
' Procedure records nest transitions, which nest legs; two helpers read these from the caller's
' reader and advance its position.
Imports System.IO

Public Class NavDataPro
    Public Property airways As New List(Of AirwayPoint)
    Public Property navaids As New List(Of Navaid)
    Public Property fixes As New List(Of Waypoint)
    Public Property procedures As New List(Of Procedure)

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Each list is replaced by the reader's result, so after this constructor any of the four may
    ''' be Nothing rather than empty; the parameterless constructor keeps the empty lists.
    ''' </summary>
    Public Sub New(dataPath As String)

        airways = read_airway_data(dataPath)
        navaids = read_navaid_data(dataPath)
        fixes = read_waypoints_data(dataPath)
        procedures = read_procedures_data(dataPath)

    End Sub

    Private Function read_airway_data(filePath As String) As List(Of AirwayPoint)
        Try
            ' Adds a backslash only when the path lacks one, so both "data" and "data\" give
            ' "data\airways.utl".
            Dim fName As String = IIf(Microsoft.VisualBasic.Right(filePath, 1) = "\", filePath & "airways.utl", filePath & "\airways.utl")

            Dim outList As New List(Of AirwayPoint)
            If IO.File.Exists(fName) Then
                Using fs As New IO.FileStream(fName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read),
                      rdr As New IO.BinaryReader(fs)
                    ' A point record holds an ident string, a type byte, latitude and longitude
                    ' doubles, then an Int32 connection count. A record count of zero or less runs
                    ' no iterations and returns an empty list.
                    Dim pCount As Integer = rdr.ReadInt32

                    For i = 1 To pCount
                        Dim ident As String = rdr.ReadString
                        ' The byte is converted directly to airway_type, so the stored number must
                        ' match the enum's values.
                        Dim pType As airway_type = rdr.ReadByte
                        Dim lat As Double = rdr.ReadDouble
                        Dim lon As Double = rdr.ReadDouble
                        Dim pt As New AirwayPoint
                        pt.ident = ident
                        pt.pType = pType
                        pt.loc = New AviationMath.Location(lat, lon)

                        Dim cCount As Integer = rdr.ReadInt32

                        ' Each connection record follows straight after the count: ident, type
                        ' byte, latitude, longitude, airway name, Int32 index, heading and
                        ' distance, in that order.
                        For j = 1 To cCount
                            Dim cId As String = rdr.ReadString
                            ' cType is bracketed because CType is a Visual Basic keyword.
                            Dim [cType] As airway_type = rdr.ReadByte
                            Dim cLat As Double = rdr.ReadDouble
                            Dim cLon As Double = rdr.ReadDouble
                            Dim awy As String = rdr.ReadString
                            Dim cidx As Integer = rdr.ReadInt32
                            ' Unlike the parsing constructor, heading and distance come
                            ' precomputed from the file rather than from AviationMath.
                            Dim chead As Double = rdr.ReadDouble
                            Dim cdist As Double = rdr.ReadDouble
                            Dim con As New AirwayConnection
                            con.ident = cId
                            con.aType = [cType]
                            con.loc = New AviationMath.Location(cLat, cLon)
                            ' Only the airway name is trimmed; idents are kept exactly as read.
                            con.airway = awy.Trim()
                            con.idx = cidx
                            con.heading = chead
                            con.distance = cdist
                            pt.connections.Add(con)

                        Next

                        outList.Add(pt)

                    Next

                    ' Returning inside Using still disposes the reader and the stream.
                    Return outList
                End Using
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Follows the same open, count and loop pattern as read_airway_data, with flat records and no
    ''' nested lists.
    ''' </summary>
    Private Function read_navaid_data(filePath As String) As List(Of Navaid)
        Try
            Dim fName As String = IIf(Microsoft.VisualBasic.Right(filePath, 1) = "\", filePath & "navaids.utl", filePath & "\navaids.utl")

            Dim outList As New List(Of Navaid)
            If IO.File.Exists(fName) Then
                Using fs As New IO.FileStream(fName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read),
                      rdr As New IO.BinaryReader(fs)
                    ' A navaid record holds ident, name, frequency and region strings, then
                    ' latitude and longitude doubles; the frequency is kept as text.
                    Dim pCount As Integer = rdr.ReadInt32

                    For i = 1 To pCount
                        Dim ident As String = rdr.ReadString
                        Dim nm As String = rdr.ReadString
                        Dim freq As String = rdr.ReadString
                        Dim reg As String = rdr.ReadString
                        Dim lat As Double = rdr.ReadDouble
                        Dim lon As Double = rdr.ReadDouble
                        Dim nav As New Navaid
                        nav.ident = ident
                        nav.name = nm
                        nav.freq = freq
                        nav.region = reg
                        nav.loc = New AviationMath.Location(lat, lon)

                        outList.Add(nav)

                    Next

                    Return outList
                End Using
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    Private Function read_waypoints_data(filePath As String) As List(Of Waypoint)
        Try
            Dim fName As String = IIf(Microsoft.VisualBasic.Right(filePath, 1) = "\", filePath & "waypoints.utl", filePath & "\waypoints.utl")

            Dim outList As New List(Of Waypoint)
            If IO.File.Exists(fName) Then
                Using fs As New IO.FileStream(fName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read),
                      rdr As New IO.BinaryReader(fs)
                    ' A waypoint record holds ident and region strings, then latitude and
                    ' longitude doubles.
                    Dim pCount As Integer = rdr.ReadInt32

                    For i = 1 To pCount
                        Dim ident As String = rdr.ReadString
                        Dim reg As String = rdr.ReadString
                        Dim lat As Double = rdr.ReadDouble
                        Dim lon As Double = rdr.ReadDouble
                        Dim fix As New Waypoint
                        fix.ident = ident
                        fix.region = reg
                        fix.loc = New AviationMath.Location(lat, lon)

                        outList.Add(fix)

                    Next

                    Return outList
                End Using
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    Private Function read_procedures_data(filePath As String) As List(Of Procedure)
        Try
            Dim fName As String = IIf(Microsoft.VisualBasic.Right(filePath, 1) = "\", filePath & "procedures.utl", filePath & "\procedures.utl")

            Dim outList As New List(Of Procedure)
            If IO.File.Exists(fName) Then
                Using fs As New IO.FileStream(fName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read),
                      rdr As New IO.BinaryReader(fs)
                    ' A procedure header holds the ICAO code, a type byte, the name, an RNAV flag
                    ' and three Int32 counts. Its transitions follow only after all three counts,
                    ' in the order common, runway, procedure.
                    Dim pCount As Integer = rdr.ReadInt32

                    For i = 1 To pCount

                        Dim icao As String = rdr.ReadString
                        Dim ptype As airway_type = rdr.ReadByte
                        Dim name As String = rdr.ReadString
                        Dim isrnav As String = rdr.ReadBoolean
                        Dim commonTrans As Integer = rdr.ReadInt32
                        Dim rwyTrans As Integer = rdr.ReadInt32
                        Dim procTrans As Integer = rdr.ReadInt32

                        Dim proc As New Procedure
                        proc.icao = icao
                        proc.procType = ptype
                        proc.name = name
                        proc.isRNAV = isrnav

                        ' The common transition is a single object, read once when its count is
                        ' positive.
                        If commonTrans > 0 Then
                            proc.commonTransition = read_binary_transition(rdr)
                        End If

                        If rwyTrans > 0 Then
                            ' For example, rwyTrans = 2 and procTrans = 1 read three transition
                            ' blocks back to back: the first two go to rwyTransition and the third
                            ' to procTransition.
                            For j = 1 To rwyTrans
                                proc.rwyTransition.Add(read_binary_transition(rdr))
                            Next
                        End If

                        If procTrans > 0 Then
                            For j = 1 To procTrans
                                proc.procTransition.Add(read_binary_transition(rdr))
                            Next
                        End If

                        outList.Add(proc)

                    Next

                    Return outList
                End Using
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' A transition block holds a name string, a type byte, a heading double and an Int32 leg
    ''' count, followed by that many legs. There is no Try here, so a read error propagates to
    ''' read_procedures_data, which returns Nothing for the whole file.
    ''' </summary>
    Private Function read_binary_transition(ByRef rdr As BinaryReader) As DataContainers.ProcedureTransition
        Dim ret As New ProcedureTransition
        ret.name = rdr.ReadString
        ret.transType = rdr.ReadByte
        ret.heading = rdr.ReadDouble

        Dim legCount As Integer = rdr.ReadInt32

        For j = 1 To legCount
            ret.legs.Add(read_binary_leg(rdr))
        Next

        Return ret
    End Function
    ''' <summary>
    ''' A leg holds type and ident strings, two coordinate doubles and a connection byte.
    ''' </summary>
    Private Function read_binary_leg(ByRef rdr As BinaryReader) As DataContainers.ProcedureLeg
        Dim ret As New ProcedureLeg
        ret.legType = rdr.ReadString
        ret.ident = rdr.ReadString
        ' Visual Basic evaluates arguments left to right, so the first double read becomes
        ' latitude and the second becomes longitude.
        ret.loc = New AviationMath.Location(rdr.ReadDouble, rdr.ReadDouble)
        ret.awyConnection = rdr.ReadByte

        Return ret
    End Function
End Class
