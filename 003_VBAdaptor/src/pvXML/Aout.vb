' Holds one Aout record as a single XML element whose values are all attributes typed as plain
' String or Decimal, so it serializes as one <Aout .../> tag with no child elements. The accessors
' only store and return values; nothing is computed here. AID, AName and AType share names with
' Ain's first three properties, but here they are String attributes rather than TyStr elements,
' and no code in this class fills them from an Ain.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
    ''' <summary>
    ''' As a document root the element must be &lt;Aout&gt; in no namespace. When nested inside
    ''' IODataPtflAsst, its name comes from that property instead.
    ''' </summary>
    <Serializable()> _
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType(AnonymousType:=True)> _
<XmlRoot([Namespace]:="", IsNullable:=False)> _
    Public Class Aout
        Private aIDField As String
        Private aNameField As String
        Private aTypeField As String

        ''' <summary>
        ''' The Decimal fields have no DefaultValue attribute and no matching Specified property, so
        ''' each one is written on every serialization, zero included. On read, a missing attribute
        ''' leaves the field at 0, so an absent value and an explicit "0" cannot be told apart.
        ''' </summary>
        Private elField As Decimal
        Private indField As String
        Private ocsField As String
        Private pd1yField As Decimal
        Private pd10yField As Decimal
        Private pdmField As Decimal
        Private pdwalField As Decimal
        Private raField As String

        Private rr3aField As Decimal
        Private rr2aField As Decimal
        Private rr1aField As Decimal
        Private rr3bField As Decimal
        Private rr2bField As Decimal
        Private rr1bField As Decimal
        Private rrbsField As Decimal
        Private walField As Decimal
        Private zeField As String

        ''' <summary>
        ''' XmlAttribute uses the property name verbatim as the attribute name. XML names are
        ''' case-sensitive, so AID, el and pd1y must be matched exactly by any reader. String
        ''' attributes are omitted when the value is Nothing.
        ''' </summary>
        <XmlAttribute()> _
        Public Property AID() As String
            Get
                Return Me.aIDField
            End Get
            Set(ByVal value As String)
                Me.aIDField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property AName() As String
            Get
                Return Me.aNameField
            End Get
            Set(ByVal value As String)
                Me.aNameField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property AType() As String
            Get
                Return Me.aTypeField
            End Get
            Set(ByVal value As String)
                Me.aTypeField = value
            End Set
        End Property

        ''' <summary>
        ''' Decimal attributes are written and parsed in XmlConvert's culture-independent format, so
        ''' 0.5 is "0.5" regardless of the machine's regional settings.
        ''' </summary>
        <XmlAttribute()> _
        Public Property el() As Decimal
            Get
                Return Me.elField
            End Get
            Set(ByVal value As Decimal)
                Me.elField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property ind() As String
            Get
                Return Me.indField
            End Get
            Set(ByVal value As String)
                Me.indField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property ocs() As String
            Get
                Return Me.ocsField
            End Get
            Set(ByVal value As String)
                Me.ocsField = value
            End Set
        End Property
        ''' <summary>
        ''' pd1y, pd10y, pdm and pdwal are four separate Decimal attributes, and renaming any of
        ''' them changes the attribute name that readers see.
        ''' </summary>
        <XmlAttribute()> _
        Public Property pd1y() As Decimal
            Get
                Return Me.pd1yField
            End Get
            Set(ByVal value As Decimal)
                Me.pd1yField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property pd10y() As Decimal
            Get
                Return Me.pd10yField
            End Get
            Set(ByVal value As Decimal)
                Me.pd10yField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property pdm() As Decimal
            Get
                Return Me.pdmField
            End Get
            Set(ByVal value As Decimal)
                Me.pdmField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property pdwal() As Decimal
            Get
                Return Me.pdwalField
            End Get
            Set(ByVal value As Decimal)
                Me.pdwalField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property ra() As String
            Get
                Return Me.raField
            End Get
            Set(ByVal value As String)
                Me.raField = value
            End Set
        End Property

        ''' <summary>
        ''' The rr values are declared as an a triple (rr3a, rr2a, rr1a) and a b triple (rr3b, rr2b,
        ''' rr1b), followed by rrbs. Each is an independent attribute with no link enforced between
        ''' them.
        ''' </summary>
        <XmlAttribute()> _
        Public Property rr3a() As Decimal
            Get
                Return Me.rr3aField
            End Get
            Set(ByVal value As Decimal)
                Me.rr3aField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property rr2a() As Decimal
            Get
                Return Me.rr2aField
            End Get
            Set(ByVal value As Decimal)
                Me.rr2aField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property rr1a() As Decimal
            Get
                Return Me.rr1aField
            End Get
            Set(ByVal value As Decimal)
                Me.rr1aField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property rr3b() As Decimal
            Get
                Return Me.rr3bField
            End Get
            Set(ByVal value As Decimal)
                Me.rr3bField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property rr2b() As Decimal
            Get
                Return Me.rr2bField
            End Get
            Set(ByVal value As Decimal)
                Me.rr2bField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property rr1b() As Decimal
            Get
                Return Me.rr1bField
            End Get
            Set(ByVal value As Decimal)
                Me.rr1bField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property rrbs() As Decimal
            Get
                Return Me.rrbsField
            End Get
            Set(ByVal value As Decimal)
                Me.rrbsField = value
            End Set
        End Property
        ''' <summary>
        ''' wal is a Decimal attribute like the others and is always written, while ze, a String, is
        ''' left out when Nothing.
        ''' </summary>
        <XmlAttribute()> _
        Public Property wal() As Decimal
            Get
                Return Me.walField
            End Get
            Set(ByVal value As Decimal)
                Me.walField = value
            End Set
        End Property
        <XmlAttribute()> _
        Public Property ze() As String
            Get
                Return Me.zeField
            End Get
            Set(ByVal value As String)
                Me.zeField = value
            End Set
        End Property

    End Class

End Namespace
