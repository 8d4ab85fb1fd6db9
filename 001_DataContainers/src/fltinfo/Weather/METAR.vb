Namespace fltinfo.Weather
''' <summary>
''' One station's report in the METAR feed's response (response.data.METAR).
''' </summary>
<System.SerializableAttribute(),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class METAR
    Public Property station_id As String
    Public Property latitude As Single
    Public Property longitude As Single
    Public Property flight_category As String
End Class
End Namespace
