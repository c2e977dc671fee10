' Holds an IDDItem as three attributes, where the two Decimal values are optional through the
' serializer's Specified-flag convention.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
 <Serializable()> _
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType(AnonymousType:=True)> _
<XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class IDDItem
        ''' <summary>
        ''' i carries the xs:integer schema type but is held as a String, so code using it must
        ''' parse the text itself.
        ''' </summary>
        Private iField As String
        Private dfirstField As Decimal
        ''' <summary>
        ''' XmlSerializer writes dfirst only when dfirstSpecified is True, and on read it sets the
        ''' flag True when the attribute is present. Example: dfirst = 0.25 with the flag left False
        ''' produces no dfirst attribute. The same holds for dsecond.
        ''' </summary>
        Private dfirstFieldSpecified As Boolean
        Private dsecondField As Decimal
        Private dsecondFieldSpecified As Boolean
        <XmlAttribute(DataType:="integer")> _
        Public Property i() As String
            Get
                Return Me.iField
            End Get
            Set(ByVal value As String)
                Me.iField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property dfirst() As Decimal
            Get
                Return Me.dfirstField
            End Get
            Set(ByVal value As Decimal)
                Me.dfirstField = value
            End Set
        End Property
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML.
        ''' </summary>
        <XmlIgnore> _
        Public Property dfirstSpecified() As Boolean
            Get
                Return Me.dfirstFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.dfirstFieldSpecified = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property dsecond() As Decimal
            Get
                Return Me.dsecondField
            End Get
            Set(ByVal value As Decimal)
                Me.dsecondField = value
            End Set
        End Property
        <XmlIgnore()> _
        Public Property dsecondSpecified() As Boolean
            Get
                Return Me.dsecondFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.dsecondFieldSpecified = value
            End Set
        End Property

    End Class

End Namespace
