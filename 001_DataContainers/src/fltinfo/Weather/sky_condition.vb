' Holds one sky-condition entry of a weather report for XmlSerializer: a cover string and an
' optional cloud-base height in feet. Both values are XML attributes of the element, not child
' elements.
Namespace fltinfo.Weather
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class sky_condition
    
    Private sky_coverField As String
    
    Private cloud_base_ft_aglField As Integer
    
    ''' <summary>
    ''' XmlSerializer writes cloud_base_ft_agl only while this is True, and sets it True when it
    ''' reads the attribute, so the Integer can still be absent. Setting the height alone leaves
    ''' this False and the height unwritten.
    ''' </summary>
    Private cloud_base_ft_aglFieldSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property sky_cover() As String
        Get
            Return Me.sky_coverField
        End Get
        Set
            Me.sky_coverField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property cloud_base_ft_agl() As Integer
        Get
            Return Me.cloud_base_ft_aglField
        End Get
        Set
            Me.cloud_base_ft_aglField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property cloud_base_ft_aglSpecified() As Boolean
        Get
            Return Me.cloud_base_ft_aglFieldSpecified
        End Get
        Set
            Me.cloud_base_ft_aglFieldSpecified = value
        End Set
    End Property
End Class
End Namespace
