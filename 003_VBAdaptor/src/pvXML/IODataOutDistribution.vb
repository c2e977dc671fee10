' Holds five Pair lists, DefaultNotional, LossAAA, LossAA, LossA and LossBBB, as an anonymous XML
' type for XmlSerializer, each written under a wrapper element named after its property with one
' Pair element per item.
Imports System.Xml.Serialization

Namespace pvXML
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutDistribution
    
    ''' <summary>
    ''' The five arrays are independent and their lengths are not tied together. A Nothing array
    ''' leaves its wrapper out of the output, while an empty array writes an empty wrapper that
    ''' reads back as an empty array, not Nothing.
    ''' </summary>
    Private defaultNotionalField() As Pair
    
    Private lossAAAField() As Pair
    
    Private lossAAField() As Pair
    
    Private lossAField() As Pair
    
    Private lossBBBField() As Pair
    
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=false)>  _
    Public Property DefaultNotional() As Pair()
        Get
            Return Me.defaultNotionalField
        End Get
        Set
            Me.defaultNotionalField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=false)>  _
    Public Property LossAAA() As Pair()
        Get
            Return Me.lossAAAField
        End Get
        Set
            Me.lossAAAField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=false)>  _
    Public Property LossAA() As Pair()
        Get
            Return Me.lossAAField
        End Get
        Set
            Me.lossAAField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=false)>  _
    Public Property LossA() As Pair()
        Get
            Return Me.lossAField
        End Get
        Set
            Me.lossAField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=false)>  _
    Public Property LossBBB() As Pair()
        Get
            Return Me.lossBBBField
        End Get
        Set
            Me.lossBBBField = value
        End Set
    End Property
End Class
End Namespace
