Namespace fltinfo.Weather
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class response
    
    Private request_indexField As Integer
    
    Private data_sourceField As data_source
    
    Private requestField As request
    
    Private errorsField As errors
    
    Private warningsField As warnings
    
    Private time_taken_msField As Integer
    
    Private dataField As data
    
    Private versionField As String = "1.2"
    
    Public Property request_index() As Integer
        Get
            Return Me.request_indexField
        End Get
        Set
            Me.request_indexField = value
        End Set
    End Property
    
    Public Property data_source() As data_source
        Get
            Return Me.data_sourceField
        End Get
        Set
            Me.data_sourceField = value
        End Set
    End Property
    
    Public Property request() As request
        Get
            Return Me.requestField
        End Get
        Set
            Me.requestField = value
        End Set
    End Property
    
    Public Property errors() As errors
        Get
            Return Me.errorsField
        End Get
        Set
            Me.errorsField = value
        End Set
    End Property
    
    Public Property warnings() As warnings
        Get
            Return Me.warningsField
        End Get
        Set
            Me.warningsField = value
        End Set
    End Property
    
    Public Property time_taken_ms() As Integer
        Get
            Return Me.time_taken_msField
        End Get
        Set
            Me.time_taken_msField = value
        End Set
    End Property
    
    Public Property data() As data
        Get
            Return Me.dataField
        End Get
        Set
            Me.dataField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("1.2")>  _
    Public Property version() As String
        Get
            Return Me.versionField
        End Get
        Set
            Me.versionField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class data_source
    
    Private nameField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class request
    
    Private typeField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class errors
    
    Private errorField As String
    
    Public Property [error]() As String
        Get
            Return Me.errorField
        End Get
        Set
            Me.errorField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class warnings
    
    Private warningField As String
    
    Public Property warning() As String
        Get
            Return Me.warningField
        End Get
        Set
            Me.warningField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class data
    
    Private mETARField() As METAR
    
    Private num_resultsField As Integer
    
    Private num_resultsFieldSpecified As Boolean
    
    <System.Xml.Serialization.XmlElementAttribute("METAR")>  _
    Public Property METAR() As METAR()
        Get
            Return Me.mETARField
        End Get
        Set
            Me.mETARField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property num_results() As Integer
        Get
            Return Me.num_resultsField
        End Get
        Set
            Me.num_resultsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property num_resultsSpecified() As Boolean
        Get
            Return Me.num_resultsFieldSpecified
        End Get
        Set
            Me.num_resultsFieldSpecified = value
        End Set
    End Property
    
End Class
End Namespace
