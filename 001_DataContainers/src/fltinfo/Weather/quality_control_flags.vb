' Holds the quality-control flags of a weather report as text so that XmlSerializer can read and
' write them. Each of the eight public properties only gets or sets its private backing field,
' with no checks or conversion. None of them is marked as an XML attribute, so the serializer maps
' each one to a child element of the same name. The properties share no state and can be set in
' any order.
Namespace fltinfo.Weather
''' <summary>
''' The root element is matched with no XML namespace, so elements qualified with a namespace will
''' not bind to this class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class quality_control_flags
    
    ''' <summary>
    ''' Each value stays as the element's raw text, and an absent element leaves its field Nothing,
    ''' so callers must test for Nothing before reading any flag.
    ''' </summary>
    Private correctedField As String
    
    Private autoField As String
    
    Private auto_stationField As String
    
    Private maintenance_indicator_onField As String
    
    Private no_signalField As String
    
    Private lightning_sensor_offField As String
    
    Private freezing_rain_sensor_offField As String
    
    Private present_weather_sensor_offField As String
    
    Public Property corrected() As String
        Get
            Return Me.correctedField
        End Get
        Set
            Me.correctedField = value
        End Set
    End Property
    
    Public Property auto() As String
        Get
            Return Me.autoField
        End Get
        Set
            Me.autoField = value
        End Set
    End Property
    
    Public Property auto_station() As String
        Get
            Return Me.auto_stationField
        End Get
        Set
            Me.auto_stationField = value
        End Set
    End Property
    
    Public Property maintenance_indicator_on() As String
        Get
            Return Me.maintenance_indicator_onField
        End Get
        Set
            Me.maintenance_indicator_onField = value
        End Set
    End Property
    
    Public Property no_signal() As String
        Get
            Return Me.no_signalField
        End Get
        Set
            Me.no_signalField = value
        End Set
    End Property
    
    Public Property lightning_sensor_off() As String
        Get
            Return Me.lightning_sensor_offField
        End Get
        Set
            Me.lightning_sensor_offField = value
        End Set
    End Property
    
    Public Property freezing_rain_sensor_off() As String
        Get
            Return Me.freezing_rain_sensor_offField
        End Get
        Set
            Me.freezing_rain_sensor_offField = value
        End Set
    End Property
    
    Public Property present_weather_sensor_off() As String
        Get
            Return Me.present_weather_sensor_offField
        End Get
        Set
            Me.present_weather_sensor_offField = value
        End Set
    End Property
End Class
End Namespace
