' Holds a Note record of ten TyInt, TyStr and TyDec child elements inside a <Note> element, with
' accessors that only store and return values.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
''' <summary>
''' As a document root the element must be &lt;Note&gt; in no namespace; otherwise deserialization
''' reports the root as not expected.
''' </summary>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")> _
<DebuggerStepThrough()> _
<DesignerCategory("code")> _
<XmlType(AnonymousType:=True)> _
<XmlRoot([Namespace]:="", IsNullable:=False)> _
 Public Class Note
        ''' <summary>
        ''' PaymentOrder is only stored: this class neither sorts Notes by it nor checks it for
        ''' duplicates across a set.
        ''' </summary>
        Private paymentOrderField As TyInt
        Private identifierField As TyStr
        Private currentBalanceField As TyDec
        ''' <summary>
        ''' FixedOrFloating is a free TyStr and SpreadOrCoupon a single TyDec, so any link between
        ''' the two is left to the code that reads them.
        ''' </summary>
        Private fixedOrFloatingField As TyStr
        Private assetCEField As TyDec
        Private spreadOrCouponField As TyDec

        ''' <summary>
        ''' BestPassOptimal, BestPassDeferred, RE and Defers are written after SpreadOrCoupon
        ''' because their properties are declared after it.
        ''' </summary>
        Private bestPassOptimalField As TyStr
        Private bestPassDeferredField As TyStr
        Private reField As TyDec
        Private defersField As TyStr

        Public Property PaymentOrder() As TyInt
            Get
                Return Me.paymentOrderField
            End Get
            Set(ByVal value As TyInt)
                Me.paymentOrderField = value
            End Set
        End Property
        Public Property Identifier() As TyStr
            Get
                Return Me.identifierField
            End Get
            Set(ByVal value As TyStr)
                Me.identifierField = value
            End Set
        End Property
        ''' <summary>
        ''' CurrentBalance and AssetCE are TyDec values stored unchanged, with no rounding or sign
        ''' rule applied here.
        ''' </summary>
        Public Property CurrentBalance() As TyDec
            Get
                Return Me.currentBalanceField
            End Get
            Set(ByVal value As TyDec)
                Me.currentBalanceField = value
            End Set
        End Property
        Public Property FixedOrFloating() As TyStr
            Get
                Return Me.fixedOrFloatingField
            End Get
            Set(ByVal value As TyStr)
                Me.fixedOrFloatingField = value
            End Set
        End Property
        Public Property AssetCE() As TyDec
            Get
                Return Me.assetCEField
            End Get
            Set(ByVal value As TyDec)
                Me.assetCEField = value
            End Set
        End Property
        Public Property SpreadOrCoupon() As TyDec
            Get
                Return Me.spreadOrCouponField
            End Get
            Set(ByVal value As TyDec)
                Me.spreadOrCouponField = value
            End Set
        End Property

        Public Property BestPassOptimal() As TyStr
            Get
                Return Me.bestPassOptimalField
            End Get
            Set(ByVal value As TyStr)
                Me.bestPassOptimalField = value
            End Set
        End Property
        Public Property BestPassDeferred() As TyStr
            Get
                Return Me.bestPassDeferredField
            End Get
            Set(ByVal value As TyStr)
                Me.bestPassDeferredField = value
            End Set
        End Property
        ''' <summary>
        ''' RE becomes an element named exactly &lt;RE&gt;. XML names are case-sensitive, so
        ''' &lt;Re&gt; would not be read into it.
        ''' </summary>
        Public Property RE() As TyDec
            Get
                Return Me.reField
            End Get
            Set(ByVal value As TyDec)
                Me.reField = value
            End Set
        End Property
        Public Property Defers() As TyStr
            Get
                Return Me.defersField
            End Get
            Set(ByVal value As TyStr)
                Me.defersField = value
            End Set
        End Property
    End Class

End Namespace
