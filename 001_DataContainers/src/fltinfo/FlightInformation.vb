' Holds flight-plan data and rebuilds it from a binary stream by reading fields in a fixed order.
' flight_plan_full reads its airports and two flags, then nested procedure_information blocks only
' when flagged, then count-prefixed legs. plan_header_information and flight_plan_offset each read
' a short record ending in an Int32 offset. The parameterless constructors leave the defaults for
' building objects in code.
Namespace fltinfo
    Public Class airport_parking
        Property icao As String = String.Empty
        Property parking As New parking_information
    End Class
    <Serializable> Public Class flight_plan_full
        Property dep As String
        Property arr As String
        Property has_sid As Boolean
        Property has_star As Boolean
        Property legs As New List(Of plan_leg_information)
        Property sid As New procedure_information
        Property star As New procedure_information
        Sub New()

        End Sub
        ''' <summary>
        ''' Read order must match the writer exactly: dep, arr, both flags, any flagged sid then
        ''' star block, then an Int32 leg count and that many legs. An unflagged procedure keeps its
        ''' empty default object.
        ''' </summary>
        Sub New(ByRef rdr As IO.BinaryReader)
            dep = rdr.ReadString
            arr = rdr.ReadString
            has_sid = rdr.ReadBoolean
            has_star = rdr.ReadBoolean
            If has_sid Then
                sid = New procedure_information(rdr)
            End If
            If has_star Then
                star = New procedure_information(rdr)
            End If
            Dim num As Int32 = rdr.ReadInt32
            ' A count of 0 or less reads no legs; num = 3 reads three legs.
            For i As Int32 = 0 To num - 1
                legs.Add(New plan_leg_information(rdr, False))
            Next
        End Sub
    End Class
    <Serializable> Public Class procedure_information
        Property name As String = String.Empty
        Property transition As String = String.Empty
        Property legs As New List(Of plan_leg_information)
        Sub New()

        End Sub
        Sub New(ByRef rdr As IO.BinaryReader)
            name = rdr.ReadString
            transition = rdr.ReadString
            Dim num As Int32 = rdr.ReadInt32
            For i As Int32 = 0 To num - 1
                ' Procedure legs pass True here, while flight-plan legs pass False.
                legs.Add(New plan_leg_information(rdr, True))
            Next
        End Sub
    End Class
    Public Class plan_header_information
        Property dep As String
        Property arr As String
        Property proc As Byte
        Property rnav As Byte
        Property low As Byte
        Property offset As Int32
        ''' <summary>
        ''' The departure comes from the caller, so the stream record starts at arr.
        ''' </summary>
        Sub New(ByRef rdr As IO.BinaryReader, d As String)
            dep = d
            arr = rdr.ReadString
            proc = rdr.ReadByte
            rnav = rdr.ReadByte
            low = rdr.ReadByte
            offset = rdr.ReadInt32
        End Sub
    End Class
    Public Class flight_plan_offset
        Property icao As String
        Property offset As Int32
        Property proc As Byte
        Property rnav As Byte
        Property low As Byte
        Sub New()

        End Sub
        ''' <summary>
        ''' Same layout as plan_header_information, but icao is read from the stream first.
        ''' </summary>
        Sub New(ByRef rdr As IO.BinaryReader)
            icao = rdr.ReadString
            proc = rdr.ReadByte
            rnav = rdr.ReadByte
            low = rdr.ReadByte
            offset = rdr.ReadInt32
        End Sub
    End Class
End Namespace
