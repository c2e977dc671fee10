' Holds a RatScenAss record as six child elements, five TyDec and one TyStr, inside a <RatScenAss>
' element. RatScenOut, by contrast, uses plain Decimal and String attributes.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType(AnonymousType:=True)> _
<XmlRoot([Namespace]:="", IsNullable:=False)> _
    Public Class RatScenAss
        ''' <summary>
        ''' The properties are written in the declared order IR, CRTier, TieredCRs, RDR_PC, RLR_PC,
        ''' ServicerDefault. None of them is checked or related to another here.
        ''' </summary>
        Private irField As TyDec
        Private cRTierField As TyDec
        Private tieredCRsField As TyDec
        Private rDR_PCField As TyDec
        Private rLR_PCField As TyDec
        Private servicerDefaultField As TyStr

        Public Property IR() As TyDec
            Get
                Return Me.irField
            End Get
            Set(ByVal value As TyDec)
                Me.irField = value
            End Set
        End Property
        Public Property CRTier() As TyDec
            Get
                Return Me.cRTierField
            End Get
            Set(ByVal value As TyDec)
                Me.cRTierField = value
            End Set
        End Property
        Public Property TieredCRs() As TyDec
            Get
                Return Me.tieredCRsField
            End Get
            Set(ByVal value As TyDec)
                Me.tieredCRsField = value
            End Set
        End Property
        ''' <summary>
        ''' The underscore in RDR_PC and RLR_PC is part of the element name. These names differ from
        ''' RatScenOut's RDR and RLR attributes, so values do not map across by name alone.
        ''' </summary>
        Public Property RDR_PC() As TyDec
            Get
                Return Me.rDR_PCField
            End Get
            Set(ByVal value As TyDec)
                Me.rDR_PCField = value
            End Set
        End Property
        Public Property RLR_PC() As TyDec
            Get
                Return Me.rLR_PCField
            End Get
            Set(ByVal value As TyDec)
                Me.rLR_PCField = value
            End Set
        End Property
        Public Property ServicerDefault() As TyStr
            Get
                Return Me.servicerDefaultField
            End Get
            Set(ByVal value As TyStr)
                Me.servicerDefaultField = value
            End Set
        End Property
    End Class

End Namespace
