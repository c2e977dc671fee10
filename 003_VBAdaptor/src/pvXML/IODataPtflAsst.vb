' Groups one Ain, one Aout and a string AOstr as child elements of a single IODataPtflAsst
' element. With no XmlRoot attribute, the element takes the class name when used as a document
' root.
Imports System.ComponentModel
Imports System.Xml.Serialization
Namespace pvXML
 <Serializable()> _
 <System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
 <DebuggerStepThrough()> _
<DesignerCategory("code")> _
 <XmlType(AnonymousType:=True)> _
Public Class IODataPtflAsst

    ''' <summary>
    ''' Nested Ain and Aout are written as &lt;Ain&gt; and &lt;Aout&gt; after these property names,
    ''' and a Nothing value leaves its element out.
    ''' </summary>
    Private ainField As Ain
        Private aoutField As Aout
        Private aOstrField As String
        Public Property Ain() As Ain
            Get
                Return ainField
            End Get
            Set(ByVal value As Ain)
                ainField = value
            End Set
        End Property
        Public Property Aout() As Aout
            Get
                Return aoutField
            End Get
            Set(ByVal value As Aout)
                aoutField = value
            End Set
        End Property
        Public Property AOstr() As String
            Get
                Return aOstrField
            End Get
            Set(ByVal value As String)
                aOstrField = value
            End Set
        End Property
End Class
End Namespace
