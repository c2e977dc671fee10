' Holds four TyInt, TyDec and TyDate values as child elements of an IODataPtflInnerCDO element,
' with no logic beyond storing them.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
    ''' <summary>
    ''' There is no XmlRoot attribute, so as a document root the element takes the class name; when
    ''' nested, it takes the name of the property that holds it.
    ''' </summary>
    <Serializable()> _
    <System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
    <DebuggerStepThrough()> _
    <DesignerCategory("code")> _
    <XmlType(AnonymousType:=True)> _
    Public Class IODataPtflInnerCDO

        ''' <summary>
        ''' Elements are written in property order: ID, AttachmentPoint, DetachmentPoint,
        ''' MaturityDate. This class does not compare the attachment and detachment values.
        ''' </summary>
        Private iDField As TyInt
        Private attachmentPointField As TyDec
        Private detachmentPointField As TyDec
        Private maturityDateField As TyDate
        Public Property ID() As TyInt
            Get
                Return Me.iDField
            End Get
            Set(ByVal value As TyInt)
                Me.iDField = value
            End Set
        End Property
        Public Property AttachmentPoint() As TyDec
            Get
                Return Me.attachmentPointField
            End Get
            Set(ByVal value As TyDec)
                Me.attachmentPointField = value
            End Set
        End Property
        Public Property DetachmentPoint() As TyDec
            Get
                Return Me.detachmentPointField
            End Get
            Set(ByVal value As TyDec)
                Me.detachmentPointField = value
            End Set
        End Property
        Public Property MaturityDate() As TyDate
            Get
                Return Me.maturityDateField
            End Get
            Set(ByVal value As TyDate)
                Me.maturityDateField = value
            End Set
        End Property

    End Class

End Namespace
