' Holds a pSD record as two String attributes, s then d, on a single element. Both are left out of
' the XML when Nothing and stay Nothing when absent on read, and nothing here parses or checks
' their text.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType(AnonymousType:=True)> _
<XmlRoot([Namespace]:="", IsNullable:=False)> _
 Public Class pSD
        Private sField As String
        Private dField As String
        <XmlAttribute()> _
        Public Property s() As String
            Get
                Return Me.sField
            End Get
            Set(ByVal value As String)
                Me.sField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property d() As String
            Get
                Return Me.dField
            End Get
            Set(ByVal value As String)
                Me.dField = value
            End Set
        End Property

    End Class

End Namespace
