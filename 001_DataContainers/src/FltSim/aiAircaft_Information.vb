' Holds one record of text fields, whole numbers and coordinates. The full constructor trims every
' string argument and turns a two-byte packed frequency into text such as 118.275, and it also
' keeps the raw bytes.
Namespace FltSim
Public Class aiAircaft_Information

    Public Property tailNumber As String = String.Empty
    Public Property callsign As String = String.Empty
    Public Property state As String = String.Empty
    Public Property runway As String = String.Empty
    Public Property dep As String = String.Empty
    Public Property arr As String = String.Empty
    Public Property park As String = String.Empty
    Public Property title As String = String.Empty
    Public Property comm1 As String = String.Empty
    Public Property alt As Integer = -1
    Public Property ias As Integer = -1
    Public Property mag As Integer = -1
    Public Property lat As Double = 0.0
    Public Property lon As Double = 0.0
    Public Property wpt As Integer = -1
    Public Property fsFreq As Byte()

    Public Sub New()
        'empty constructor for things not bothered by emptiness
    End Sub

    ''' <summary>
    ''' A string argument of Nothing makes Trim throw, and f must hold at least two bytes.
    ''' </summary>
    Public Sub New(ByVal t As String, ByVal c As String, ByVal s As String, ByVal r As String,
                   ByVal dApt As String, ByVal aApt As String, ByVal pString As String, ByVal f As Byte(),
                   ByVal tit As String, ByVal a As Integer, ByVal i As Integer, ByVal m As Integer,
                   ByVal lt As Double, ByVal ln As Double, ByVal w As Integer)
        tailNumber = t.Trim
        callsign = c.Trim
        state = s.Trim
        runway = r.Trim
        title = tit.Trim
        dep = dApt.Trim
        arr = aApt.Trim
        park = pString.Trim
        comm1 = set_BCD16_to_Frequency(f)
        fsFreq = f
        alt = a
        ias = i
        mag = m
        lat = lt
        lon = ln
        wpt = w

    End Sub

    ''' <summary>
    ''' Reads each byte's hex digits as a decimal number, so bytes &amp;H27 and &amp;H18 give
    ''' decimals 27 and wholes 118. Because 27 is not a multiple of 5 it becomes 275, which gives
    ''' 118.275, while 25 would become 250 and give 118.250.
    ''' </summary>
    Private Function set_BCD16_to_Frequency(ByRef f As Byte()) As String
        Dim decimals As Integer = CInt(Hex(f(0)))
        Dim wholes As Integer = CInt(Hex(f(1))) + 100

        If CBool(decimals Mod 5) Then
            decimals *= 10
            decimals += 5

        Else
            decimals *= 10

        End If

        Dim formatted_frequency As String = (wholes + decimals / 1000).ToString("000.000")

        Return formatted_frequency

    End Function

End Class
End Namespace
