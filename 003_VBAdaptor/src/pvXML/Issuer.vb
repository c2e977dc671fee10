' Holds an Issuer record as fifteen TyStr and TyInt child elements of an <Issuer> element, with
' accessors that only store and return values. Inside Ain it is written as the nested <Issuer>
' child. Nine of its names (IName, IID, OCUS, Country, CoIndustry, SMENace, ABSSubsector,
' ABSStatic, ABSOrigY) can therefore appear twice in one Ain document, once at Ain level and once
' here. Neither class reads or copies the other's values.
Imports System.ComponentModel
Imports System.Xml.Serialization
Namespace pvXML

    ''' <summary>
    ''' XmlRoot applies only when Issuer is the document root, which must then be &lt;Issuer&gt; in
    ''' no namespace.
    ''' </summary>
    <Serializable()>
    <System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")>
    <DebuggerStepThrough()>
    <DesignerCategory("code")>
    <XmlType(AnonymousType:=True)>
    <XmlRoot([Namespace]:="", IsNullable:=False)>
    Public Class Issuer

        ''' <summary>
        ''' Field order here matches property order, but it is the property order that fixes the
        ''' sequence of child elements.
        ''' </summary>
        Private iNameField As TyStr
        Private iIDField As TyStr
        ''' <summary>
        ''' GroupID, PFLocR, SMEISize, IType, ISovR and ISovRS exist only on Issuer, so in an Ain
        ''' document they appear only inside the nested &lt;Issuer&gt;.
        ''' </summary>
        Private groupIDField As TyStr
        Private oCUSField As TyStr
        Private countryField As TyStr
        Private coIndustryField As TyStr
        Private sMENaceField As TyStr
        Private aBSSubsectorField As TyStr
        Private aBSStaticField As TyStr
        ''' <summary>
        ''' ABSOrigY is the one TyInt here; every other value is a TyStr.
        ''' </summary>
        Private aBSOrigYField As TyInt
        Private pFLocRField As TyStr
        Private sMEISizeField As TyStr
        Private iTypeField As TyStr
        Private iSovRField As TyStr
        Private iSovRSField As TyStr

        ''' <summary>
        ''' Each property maps to a child element with exactly its name. Renaming IName, for
        ''' example, would make existing &lt;IName&gt; elements go unread, since the serializer
        ''' skips elements it does not recognise.
        ''' </summary>
        Public Property IName() As TyStr
            Get
                Return iNameField
            End Get
            Set(ByVal value As TyStr)
                iNameField = value
            End Set
        End Property
        Public Property IID() As TyStr
            Get
                Return iIDField
            End Get
            Set(ByVal value As TyStr)
                iIDField = value
            End Set
        End Property

        Public Property GroupID() As TyStr
            Get
                Return groupIDField
            End Get
            Set(ByVal value As TyStr)
                groupIDField = value
            End Set
        End Property
        Public Property OCUS() As TyStr
            Get
                Return oCUSField
            End Get
            Set(ByVal value As TyStr)
                oCUSField = value
            End Set
        End Property
        Public Property Country() As TyStr
            Get
                Return countryField
            End Get
            Set(ByVal value As TyStr)
                countryField = value
            End Set
        End Property
        Public Property CoIndustry() As TyStr
            Get
                Return coIndustryField
            End Get
            Set(ByVal value As TyStr)
                coIndustryField = value
            End Set
        End Property
        Public Property SMENace() As TyStr
            Get
                Return sMENaceField
            End Get
            Set(ByVal value As TyStr)
                sMENaceField = value
            End Set
        End Property
        Public Property ABSSubsector() As TyStr
            Get
                Return aBSSubsectorField
            End Get
            Set(ByVal value As TyStr)
                aBSSubsectorField = value
            End Set
        End Property
        Public Property ABSStatic() As TyStr
            Get
                Return aBSStaticField
            End Get
            Set(ByVal value As TyStr)
                aBSStaticField = value
            End Set
        End Property
        Public Property ABSOrigY() As TyInt
            Get
                Return aBSOrigYField
            End Get
            Set(ByVal value As TyInt)
                aBSOrigYField = value
            End Set
        End Property
        Public Property PFLocR() As TyStr
            Get
                Return pFLocRField
            End Get
            Set(ByVal value As TyStr)
                pFLocRField = value
            End Set
        End Property
        Public Property SMEISize() As TyStr
            Get
                Return sMEISizeField
            End Get
            Set(ByVal value As TyStr)
                sMEISizeField = value
            End Set
        End Property
        Public Property IType() As TyStr
            Get
                Return iTypeField
            End Get
            Set(ByVal value As TyStr)
                iTypeField = value
            End Set
        End Property
        ''' <summary>
        ''' ISovR and ISovRS differ only in the trailing S and are separate elements, so swapping
        ''' them is not detected here.
        ''' </summary>
        Public Property ISovR() As TyStr
            Get
                Return iSovRField
            End Get
            Set(ByVal value As TyStr)
                iSovRField = value
            End Set
        End Property
        Public Property ISovRS() As TyStr
            Get
                Return iSovRSField
            End Get
            Set(ByVal value As TyStr)
                iSovRSField = value
            End Set
        End Property
    End Class

End Namespace
