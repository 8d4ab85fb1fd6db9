' Defines serializable classes that nest a list of aircraft entries in each fleet record and a
' list of livery entries in each aircraft, plus a four-byte map color.
Namespace fltinfo
<Serializable>
Public Class fleet_visual_information
    Public Property cCode As String = String.Empty
    Public Property oCode As String = String.Empty
    ''' <summary>
    ''' Has no initializer, so it is Nothing until assigned.
    ''' </summary>
    Public Property mapColor As aircraft_color
    Public Property acft As New List(Of aircraft_visual_information)

End Class
<Serializable>
Public Class aircraft_visual_information
    Public Property eCode As String = String.Empty
    Public Property repaints As New List(Of livery_information)

End Class
<Serializable>
Public Class livery_information
    Public Property livery As String = String.Empty
    Public Property pct As Integer

End Class
<Serializable>
Public Class aircraft_color

    ''' <summary>
    ''' All four channels default to 255, which is fully opaque white.
    ''' </summary>
    Public Property A As Byte = 255
    Public Property R As Byte = 255
    Public Property G As Byte = 255
    Public Property B As Byte = 255

End Class
End Namespace
