' Holds a CEL record as five attributes. Field initializers are paired with matching DefaultValue
' settings, so an absent attribute means 1 for the Decimal values and 0 for m.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
 <Serializable()> _
 <System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
 <DebuggerStepThrough()> _
 <DesignerCategory("code")> _
 <XmlType(AnonymousType:=True)> _
 <XmlRoot([Namespace]:="", IsNullable:=False)> _
    Public Class CEL
        ''' <summary>
        ''' Each initializer must equal its DefaultValue. XmlSerializer skips writing a value equal
        ''' to the default and leaves the initializer in place when the attribute is missing.
        ''' Example: av = 1, cv = 2.5, m = 0 writes only cv="2.5" (plus s if set), and reading that
        ''' back restores av, pv and sv to 1 and m to 0.
        ''' </summary>
        Private avField As Decimal = 1

        Private cvField As Decimal = 1
        Private mField As Integer = 0
        Private sField As String

        Private pvField As Decimal = 1
        Private svField As Decimal = 1
        ''' <summary>
        ''' Decimal cannot be an attribute argument, so the default is given as the text "1" and
        ''' converted to Decimal by the attribute.
        ''' </summary>
        <XmlAttribute(), _
        System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "1")> _
        Public Property av() As Decimal
            Get
                Return Me.avField
            End Get
            Set(ByVal value As Decimal)
                Me.avField = value
            End Set
        End Property
        <XmlAttribute(), _
        System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "1")> _
        Public Property cv() As Decimal
            Get
                Return Me.cvField
            End Get
            Set(ByVal value As Decimal)
                Me.cvField = value
            End Set
        End Property
        <XmlAttribute(), _
        System.ComponentModel.DefaultValueAttribute(0)> _
        Public Property m() As Integer
            Get
                Return Me.mField
            End Get
            Set(ByVal value As Integer)
                Me.mField = value
            End Set
        End Property
        ''' <summary>
        ''' s has no default: it is omitted when Nothing and stays Nothing when absent.
        ''' </summary>
        <XmlAttribute()> _
        Public Property s() As String
            Get
                Return Me.sField
            End Get
            Set(ByVal value As String)
                Me.sField = value
            End Set
        End Property
        <XmlAttribute(), _
        System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "1")> _
        Public Property pv() As Decimal
            Get
                Return Me.pvField
            End Get
            Set(ByVal value As Decimal)
                Me.pvField = value
            End Set
        End Property

        <XmlAttribute(), _
        System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "1")> _
        Public Property sv() As Decimal
            Get
                Return Me.svField
            End Get
            Set(ByVal value As Decimal)
                Me.svField = value
            End Set
        End Property

    End Class

End Namespace
