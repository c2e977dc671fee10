' Maps a nested XML document onto plain objects for XmlSerializer: IOData is the root element,
' each of its properties is a child section, and the portfolio section holds repeated per-asset
' records. Leaf values are wrapped in small holder classes (TyStr, TyDec, TyInt, TyDate) that
' carry the value and an optional ok flag as XML attributes. Pair carries an integer index with a
' decimal value for list-style series. The classes hold no logic beyond getters and setters, so
' the XML shape comes entirely from the serialization attributes. Deserializing fills the object
' tree top down, and serializing writes it back with elements in property declaration order.
Imports System.Xml
Imports System.Xml.Serialization
Imports VBAdaptor.pvXML


Namespace pvXML
''' <summary>
''' Root of the document: XmlRoot with an empty namespace means the outermost element is named
''' IOData and carries no namespace, so input documents must not declare a default namespace on it.
''' DebuggerStepThrough makes the debugger step over these accessors rather than into them.
''' Serializable lets the private fields be copied by runtime serializers as well as by
''' XmlSerializer.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class IOData

    ''' <summary>
    ''' Each section field stays Nothing until it is assigned or a matching child element is read,
    ''' so readers must null-check before drilling into a section.
    ''' </summary>
    Private ptflField As IODataPtfl

    Private mappingField As IODataMapping

    Private paraField As IODataPara

    Private paraICSField As IODataParaICS

    Private correlField As IODataCorrel

    Private outRiskMeasuresField As IODataOutRiskMeasures

    Private foreclosedOutRiskMeasuresField As IODataForeclosedOutRiskMeasures

    ''' <summary>
    ''' Series sections are bare Pair arrays rather than wrapper classes; the XmlArrayItem attribute
    ''' on the property supplies the element layout.
    ''' </summary>
    Private outDefaultTimingField() As Pair

    Private outPortfolioPropsField As IODataOutPortfolioProps

    Private outPortfolioStatsField As IODataOutPortfolioStats

    Private outDistributionDefaultNumField() As Pair

    Private outDistributionField As IODataOutDistribution

    Private structuralAnalysisField As IODataStructuralAnalysis

    Private interpParaField As IODataInterpPara

    Private outCashflowModelField As IODataOutCashflowModel

    ''' <summary>
    ''' Accessors store and return the reference as is, with no copy or validation, so changes made
    ''' through a returned section object are seen by every holder of this IOData.
    ''' </summary>
    Public Property Ptfl() As IODataPtfl
        Get
            Return Me.ptflField
        End Get
        Set(value As IODataPtfl)
            Me.ptflField = value
        End Set
    End Property

    Public Property Mapping() As IODataMapping
        Get
            Return Me.mappingField
        End Get
        Set(value As IODataMapping)
            Me.mappingField = value
        End Set
    End Property

    Public Property Para() As IODataPara
        Get
            Return Me.paraField
        End Get
        Set(value As IODataPara)
            Me.paraField = value
        End Set
    End Property

    Public Property ParaICS() As IODataParaICS
        Get
            Return Me.paraICSField
        End Get
        Set(value As IODataParaICS)
            Me.paraICSField = value
        End Set
    End Property

    Public Property Correl() As IODataCorrel
        Get
            Return Me.correlField
        End Get
        Set(value As IODataCorrel)
            Me.correlField = value
        End Set
    End Property

    Public Property OutRiskMeasures() As IODataOutRiskMeasures
        Get
            Return Me.outRiskMeasuresField
        End Get
        Set(value As IODataOutRiskMeasures)
            Me.outRiskMeasuresField = value
        End Set
    End Property

    Public Property ForeclosedOutRiskMeasures() As IODataForeclosedOutRiskMeasures
        Get
            Return Me.foreclosedOutRiskMeasuresField
        End Get
        Set(value As IODataForeclosedOutRiskMeasures)
            Me.foreclosedOutRiskMeasuresField = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized as an OutDefaultTiming wrapper element with one Pair child per entry, for example
    ''' two entries give &lt;OutDefaultTiming&gt;&lt;Pair i="1" v="0.5"/&gt;&lt;Pair i="2"
    ''' v="0.7"/&gt;&lt;/OutDefaultTiming&gt;. With IsNullable False, Nothing entries inside the
    ''' array are skipped rather than written as nil elements. When the array itself is Nothing the
    ''' wrapper element is not written at all.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=False)> _
    Public Property OutDefaultTiming() As Pair()
        Get
            Return Me.outDefaultTimingField
        End Get
        Set(value As Pair())
            Me.outDefaultTimingField = value
        End Set
    End Property

    Public Property OutPortfolioProps() As IODataOutPortfolioProps
        Get
            Return Me.outPortfolioPropsField
        End Get
        Set(value As IODataOutPortfolioProps)
            Me.outPortfolioPropsField = value
        End Set
    End Property

    Public Property OutPortfolioStats() As IODataOutPortfolioStats
        Get
            Return Me.outPortfolioStatsField
        End Get
        Set(value As IODataOutPortfolioStats)
            Me.outPortfolioStatsField = value
        End Set
    End Property

    ''' <summary>
    ''' Same wrapped Pair layout as OutDefaultTiming, under an OutDistributionDefaultNum element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=False)> _
    Public Property OutDistributionDefaultNum() As Pair()
        Get
            Return Me.outDistributionDefaultNumField
        End Get
        Set(value As Pair())
            Me.outDistributionDefaultNumField = value
        End Set
    End Property

    Public Property OutDistribution() As IODataOutDistribution
        Get
            Return Me.outDistributionField
        End Get
        Set(value As IODataOutDistribution)
            Me.outDistributionField = value
        End Set
    End Property

    Public Property StructuralAnalysis() As IODataStructuralAnalysis
        Get
            Return Me.structuralAnalysisField
        End Get
        Set(value As IODataStructuralAnalysis)
            Me.structuralAnalysisField = value
        End Set
    End Property

    Public Property InterpPara() As IODataInterpPara
        Get
            Return Me.interpParaField
        End Get
        Set(value As IODataInterpPara)
            Me.interpParaField = value
        End Set
    End Property

    Public Property OutCashflowModel() As IODataOutCashflowModel
        Get
            Return Me.outCashflowModelField
        End Get
        Set(value As IODataOutCashflowModel)
            Me.outCashflowModelField = value
        End Set
    End Property
End Class

''' <summary>
''' Portfolio section mixing two array styles: Asset, Asst and InnerCDO repeat directly under the
''' Ptfl element, while AssetOut is grouped inside its own wrapper element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class IODataPtfl

    Private assetField() As IODataPtflAsset

    Private assetOutField() As Aout

    Private asstField() As IODataPtflAsst

    Private innerCDOField() As IODataPtflInnerCDO

    ''' <summary>
    ''' XmlElement on an array drops the wrapper, so each asset appears as a sibling &lt;Asset&gt;
    ''' element directly inside &lt;Ptfl&gt;; three assets produce three consecutive Asset elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Asset")> _
    Public Property Asset() As IODataPtflAsset()
        Get
            Return Me.assetField
        End Get
        Set(value As IODataPtflAsset())
            Me.assetField = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike Asset, these entries sit inside an &lt;AssetOut&gt; wrapper, each entry named Aout;
    ''' Nothing entries are skipped because IsNullable is False.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Aout", IsNullable:=False)> _
    Public Property AssetOut() As Aout()
        Get
            Return Me.assetOutField
        End Get
        Set(value As Aout())
            Me.assetOutField = value
        End Set
    End Property

    ''' <summary>
    ''' Unwrapped like Asset: repeated &lt;Asst&gt; elements directly under &lt;Ptfl&gt;, kept
    ''' separate from the Asset list.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Asst")> _
    Public Property Asst() As IODataPtflAsst()
        Get
            Return Me.asstField
        End Get
        Set(value As IODataPtflAsst())
            Me.asstField = value
        End Set
    End Property

    ''' <summary>
    ''' Repeated &lt;InnerCDO&gt; elements directly under &lt;Ptfl&gt;, unwrapped.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("InnerCDO")> _
    Public Property InnerCDO() As IODataPtflInnerCDO()
        Get
            Return Me.innerCDOField
        End Get
        Set(value As IODataPtflInnerCDO())
            Me.innerCDOField = value
        End Set
    End Property
End Class


''' <summary>
''' One portfolio record; every scalar is a holder element (TyStr, TyDec, TyInt or TyDate) so each
''' value can carry its own ok flag next to the value. Because the holders are classes, any of them
''' can be Nothing after reading a document that omits the element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class IODataPtflAsset

    ''' <summary>
    ''' Holder fields start as Nothing; a missing element in the input leaves them Nothing rather
    ''' than a holder with an empty value.
    ''' </summary>
    Private aTypeField As TyStr

    Private aNameField As TyStr

    Private aIDField As TyStr

    Private iNameField As TyStr

    Private iIDField As TyStr

    Private oCUSField As TyStr

    ''' <summary>
    ''' Decimal-valued holder; its value travels in the v attribute, for example &lt;ParVal
    ''' ok="true" v="1000000"/&gt;.
    ''' </summary>
    Private parValField As TyDec

    ''' <summary>
    ''' Date holder; the v attribute is written in xs:date form, so any time of day on the value is
    ''' not kept in the XML.
    ''' </summary>
    Private matDateField As TyDate

    Private fRatField As TyStr

    Private fStatusField As TyStr

    Private sPRatField As TyStr

    Private sPStatusField As TyStr

    Private mRatField As TyStr

    Private mStatusField As TyStr

    Private countryField As TyStr

    Private pDMltField As TyDec

    Private rRMltField As TyDec

    Private rRFixedField As TyDec

    ''' <summary>
    ''' The three Pair-array fields of the record (this one, aoSchField and coCDOField) each
    ''' serialize as a wrapper element of Pair children.
    ''' </summary>
    Private rRASpField() As Pair

    Private aoSchField() As Pair

    Private seniorityField As TyStr

    Private coIndustryField As TyStr

    Private coMIRRatField As TyStr

    Private coCERField As TyStr

    Private coCEOAField As TyStr

    Private coCDOField() As Pair

    Private aBSSubsectorField As TyStr

    Private aBSTrancheSizeField As TyDec

    Private aBSStaticField As TyStr

    Private aBSOrigYField As TyInt

    Private aBSZeroRatField As TyStr

    Private sMENaceField As TyStr

    Private sMERatTypeField As TyStr

    Private sMEPDOneYField As TyDec

    Private sMEPDTenYField As TyDec

    Private sMEAmProfField As TyStr

    Private sMEDelField As TyInt

    Private sMEDeldField As TyInt

    Private sMEAmMField As TyStr

    Private sMEIRField As TyDec

    Private cBalDateField As TyDate

    Private sMEAmFField As TyStr

    Private sMECltItemField() As SMECltItem

    Private issuerField As Issuer

    Public Property AType() As TyStr
        Get
            Return Me.aTypeField
        End Get
        Set(value As TyStr)
            Me.aTypeField = value
        End Set
    End Property

    Public Property AName() As TyStr
        Get
            Return Me.aNameField
        End Get
        Set(value As TyStr)
            Me.aNameField = value
        End Set
    End Property

    Public Property AID() As TyStr
        Get
            Return Me.aIDField
        End Get
        Set(value As TyStr)
            Me.aIDField = value
        End Set
    End Property

    Public Property IName() As TyStr
        Get
            Return Me.iNameField
        End Get
        Set(value As TyStr)
            Me.iNameField = value
        End Set
    End Property

    Public Property IID() As TyStr
        Get
            Return Me.iIDField
        End Get
        Set(value As TyStr)
            Me.iIDField = value
        End Set
    End Property

    Public Property OCUS() As TyStr
        Get
            Return Me.oCUSField
        End Get
        Set(value As TyStr)
            Me.oCUSField = value
        End Set
    End Property

    Public Property ParVal() As TyDec
        Get
            Return Me.parValField
        End Get
        Set(value As TyDec)
            Me.parValField = value
        End Set
    End Property

    Public Property MatDate() As TyDate
        Get
            Return Me.matDateField
        End Get
        Set(value As TyDate)
            Me.matDateField = value
        End Set
    End Property

    Public Property FRat() As TyStr
        Get
            Return Me.fRatField
        End Get
        Set(value As TyStr)
            Me.fRatField = value
        End Set
    End Property

    Public Property FStatus() As TyStr
        Get
            Return Me.fStatusField
        End Get
        Set(value As TyStr)
            Me.fStatusField = value
        End Set
    End Property

    Public Property SPRat() As TyStr
        Get
            Return Me.sPRatField
        End Get
        Set(value As TyStr)
            Me.sPRatField = value
        End Set
    End Property

    Public Property SPStatus() As TyStr
        Get
            Return Me.sPStatusField
        End Get
        Set(value As TyStr)
            Me.sPStatusField = value
        End Set
    End Property

    Public Property MRat() As TyStr
        Get
            Return Me.mRatField
        End Get
        Set(value As TyStr)
            Me.mRatField = value
        End Set
    End Property

    Public Property MStatus() As TyStr
        Get
            Return Me.mStatusField
        End Get
        Set(value As TyStr)
            Me.mStatusField = value
        End Set
    End Property

    Public Property Country() As TyStr
        Get
            Return Me.countryField
        End Get
        Set(value As TyStr)
            Me.countryField = value
        End Set
    End Property

    Public Property PDMlt() As TyDec
        Get
            Return Me.pDMltField
        End Get
        Set(value As TyDec)
            Me.pDMltField = value
        End Set
    End Property

    Public Property RRMlt() As TyDec
        Get
            Return Me.rRMltField
        End Get
        Set(value As TyDec)
            Me.rRMltField = value
        End Set
    End Property

    Public Property RRFixed() As TyDec
        Get
            Return Me.rRFixedField
        End Get
        Set(value As TyDec)
            Me.rRFixedField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as &lt;RRASp&gt; containing &lt;Pair i=".." v=".."/&gt; children; Nothing entries in
    ''' the array are skipped since IsNullable is False.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=False)> _
    Public Property RRASp() As Pair()
        Get
            Return Me.rRASpField
        End Get
        Set(value As Pair())
            Me.rRASpField = value
        End Set
    End Property

    ''' <summary>
    ''' Same wrapped Pair layout under an &lt;AoSch&gt; element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=False)> _
    Public Property AoSch() As Pair()
        Get
            Return Me.aoSchField
        End Get
        Set(value As Pair())
            Me.aoSchField = value
        End Set
    End Property

    Public Property Seniority() As TyStr
        Get
            Return Me.seniorityField
        End Get
        Set(value As TyStr)
            Me.seniorityField = value
        End Set
    End Property

    Public Property CoIndustry() As TyStr
        Get
            Return Me.coIndustryField
        End Get
        Set(value As TyStr)
            Me.coIndustryField = value
        End Set
    End Property

    Public Property CoMIRRat() As TyStr
        Get
            Return Me.coMIRRatField
        End Get
        Set(value As TyStr)
            Me.coMIRRatField = value
        End Set
    End Property

    Public Property CoCER() As TyStr
        Get
            Return Me.coCERField
        End Get
        Set(value As TyStr)
            Me.coCERField = value
        End Set
    End Property

    Public Property CoCEOA() As TyStr
        Get
            Return Me.coCEOAField
        End Get
        Set(value As TyStr)
            Me.coCEOAField = value
        End Set
    End Property

    ''' <summary>
    ''' Same wrapped Pair layout under a &lt;CoCDO&gt; element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Pair", IsNullable:=False)> _
    Public Property CoCDO() As Pair()
        Get
            Return Me.coCDOField
        End Get
        Set(value As Pair())
            Me.coCDOField = value
        End Set
    End Property

    Public Property ABSSubsector() As TyStr
        Get
            Return Me.aBSSubsectorField
        End Get
        Set(value As TyStr)
            Me.aBSSubsectorField = value
        End Set
    End Property

    Public Property ABSTrancheSize() As TyDec
        Get
            Return Me.aBSTrancheSizeField
        End Get
        Set(value As TyDec)
            Me.aBSTrancheSizeField = value
        End Set
    End Property

    Public Property ABSStatic() As TyStr
        Get
            Return Me.aBSStaticField
        End Get
        Set(value As TyStr)
            Me.aBSStaticField = value
        End Set
    End Property

    Public Property ABSOrigY() As TyInt
        Get
            Return Me.aBSOrigYField
        End Get
        Set(value As TyInt)
            Me.aBSOrigYField = value
        End Set
    End Property

    Public Property ABSZeroRat() As TyStr
        Get
            Return Me.aBSZeroRatField
        End Get
        Set(value As TyStr)
            Me.aBSZeroRatField = value
        End Set
    End Property

    Public Property SMENace() As TyStr
        Get
            Return Me.sMENaceField
        End Get
        Set(value As TyStr)
            Me.sMENaceField = value
        End Set
    End Property

    Public Property SMERatType() As TyStr
        Get
            Return Me.sMERatTypeField
        End Get
        Set(value As TyStr)
            Me.sMERatTypeField = value
        End Set
    End Property

    Public Property SMEPDOneY() As TyDec
        Get
            Return Me.sMEPDOneYField
        End Get
        Set(value As TyDec)
            Me.sMEPDOneYField = value
        End Set
    End Property

    Public Property SMEPDTenY() As TyDec
        Get
            Return Me.sMEPDTenYField
        End Get
        Set(value As TyDec)
            Me.sMEPDTenYField = value
        End Set
    End Property

    Public Property SMEAmProf() As TyStr
        Get
            Return Me.sMEAmProfField
        End Get
        Set(value As TyStr)
            Me.sMEAmProfField = value
        End Set
    End Property

    Public Property SMEDel() As TyInt
        Get
            Return Me.sMEDelField
        End Get
        Set(value As TyInt)
            Me.sMEDelField = value
        End Set
    End Property

    Public Property SMEDeld() As TyInt
        Get
            Return Me.sMEDeldField
        End Get
        Set(value As TyInt)
            Me.sMEDeldField = value
        End Set
    End Property

    Public Property SMEAmM() As TyStr
        Get
            Return Me.sMEAmMField
        End Get
        Set(value As TyStr)
            Me.sMEAmMField = value
        End Set
    End Property

    Public Property SMEIR() As TyDec
        Get
            Return Me.sMEIRField
        End Get
        Set(value As TyDec)
            Me.sMEIRField = value
        End Set
    End Property

    Public Property CBalDate() As TyDate
        Get
            Return Me.cBalDateField
        End Get
        Set(value As TyDate)
            Me.cBalDateField = value
        End Set
    End Property

    Public Property SMEAmF() As TyStr
        Get
            Return Me.sMEAmFField
        End Get
        Set(value As TyStr)
            Me.sMEAmFField = value
        End Set
    End Property

    ''' <summary>
    ''' Unwrapped: each item becomes its own &lt;SMECltItem&gt; element directly inside the record,
    ''' in array order, with no grouping element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SMECltItem")> _
    Public Property SMECltItem() As SMECltItem()
        Get
            Return Me.sMECltItemField
        End Get
        Set(value As SMECltItem())
            Me.sMECltItemField = value
        End Set
    End Property

    ''' <summary>
    ''' Single nested element rather than a holder, so its content is whatever the Issuer type maps;
    ''' it stays Nothing when the element is absent.
    ''' </summary>
    Public Property Issuer() As Issuer
        Get
            Return Me.issuerField
        End Get
        Set(value As Issuer)
            Me.issuerField = value
        End Set
    End Property
End Class


''' <summary>
''' String holder: the element carries attributes only, as in &lt;X ok="true" v="text"/&gt;. The v
''' attribute is left out when the string is Nothing, and ok is written only when okSpecified is
''' True.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class TyStr

    ''' <summary>
    ''' Backing value for the ok attribute; its default False is indistinguishable from an explicit
    ''' False unless okFieldSpecified is checked.
    ''' </summary>
    Private okField As Boolean

    ''' <summary>
    ''' Presence flag for ok, following the XmlSerializer Name plus Specified convention: when False
    ''' the ok attribute is not written even if okField is True, and on reading it becomes True only
    ''' if the ok attribute was present.
    ''' </summary>
    Private okFieldSpecified As Boolean

    Private vField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property ok() As Boolean
        Get
            Return Me.okField
        End Get
        Set(value As Boolean)
            Me.okField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps this flag out of the XML itself; code that sets ok and wants it written must
    ''' also set okSpecified to True.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property okSpecified() As Boolean
        Get
            Return Me.okFieldSpecified
        End Get
        Set(value As Boolean)
            Me.okFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the payload as an attribute; an empty string is written as v="", while Nothing omits
    ''' the attribute entirely.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property v() As String
        Get
            Return Me.vField
        End Get
        Set(value As String)
            Me.vField = value
        End Set
    End Property
End Class

''' <summary>
''' Portfolio summary written entirely as attributes on one element. The first nine properties have
''' no default marker and are written whenever the value is not Nothing, while the rest carry a
''' DefaultValue that lets the serializer omit them when they equal it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class PtflProps

    ''' <summary>
    ''' Fields from here to pCLField have no initialiser or DefaultValue, so as value types they are
    ''' always written, for example NumOblg="0" even when never set.
    ''' </summary>
    Private notionalField As Decimal

    Private numOblgField As Integer

    Private numAssetsField As Integer

    Private ptflWARalphaField As String

    Private pftlWARnumField As Decimal

    Private wAMField As Decimal

    Private wALField As Decimal

    Private maxLifeField As Decimal

    Private pCLField As Decimal

    ''' <summary>
    ''' Each initialiser matches the DefaultValue on its property; this keeps the value unchanged
    ''' through a round trip, since an attribute omitted on writing reads back as the same field
    ''' default.
    ''' </summary>
    Private wAOneYrPDField As Decimal = 0

    Private deliqBal30Field As Decimal = 0

    Private deliqBal60Field As Decimal = 0

    Private deliqBal90Field As Decimal = 0

    Private deliqBal90PlusField As Decimal = 0

    Private deliqBal365PlusField As Decimal = 0

    Private floatRatePrctField As Decimal = 0

    Private floatRateSpreadField As Decimal = 0

    Private fixRtNotionalField As Decimal = 0

    Private amortNotionalField As Decimal = 0

    Private largstOblgNotionalPrctField As Decimal = 0

    Private largst10OblgNotionalPrctField As Decimal = 0

    Private obligors50bpsPrctField As Decimal = 0

    Private wACltLvlAllField As Decimal = 0

    ''' <summary>
    ''' The default here is the text "0", not an empty string, and matches the DefaultValue("0") on
    ''' LargstIndustByNotional.
    ''' </summary>
    Private largstIndustByNotionalField As String = "0"

    Private largstIndustByPrctField As Decimal = 0

    Private realEstatePrctField As Decimal = 0

    Private wACltLvlMortgageField As Decimal = 0

    ''' <summary>
    ''' Initialised to a single space, matching DefaultValue(" ") on LargstIndustByOblg, so a
    ''' single-space value is never written as an attribute.
    ''' </summary>
    Private largstIndustByOblgField As String = " "


    Private ocuOblgField As Decimal = 0

    Private firstLienMortPrctField As Decimal = 0

    Private cLOWARRField As Decimal = 0

    Private cLOWARR_OLDField As Decimal = 0

    Private foreclosedField As Decimal = 0

    Private wADeli12PlusField As Decimal = 0

    Private wACCompressionPrepaymentField As Decimal = 0

    Private wACCompressionDefaultsField As Decimal = 0

    Private largstCountryByNotionalField As String = "0"

    Private largstCountryByPrctField As Decimal = 0

    ''' <summary>
    ''' Always written as an attribute because Decimal is a value type and there is no DefaultValue
    ''' or Specified companion.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Notional() As Decimal
        Get
            Return Me.notionalField
        End Get
        Set(value As Decimal)
            Me.notionalField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property NumOblg() As Integer
        Get
            Return Me.numOblgField
        End Get
        Set(value As Integer)
            Me.numOblgField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property NumAssets() As Integer
        Get
            Return Me.numAssetsField
        End Get
        Set(value As Integer)
            Me.numAssetsField = value
        End Set
    End Property

    ''' <summary>
    ''' The only string among the always-written group; when it is Nothing the attribute is simply
    ''' omitted.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property PtflWARalpha() As String
        Get
            Return Me.ptflWARalphaField
        End Get
        Set(value As String)
            Me.ptflWARalphaField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property PftlWARnum() As Decimal
        Get
            Return Me.pftlWARnumField
        End Get
        Set(value As Decimal)
            Me.pftlWARnumField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property WAM() As Decimal
        Get
            Return Me.wAMField
        End Get
        Set(value As Decimal)
            Me.wAMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property WAL() As Decimal
        Get
            Return Me.wALField
        End Get
        Set(value As Decimal)
            Me.wALField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property MaxLife() As Decimal
        Get
            Return Me.maxLifeField
        End Get
        Set(value As Decimal)
            Me.maxLifeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property PCL() As Decimal
        Get
            Return Me.pCLField
        End Get
        Set(value As Decimal)
            Me.pCLField = value
        End Set
    End Property

    ''' <summary>
    ''' DefaultValue converts the string "0" to Decimal 0; the serializer compares against it, so
    ''' WAOneYrPD = 0 is left out of the output while 0.015 is written as WAOneYrPD="0.015".
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property WAOneYrPD() As Decimal
        Get
            Return Me.wAOneYrPDField
        End Get
        Set(value As Decimal)
            Me.wAOneYrPDField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property DeliqBal30() As Decimal
        Get
            Return Me.deliqBal30Field
        End Get
        Set(value As Decimal)
            Me.deliqBal30Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property DeliqBal60() As Decimal
        Get
            Return Me.deliqBal60Field
        End Get
        Set(value As Decimal)
            Me.deliqBal60Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property DeliqBal90() As Decimal
        Get
            Return Me.deliqBal90Field
        End Get
        Set(value As Decimal)
            Me.deliqBal90Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property DeliqBal90Plus() As Decimal
        Get
            Return Me.deliqBal90PlusField
        End Get
        Set(value As Decimal)
            Me.deliqBal90PlusField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property DeliqBal365Plus() As Decimal
        Get
            Return Me.deliqBal365PlusField
        End Get
        Set(value As Decimal)
            Me.deliqBal365PlusField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property FloatRatePrct() As Decimal
        Get
            Return Me.floatRatePrctField
        End Get
        Set(value As Decimal)
            Me.floatRatePrctField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property FloatRateSpread() As Decimal
        Get
            Return Me.floatRateSpreadField
        End Get
        Set(value As Decimal)
            Me.floatRateSpreadField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property FixRtNotional() As Decimal
        Get
            Return Me.fixRtNotionalField
        End Get
        Set(value As Decimal)
            Me.fixRtNotionalField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property AmortNotional() As Decimal
        Get
            Return Me.amortNotionalField
        End Get
        Set(value As Decimal)
            Me.amortNotionalField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property LargstOblgNotionalPrct() As Decimal
        Get
            Return Me.largstOblgNotionalPrctField
        End Get
        Set(value As Decimal)
            Me.largstOblgNotionalPrctField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property Largst10OblgNotionalPrct() As Decimal
        Get
            Return Me.largst10OblgNotionalPrctField
        End Get
        Set(value As Decimal)
            Me.largst10OblgNotionalPrctField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property Obligors50bpsPrct() As Decimal
        Get
            Return Me.obligors50bpsPrctField
        End Get
        Set(value As Decimal)
            Me.obligors50bpsPrctField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property WACltLvlAll() As Decimal
        Get
            Return Me.wACltLvlAllField
        End Get
        Set(value As Decimal)
            Me.wACltLvlAllField = value
        End Set
    End Property

    ''' <summary>
    ''' A string default: the attribute is dropped when the value equals "0" exactly, but an empty
    ''' string or Nothing is not equal to it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute("0")> _
    Public Property LargstIndustByNotional() As String
        Get
            Return Me.largstIndustByNotionalField
        End Get
        Set(value As String)
            Me.largstIndustByNotionalField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property LargstIndustByPrct() As Decimal
        Get
            Return Me.largstIndustByPrctField
        End Get
        Set(value As Decimal)
            Me.largstIndustByPrctField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property RealEstatePrct() As Decimal
        Get
            Return Me.realEstatePrctField
        End Get
        Set(value As Decimal)
            Me.realEstatePrctField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property WACltLvlMortgage() As Decimal
        Get
            Return Me.wACltLvlMortgageField
        End Get
        Set(value As Decimal)
            Me.wACltLvlMortgageField = value
        End Set
    End Property

    ''' <summary>
    ''' Omitted only when the value is one space; any other text, including an empty string, is
    ''' written.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(" ")> _
    Public Property LargstIndustByOblg() As String
        Get
            Return Me.largstIndustByOblgField
        End Get
        Set(value As String)
            Me.largstIndustByOblgField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property OcuOblg() As Decimal
        Get
            Return Me.ocuOblgField
        End Get
        Set(value As Decimal)
            Me.ocuOblgField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property FirstLienMortPrct() As Decimal
        Get
            Return Me.firstLienMortPrctField
        End Get
        Set(value As Decimal)
            Me.firstLienMortPrctField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property CLOWARR() As Decimal
        Get
            Return Me.cLOWARRField
        End Get
        Set(value As Decimal)
            Me.cLOWARRField = value
        End Set
    End Property

    ''' <summary>
    ''' Same decimal-zero default as CLOWARR, so the two values are written independently and each
    ''' is skipped only when it is 0.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property CLOWARR_OLD() As Decimal
        Get
            Return Me.cLOWARR_OLDField
        End Get
        Set(value As Decimal)
            Me.cLOWARR_OLDField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property Foreclosed() As Decimal
        Get
            Return Me.foreclosedField
        End Get
        Set(value As Decimal)
            Me.foreclosedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property WADeli12Plus() As Decimal
        Get
            Return Me.wADeli12PlusField
        End Get
        Set(value As Decimal)
            Me.wADeli12PlusField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property WACCompressionPrepayment() As Decimal
        Get
            Return Me.wACCompressionPrepaymentField
        End Get
        Set(value As Decimal)
            Me.wACCompressionPrepaymentField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property WACCompressionDefaults() As Decimal
        Get
            Return Me.wACCompressionDefaultsField
        End Get
        Set(value As Decimal)
            Me.wACCompressionDefaultsField = value
        End Set
    End Property

    ''' <summary>
    ''' String default "0" as with LargstIndustByNotional; the matching field initialiser keeps a
    ''' missing attribute reading back as "0".
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute("0")> _
    Public Property LargstCountryByNotional() As String
        Get
            Return Me.largstCountryByNotionalField
        End Get
        Set(value As String)
            Me.largstCountryByNotionalField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property LargstCountryByPrct() As Decimal
        Get
            Return Me.largstCountryByPrctField
        End Get
        Set(value As Decimal)
            Me.largstCountryByPrctField = value
        End Set
    End Property
End Class


''' <summary>
''' Groups eight holder elements into one element; unlike the IOData sections it has no
''' AnonymousType marker, so it maps as a named type. Each property is Nothing until its element is
''' read or assigned.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class TyICS

    Private correlStressField As TyDec

    Private rRStressField As TyDec

    Private ratingStressField As TyStr

    Private pDStressField As TyDec

    Private minNumField As TyInt

    Private issSizeThresholdField As TyDec

    Private selectBasisField As TyStr

    Private aggNtlThresholdField As TyDec

    ''' <summary>
    ''' Decimal settings use TyDec, MinNum uses TyInt and the basis and rating settings use TyStr,
    ''' so every entry carries its own ok and v attributes.
    ''' </summary>
    Public Property CorrelStress() As TyDec
        Get
            Return Me.correlStressField
        End Get
        Set(value As TyDec)
            Me.correlStressField = value
        End Set
    End Property

    Public Property RRStress() As TyDec
        Get
            Return Me.rRStressField
        End Get
        Set(value As TyDec)
            Me.rRStressField = value
        End Set
    End Property

    Public Property RatingStress() As TyStr
        Get
            Return Me.ratingStressField
        End Get
        Set(value As TyStr)
            Me.ratingStressField = value
        End Set
    End Property

    Public Property PDStress() As TyDec
        Get
            Return Me.pDStressField
        End Get
        Set(value As TyDec)
            Me.pDStressField = value
        End Set
    End Property

    Public Property MinNum() As TyInt
        Get
            Return Me.minNumField
        End Get
        Set(value As TyInt)
            Me.minNumField = value
        End Set
    End Property

    Public Property IssSizeThreshold() As TyDec
        Get
            Return Me.issSizeThresholdField
        End Get
        Set(value As TyDec)
            Me.issSizeThresholdField = value
        End Set
    End Property

    Public Property SelectBasis() As TyStr
        Get
            Return Me.selectBasisField
        End Get
        Set(value As TyStr)
            Me.selectBasisField = value
        End Set
    End Property

    Public Property AggNtlThreshold() As TyDec
        Get
            Return Me.aggNtlThresholdField
        End Get
        Set(value As TyDec)
            Me.aggNtlThresholdField = value
        End Set
    End Property
End Class

''' <summary>
''' Decimal holder with the same ok/okSpecified rule as TyStr; unlike TyStr, its v attribute is
''' always written because a Decimal cannot be Nothing, so an unset holder writes v="0".
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class TyDec

    Private okField As Boolean

    Private okFieldSpecified As Boolean

    ''' <summary>
    ''' Defaults to 0 on construction, so a holder created by reading an element without a v
    ''' attribute reports 0.
    ''' </summary>
    Private vField As Decimal

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property ok() As Boolean
        Get
            Return Me.okField
        End Get
        Set(value As Boolean)
            Me.okField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property okSpecified() As Boolean
        Get
            Return Me.okFieldSpecified
        End Get
        Set(value As Boolean)
            Me.okFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property v() As Decimal
        Get
            Return Me.vField
        End Get
        Set(value As Decimal)
            Me.vField = value
        End Set
    End Property
End Class

''' <summary>
''' Integer holder following the TyDec rules: v is always written and defaults to 0, ok only when
''' okSpecified is True.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class TyInt

    Private okField As Boolean

    Private okFieldSpecified As Boolean

    Private vField As Integer

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property ok() As Boolean
        Get
            Return Me.okField
        End Get
        Set(value As Boolean)
            Me.okField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property okSpecified() As Boolean
        Get
            Return Me.okFieldSpecified
        End Get
        Set(value As Boolean)
            Me.okFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Parsed as an xs:int, so input outside the Integer range fails deserialization rather than
    ''' being clipped.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property v() As Integer
        Get
            Return Me.vField
        End Get
        Set(value As Integer)
            Me.vField = value
        End Set
    End Property
End Class

''' <summary>
''' Date holder following the TyDec rules; v is always written, so an unset holder writes the
''' earliest Date value.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class TyDate

    Private okField As Boolean

    Private okFieldSpecified As Boolean

    Private vField As Date

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property ok() As Boolean
        Get
            Return Me.okField
        End Get
        Set(value As Boolean)
            Me.okField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property okSpecified() As Boolean
        Get
            Return Me.okFieldSpecified
        End Get
        Set(value As Boolean)
            Me.okFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' DataType date makes the attribute use the xs:date yyyy-MM-dd form: writing a value of 2 Mar
    ''' with a 14:30 time part gives only the day, and reading it back yields midnight of that day.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="date")> _
    Public Property v() As Date
        Get
            Return Me.vField
        End Get
        Set(value As Date)
            Me.vField = value
        End Set
    End Property
End Class

''' <summary>
''' Index and value pair used by every Pair-array property in this file. XmlRoot lets a single Pair
''' also be serialized as a document of its own, while inside arrays the element name comes from the
''' XmlArrayItem attribute on each property.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class Pair

    ''' <summary>
    ''' No check ties i to the array position, so indices may be out of order, repeated or have
    ''' gaps; readers that need ordering must sort or look up by i themselves.
    ''' </summary>
    Private iField As Integer

    Private vField As Decimal

    ''' <summary>
    ''' Written as an attribute on every Pair; as an Integer it is always present, defaulting to 0
    ''' when unset.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property i() As Integer
        Get
            Return Me.iField
        End Get
        Set(value As Integer)
            Me.iField = value
        End Set
    End Property

    ''' <summary>
    ''' Always written as an attribute; an entry read without a v attribute keeps the Decimal
    ''' default 0.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property v() As Decimal
        Get
            Return Me.vField
        End Get
        Set(value As Decimal)
            Me.vField = value
        End Set
    End Property
End Class
End Namespace
