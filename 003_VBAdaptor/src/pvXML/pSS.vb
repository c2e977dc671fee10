' Holds a pSS record as two String attributes, s1 and s2, on one element. Each is omitted when
' Nothing, comes back as Nothing when missing, and is stored exactly as read, with no parsing
' here.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
 <Serializable()> _
 <System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
 <DebuggerStepThrough()> _
 <DesignerCategory("code")> _
 <XmlType(AnonymousType:=True)> _
 <XmlRoot([Namespace]:="", IsNullable:=False)> _
 Public Class pSS
        Private s1Field As String
        Private s2Field As String
        <XmlAttribute()> _
        Public Property s1() As String
            Get
                Return Me.s1Field
            End Get
            Set(ByVal value As String)
                Me.s1Field = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property s2() As String
            Get
                Return Me.s2Field
            End Get
            Set(ByVal value As String)
                Me.s2Field = value
            End Set
        End Property

    End Class

End Namespace
