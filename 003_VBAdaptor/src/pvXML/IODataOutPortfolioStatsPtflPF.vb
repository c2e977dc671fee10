Imports System.Xml.Serialization

Namespace pvXML
''' <summary>
''' Seven SISPair lists, each under a wrapper named after its property. A Nothing list omits its
''' wrapper and reads back as Nothing. An empty list keeps an empty wrapper. Nothing entries inside
''' a list are dropped, so positions after one shift down. The setters store the caller's array
''' reference without copying it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class IODataOutPortfolioStatsPtflPF
    
    ''' <summary>
    ''' Private backing fields are ignored by XmlSerializer, so renaming them leaves the XML
    ''' unchanged. The Serializable attribute's binary formatting stores fields by name, so a rename
    ''' there changes its data.
    ''' </summary>
    Private countryDistribField() As SISPair
    
    Private subSectorDistField() As SISPair
    
    Private wALDistField() As SISPair
    
    Private baseRRDistField() As SISPair
    
    Private amoDistField() As SISPair
    
    Private topOblgListField() As SISPair
    
    Private ratDistField() As SISPair
    
    ''' <summary>
    ''' Every list's items are written as SISPair elements, while each wrapper takes the property's
    ''' name, so renaming a property renames its XML element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property CountryDistrib() As SISPair()
        Get
            ' Returns the stored array itself, not a copy, so writing into its slots changes this
            ' object's data.
            Return Me.countryDistribField
        End Get
        Set
            Me.countryDistribField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Follows the same get/set and attribute pattern as CountryDistrib; the seven lists differ
    ''' only in wrapper name and backing field.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property SubSectorDist() As SISPair()
        Get
            Return Me.subSectorDistField
        End Get
        Set
            Me.subSectorDistField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property WALDist() As SISPair()
        Get
            Return Me.wALDistField
        End Get
        Set
            Me.wALDistField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property BaseRRDist() As SISPair()
        Get
            Return Me.baseRRDistField
        End Get
        Set
            Me.baseRRDistField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property AmoDist() As SISPair()
        Get
            Return Me.amoDistField
        End Get
        Set
            Me.amoDistField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property TopOblgList() As SISPair()
        Get
            Return Me.topOblgListField
        End Get
        Set
            Me.topOblgListField = value
        End Set
    End Property
    
    ''' <summary>
    ''' With IsNullable set to false, a Nothing entry gets no element at all rather than an xsi:nil
    ''' placeholder. That is why such entries are absent when the XML is read back.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=false)>  _
    Public Property RatDist() As SISPair()
        Get
            Return Me.ratDistField
        End Get
        Set
            Me.ratDistField = value
        End Set
    End Property
End Class
End Namespace
