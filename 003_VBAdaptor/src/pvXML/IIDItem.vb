' Holds an IIDItem as three attributes: r and c, both carrying the xs:integer schema type, and the
' Decimal v.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
 <Serializable()> _
 <System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
 <DebuggerStepThrough()> _
 <DesignerCategory("code")> _
 <XmlType(AnonymousType:=True)> _
 <XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class IIDItem
        ''' <summary>
        ''' r and c are held as Strings, are omitted when Nothing, and must be parsed by their
        ''' users. v has no default or Specified flag, so it is always written and reads as 0 when
        ''' missing.
        ''' </summary>
        Private rField As String
        Private cField As String
        Private vField As Decimal
        <XmlAttribute(DataType:="integer")> _
        Public Property r() As String
            Get
                Return Me.rField
            End Get
            Set(ByVal value As String)
                Me.rField = value
            End Set
        End Property
        <XmlAttribute(DataType:="integer")> _
        Public Property c() As String
            Get
                Return Me.cField
            End Get
            Set(ByVal value As String)
                Me.cField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property v() As Decimal
            Get
                Return Me.vField
            End Get
            Set(ByVal value As Decimal)
                Me.vField = value
            End Set
        End Property

    End Class

End Namespace
