' Holds one position sample (latitude, longitude, altitude, speed and a ground flag), renders it
' as a fixed-format text line, and copies itself field by field for ICloneable.
Namespace FltSim.ConnectData
Public Class Position
    Implements System.ICloneable

    Public Property lat As Double
    Public Property lon As Double
    Public Property alt As Double
    Public Property spd As Double
    Public Property onGround As Boolean = False

    ''' <summary>
    ''' Pads latitude to two integer digits and longitude to three, both with eight decimals; speed
    ''' is rounded to three digits, so 95.6 prints as 096.
    ''' </summary>
    Overrides Function ToString() As String
        Return "pos: " & lat.ToString("00.00000000") & ", " &
            lon.ToString("000.00000000") & ", " & "alt: " &
            alt.ToString("####0") & ", " & "onGround: " & IIf(onGround, "True", "False") & ", " &
            "gs: " & spd.ToString("000")

    End Function

    Function Clone() As Object Implements ICloneable.Clone

        Dim p1 As New Position

        p1.lat = lat
        p1.lon = lon
        p1.alt = alt
        p1.spd = spd
        p1.onGround = onGround

        Return p1

    End Function

End Class
End Namespace
