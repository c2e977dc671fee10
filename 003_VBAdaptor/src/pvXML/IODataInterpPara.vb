' Holds the WARFs and WARRs lists of Pair items as an anonymous XML type for XmlSerializer, with
' each list written under a wrapper element named after its property.
Imports System.Xml.Serialization

Namespace pvXML
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataInterpPara
    
    Private wARFsField() As Pair
    
    Private wARRsField() As Pair
    
    ''' <summary>
    ''' Any Nothing item is skipped on write, so a round trip can return a shorter array.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=false)>  _
    Public Property WARFs() As Pair()
        Get
            Return Me.wARFsField
        End Get
        Set
            Me.wARFsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=false)>  _
    Public Property WARRs() As Pair()
        Get
            Return Me.wARRsField
        End Get
        Set
            Me.wARRsField = value
        End Set
    End Property
End Class
End Namespace
