' Plain data classes whose only behaviour is property get and set, marked with
' System.Xml.Serialization attributes so that XmlSerializer can turn XML elements into these
' objects and back. The classes nest: IODataOutPortfolioStats points to one class per portfolio
' segment, and those segment classes hold arrays of SISPair or IDDItem. The other classes hold
' arrays of pSS, pSD, CEL or RatScenOut items, or single TyStr, TyInt, TyDate, TyDec, TyICS or
' PtflProps values. Nothing here checks, defaults or converts content, so every rule about the
' data belongs to the code that fills or reads these objects. Property names double as XML element
' or attribute names, so renaming a property changes the XML format.
Imports System.Xml
Imports System.Xml.Serialization

Namespace pvXML

    ''' <summary>
    ''' Groups eight lookup tables as arrays. AnonymousType:=True ties the type to an inline schema
    ''' definition rather than a named one. DebuggerStepThrough makes the debugger skip over these
    ''' accessors. DesignerCategory("code") makes the IDE open the class as code instead of in a
    ''' designer.
    ''' </summary>
    <Serializable(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataMapping

        ''' <summary>
        ''' Holding Nothing and holding an empty array are written differently. With Nothing the
        ''' serializer leaves out the tblIndustry element entirely; with an empty array it writes an
        ''' empty tblIndustry element. Readers that care about the difference must test for Nothing
        ''' before using Length.
        ''' </summary>
        Private tblIndustryField() As pSS

        Private tblCountryField() As pSS

        Private tblAmoMethodField() As pSS

        Private tblPayFrequField() As pSS

        Private tblCltTypeField() As pSS

        Private tblCltLocationField() As pSS

        ''' <summary>
        ''' This is the only table in the class typed as pSD rather than pSS. Code that loops over
        ''' all tables must handle it apart from the others.
        ''' </summary>
        Private tblBankIRField() As pSD

        Private tblLoanIntBasisField() As pSS

        ''' <summary>
        ''' With no element name given, the wrapper element takes the property name exactly,
        ''' lower-case "tbl" included. Each entry becomes a pSS child. For example, two entries are
        ''' written as a tblIndustry element with two pSS children. IsNullable:=False means a
        ''' Nothing slot inside the array is written as nothing at all, not as a nil-marked pSS.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("pSS", IsNullable:=False)> _
        Public Property tblIndustry() As pSS()
            Get
                ' Hands back the stored array itself, not a copy. Changing an element through the
                ' returned array changes what this object serializes.
                Return Me.tblIndustryField
            End Get
            Set(ByVal value As pSS())
                ' The array is stored as given, with no length or content check. Nothing is
                ' accepted and clears the table from the output.
                Me.tblIndustryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("pSS", IsNullable:=False)> _
        Public Property tblCountry() As pSS()
            Get
                Return Me.tblCountryField
            End Get
            Set(ByVal value As pSS())
                Me.tblCountryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("pSS", IsNullable:=False)> _
        Public Property tblAmoMethod() As pSS()
            Get
                Return Me.tblAmoMethodField
            End Get
            Set(ByVal value As pSS())
                Me.tblAmoMethodField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("pSS", IsNullable:=False)> _
        Public Property tblPayFrequ() As pSS()
            Get
                Return Me.tblPayFrequField
            End Get
            Set(ByVal value As pSS())
                Me.tblPayFrequField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("pSS", IsNullable:=False)> _
        Public Property tblCltType() As pSS()
            Get
                Return Me.tblCltTypeField
            End Get
            Set(ByVal value As pSS())
                Me.tblCltTypeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("pSS", IsNullable:=False)> _
        Public Property tblCltLocation() As pSS()
            Get
                Return Me.tblCltLocationField
            End Get
            Set(ByVal value As pSS())
                Me.tblCltLocationField = value
            End Set
        End Property

        ''' <summary>
        ''' Items in this table are written as pSD children, to match the pSD array type. Changing
        ''' one without the other breaks reading.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("pSD", IsNullable:=False)> _
        Public Property tblBankIR() As pSD()
            Get
                Return Me.tblBankIRField
            End Get
            Set(ByVal value As pSD())
                Me.tblBankIRField = value
            End Set
        End Property

        ''' <summary>
        ''' The serializer writes properties in the order they are declared, so this table comes out
        ''' last. Moving the declaration moves its element in the written XML.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("pSS", IsNullable:=False)> _
        Public Property tblLoanIntBasis() As pSS()
            Get
                Return Me.tblLoanIntBasisField
            End Get
            Set(ByVal value As pSS())
                Me.tblLoanIntBasisField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Run settings, each held in a wrapper value (TyStr, TyInt or TyDate) instead of a bare .NET
    ''' type. Every property becomes one element named after the property. The class does not
    ''' enforce that any setting is present or that numbers are in range.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataPara

        ''' <summary>
        ''' Every text setting shares the TyStr wrapper, so anything that converts or validates
        ''' these values does so through that type rather than here.
        ''' </summary>
        Private transactionNameField As TyStr

        Private timeStampField As TyStr

        Private modelVersionField As TyStr

        Private pCMModelChoiceField As TyStr

        ''' <summary>
        ''' Typed TyInt, unlike the text settings. Any range check, for example requiring a positive
        ''' count, is left to the consumer.
        ''' </summary>
        Private numTrialsField As TyInt

        ''' <summary>
        ''' The only date-typed setting in the class.
        ''' </summary>
        Private evalDateCDOField As TyDate

        Private numThreadsField As TyInt

        Private analysisModeField As TyStr

        Private showDefaultTimingField As TyStr

        Private loadCorrelationField As TyStr

        Private loadSimParaField As TyStr

        Private pathResiEMEAField As TyStr

        Private resiEMEAVersionField As TyStr

        ''' <summary>
        ''' Element names in this class are Pascal case, such as TransactionName, unlike the
        ''' lower-case tbl names in IODataMapping. Incoming XML must match each casing exactly,
        ''' because XmlSerializer matches element names case-sensitively.
        ''' </summary>
        Public Property TransactionName() As TyStr
            Get
                Return Me.transactionNameField
            End Get
            Set(ByVal value As TyStr)
                Me.transactionNameField = value
            End Set
        End Property

        Public Property TimeStamp() As TyStr
            Get
                Return Me.timeStampField
            End Get
            Set(ByVal value As TyStr)
                Me.timeStampField = value
            End Set
        End Property

        Public Property ModelVersion() As TyStr
            Get
                Return Me.modelVersionField
            End Get
            Set(ByVal value As TyStr)
                Me.modelVersionField = value
            End Set
        End Property

        Public Property PCMModelChoice() As TyStr
            Get
                Return Me.pCMModelChoiceField
            End Get
            Set(ByVal value As TyStr)
                Me.pCMModelChoiceField = value
            End Set
        End Property

        ''' <summary>
        ''' Stored without any bound. A zero or negative value passes through unchanged to whatever
        ''' reads it.
        ''' </summary>
        Public Property NumTrials() As TyInt
            Get
                Return Me.numTrialsField
            End Get
            Set(ByVal value As TyInt)
                Me.numTrialsField = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as an EvalDateCDO element, and that spelling must match incoming documents
        ''' exactly.
        ''' </summary>
        Public Property EvalDateCDO() As TyDate
            Get
                Return Me.evalDateCDOField
            End Get
            Set(ByVal value As TyDate)
                Me.evalDateCDOField = value
            End Set
        End Property

        ''' <summary>
        ''' Like NumTrials, this is an unchecked TyInt. Any limit on the value is applied elsewhere.
        ''' </summary>
        Public Property NumThreads() As TyInt
            Get
                Return Me.numThreadsField
            End Get
            Set(ByVal value As TyInt)
                Me.numThreadsField = value
            End Set
        End Property

        ''' <summary>
        ''' Held as text, so the set of accepted values is not fixed by this class. Any string in a
        ''' TyStr reaches the consumer as it is.
        ''' </summary>
        Public Property AnalysisMode() As TyStr
            Get
                Return Me.analysisModeField
            End Get
            Set(ByVal value As TyStr)
                Me.analysisModeField = value
            End Set
        End Property

        ''' <summary>
        ''' Also held as text rather than as a Boolean. How its content is interpreted is up to the
        ''' reader of this object.
        ''' </summary>
        Public Property ShowDefaultTiming() As TyStr
            Get
                Return Me.showDefaultTimingField
            End Get
            Set(ByVal value As TyStr)
                Me.showDefaultTimingField = value
            End Set
        End Property

        Public Property LoadCorrelation() As TyStr
            Get
                Return Me.loadCorrelationField
            End Get
            Set(ByVal value As TyStr)
                Me.loadCorrelationField = value
            End Set
        End Property

        Public Property LoadSimPara() As TyStr
            Get
                Return Me.loadSimParaField
            End Get
            Set(ByVal value As TyStr)
                Me.loadSimParaField = value
            End Set
        End Property

        ''' <summary>
        ''' This setting and ResiEMEAVersion below are two independent properties. Nothing here
        ''' keeps them consistent with each other.
        ''' </summary>
        Public Property PathResiEMEA() As TyStr
            Get
                Return Me.pathResiEMEAField
            End Get
            Set(ByVal value As TyStr)
                Me.pathResiEMEAField = value
            End Set
        End Property

        Public Property ResiEMEAVersion() As TyStr
            Get
                Return Me.resiEMEAVersionField
            End Get
            Set(ByVal value As TyStr)
                Me.resiEMEAVersionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Four parameter blocks of the same type, TyICS, one per portfolio segment. Code can treat
    ''' them the same way, but each is a separate element named after its property.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataParaICS

        ''' <summary>
        ''' Each segment block is a separate reference. Setting one segment leaves the other three
        ''' as they were.
        ''' </summary>
        Private corpICSParaField As TyICS

        Private absICSParaField As TyICS

        Private corpSMEICSParaField As TyICS

        Private pFICSParaField As TyICS

        ''' <summary>
        ''' Serialized as a CorpICSPara element. The segment property order here (Corp, Abs,
        ''' CorpSME, PF) fixes their element order on write.
        ''' </summary>
        Public Property CorpICSPara() As TyICS
            Get
                Return Me.corpICSParaField
            End Get
            Set(ByVal value As TyICS)
                Me.corpICSParaField = value
            End Set
        End Property

        Public Property AbsICSPara() As TyICS
            Get
                Return Me.absICSParaField
            End Get
            Set(ByVal value As TyICS)
                Me.absICSParaField = value
            End Set
        End Property

        Public Property CorpSMEICSPara() As TyICS
            Get
                Return Me.corpSMEICSParaField
            End Get
            Set(ByVal value As TyICS)
                Me.corpSMEICSParaField = value
            End Set
        End Property

        Public Property PFICSPara() As TyICS
            Get
                Return Me.pFICSParaField
            End Get
            Set(ByVal value As TyICS)
                Me.pFICSParaField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Correlation tables, each an array of CEL written as a wrapper element named after the
    ''' property with one CEL child per entry. The tables run from global and emerging-market bases
    ''' through region and country down to segment-specific sector tables.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataCorrel

        ''' <summary>
        ''' As with the mapping tables, Nothing drops the CTblGlobBase element on write, while an
        ''' empty array writes it empty.
        ''' </summary>
        Private cTblGlobBaseField() As CEL

        Private cTblEMBaseField() As CEL

        Private cTblRegionField() As CEL

        Private cTblCountryField() As CEL

        Private cTblCorpIndSectorField() As CEL

        Private cTblCorpIndustryField() As CEL

        Private cTblCorpLocalIndustryField() As CEL


        ''' <summary>
        ''' The ABS tables come in a sector and sub-sector pair, then local sector, local sub-sector
        ''' and local sub-sector vintage. These are five independent arrays with no link between
        ''' their lengths.
        ''' </summary>
        Private cTblABSSectorField() As CEL
        Private cTblABSSubSectorField() As CEL

        Private cTblABSLocalSectorField() As CEL
        Private cTblABSLocalSubSectorField() As CEL
        Private cTblABSLocalSubSectorVintageField() As CEL

        ''' <summary>
        ''' The only table here for the PF segment.
        ''' </summary>
        Private cTblPFRegionLocalField() As CEL

        ''' <summary>
        ''' Every table in this class uses the same CEL item name and nullability. A new table added
        ''' in the same pattern needs the same attribute to serialize alike.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblGlobBase() As CEL()
            Get
                Return Me.cTblGlobBaseField
            End Get
            Set(ByVal value As CEL())
                Me.cTblGlobBaseField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblEMBase() As CEL()
            Get
                Return Me.cTblEMBaseField
            End Get
            Set(ByVal value As CEL())
                Me.cTblEMBaseField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblRegion() As CEL()
            Get
                Return Me.cTblRegionField
            End Get
            Set(ByVal value As CEL())
                Me.cTblRegionField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblCountry() As CEL()
            Get
                Return Me.cTblCountryField
            End Get
            Set(ByVal value As CEL())
                Me.cTblCountryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblCorpIndSector() As CEL()
            Get
                Return Me.cTblCorpIndSectorField
            End Get
            Set(ByVal value As CEL())
                Me.cTblCorpIndSectorField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblCorpIndustry() As CEL()
            Get
                Return Me.cTblCorpIndustryField
            End Get
            Set(ByVal value As CEL())
                Me.cTblCorpIndustryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblCorpLocalIndustry() As CEL()
            Get
                Return Me.cTblCorpLocalIndustryField
            End Get
            Set(ByVal value As CEL())
                Me.cTblCorpLocalIndustryField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblABSSector() As CEL()
            Get
                Return Me.cTblABSSectorField
            End Get
            Set(ByVal value As CEL())
                Me.cTblABSSectorField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblABSSubSector() As CEL()
            Get
                Return Me.cTblABSSubSectorField
            End Get
            Set(ByVal value As CEL())
                Me.cTblABSSubSectorField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblABSLocalSector() As CEL()
            Get
                Return Me.cTblABSLocalSectorField
            End Get
            Set(ByVal value As CEL())
                Me.cTblABSLocalSectorField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblABSLocalSubSector() As CEL()
            Get
                Return Me.cTblABSLocalSubSectorField
            End Get
            Set(ByVal value As CEL())
                Me.cTblABSLocalSubSectorField = value
            End Set
        End Property

        ''' <summary>
        ''' The declaration order here (after CTblABSLocalSubSector) fixes where this element
        ''' appears in written XML.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblABSLocalSubSectorVintage() As CEL()
            Get
                Return Me.cTblABSLocalSubSectorVintageField
            End Get
            Set(ByVal value As CEL())
                Me.cTblABSLocalSubSectorVintageField = value
            End Set
        End Property


        ''' <summary>
        ''' Declared last, so the CTblPFRegionLocal element is written after every ABS table.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("CEL", IsNullable:=False)> _
        Public Property CTblPFRegionLocal() As CEL()
            Get
                Return Me.cTblPFRegionLocalField
            End Get
            Set(ByVal value As CEL())
                Me.cTblPFRegionLocalField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Output risk results, made of repeated RatScenOut entries followed by one Notional value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataOutRiskMeasures

        ''' <summary>
        ''' An empty array and Nothing produce the same XML, with no RatScenOut elements at all. The
        ''' two cases cannot be told apart once written.
        ''' </summary>
        Private ratScenOutField() As RatScenOut

        Private notionalField As TyDec

        ''' <summary>
        ''' XmlElementAttribute, unlike the XmlArrayItem used elsewhere, writes the entries with no
        ''' wrapper element. For example, three entries become three sibling RatScenOut elements
        ''' directly inside the parent, followed by a Notional element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("RatScenOut")> _
        Public Property RatScenOut() As RatScenOut()
            Get
                Return Me.ratScenOutField
            End Get
            Set(ByVal value As RatScenOut())
                Me.ratScenOutField = value
            End Set
        End Property

        ''' <summary>
        ''' Written after the RatScenOut entries because it is declared after them.
        ''' </summary>
        Public Property Notional() As TyDec
            Get
                Return Me.notionalField
            End Get
            Set(ByVal value As TyDec)
                Me.notionalField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same members and XML layout as IODataOutRiskMeasures. Because they are separate classes, an
    ''' instance of one cannot be assigned where the other is expected, and data has to be copied
    ''' member by member.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataForeclosedOutRiskMeasures

        ''' <summary>
        ''' Unwrapped RatScenOut entries, as in IODataOutRiskMeasures. Empty and Nothing both write
        ''' no elements.
        ''' </summary>
        Private ratScenOutField() As RatScenOut

        Private notionalField As TyDec

        <System.Xml.Serialization.XmlElementAttribute("RatScenOut")> _
        Public Property RatScenOut() As RatScenOut()
            Get
                Return Me.ratScenOutField
            End Get
            Set(ByVal value As RatScenOut())
                Me.ratScenOutField = value
            End Set
        End Property

        Public Property Notional() As TyDec
            Get
                Return Me.notionalField
            End Get
            Set(ByVal value As TyDec)
                Me.notionalField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One PtflProps value for each of five portfolio views: all, Corp, CorpSME, ABS and PF. These
    ''' are five independent references, so filling one segment does not fill the others.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataOutPortfolioProps

        ''' <summary>
        ''' PtflAll is held apart from the segment values. Nothing here derives it from, or checks
        ''' it against, the Corp, CorpSME, ABS and PF values.
        ''' </summary>
        Private ptflAllField As PtflProps

        Private ptflCorpField As PtflProps

        Private ptflCorpSMEField As PtflProps

        Private ptflABSField As PtflProps

        Private ptflPFField As PtflProps

        Public Property PtflAll() As PtflProps
            Get
                Return Me.ptflAllField
            End Get
            Set(ByVal value As PtflProps)
                Me.ptflAllField = value
            End Set
        End Property

        Public Property PtflCorp() As PtflProps
            Get
                Return Me.ptflCorpField
            End Get
            Set(ByVal value As PtflProps)
                Me.ptflCorpField = value
            End Set
        End Property

        Public Property PtflCorpSME() As PtflProps
            Get
                Return Me.ptflCorpSMEField
            End Get
            Set(ByVal value As PtflProps)
                Me.ptflCorpSMEField = value
            End Set
        End Property

        Public Property PtflABS() As PtflProps
            Get
                Return Me.ptflABSField
            End Get
            Set(ByVal value As PtflProps)
                Me.ptflABSField = value
            End Set
        End Property

        Public Property PtflPF() As PtflProps
            Get
                Return Me.ptflPFField
            End Get
            Set(ByVal value As PtflProps)
                Me.ptflPFField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Points to a separate statistics class per segment, because each segment carries a different
    ''' set of distributions. PtflAll and PtflCorp differ, for example, in whether PDDist or the
    ''' rate distributions are present.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataOutPortfolioStats

        ''' <summary>
        ''' Each segment gets its own class rather than one shared type, so a distribution that
        ''' exists only for Corp cannot be set on PtflAll.
        ''' </summary>
        Private ptflAllField As IODataOutPortfolioStatsPtflAll

        Private ptflCorpField As IODataOutPortfolioStatsPtflCorp

        Private ptflCorpSMEField As IODataOutPortfolioStatsPtflCorpSME

        Private ptflABSField As IODataOutPortfolioStatsPtflABS

        Private ptflPFField As IODataOutPortfolioStatsPtflPF

        ''' <summary>
        ''' Nothing leaves out the PtflAll element. Readers must test for Nothing before reaching
        ''' into a segment's distributions.
        ''' </summary>
        Public Property PtflAll() As IODataOutPortfolioStatsPtflAll
            Get
                Return Me.ptflAllField
            End Get
            Set(ByVal value As IODataOutPortfolioStatsPtflAll)
                Me.ptflAllField = value
            End Set
        End Property

        Public Property PtflCorp() As IODataOutPortfolioStatsPtflCorp
            Get
                Return Me.ptflCorpField
            End Get
            Set(ByVal value As IODataOutPortfolioStatsPtflCorp)
                Me.ptflCorpField = value
            End Set
        End Property

        Public Property PtflCorpSME() As IODataOutPortfolioStatsPtflCorpSME
            Get
                Return Me.ptflCorpSMEField
            End Get
            Set(ByVal value As IODataOutPortfolioStatsPtflCorpSME)
                Me.ptflCorpSMEField = value
            End Set
        End Property

        Public Property PtflABS() As IODataOutPortfolioStatsPtflABS
            Get
                Return Me.ptflABSField
            End Get
            Set(ByVal value As IODataOutPortfolioStatsPtflABS)
                Me.ptflABSField = value
            End Set
        End Property

        Public Property PtflPF() As IODataOutPortfolioStatsPtflPF
            Get
                Return Me.ptflPFField
            End Get
            Set(ByVal value As IODataOutPortfolioStatsPtflPF)
                Me.ptflPFField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Distributions for the whole portfolio, each an array of SISPair written under a wrapper
    ''' element named after the property. Unlike the Corp and ABS classes, it has PDDist and has no
    ''' rate or margin distributions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataOutPortfolioStatsPtflAll

        ''' <summary>
        ''' Every distribution here is an independent array. The class does not require entries to
        ''' sum to any total or keep keys unique, so duplicate s values pass through.
        ''' </summary>
        Private countryDistribField() As SISPair

        Private subSectorDistField() As SISPair

        Private wALDistField() As SISPair

        Private baseRRDistField() As SISPair

        Private amoDistField() As SISPair

        Private topOblgListField() As SISPair

        ''' <summary>
        ''' Declared before ratDistField, so PDDist is written before RatDist. The Corp class has no
        ''' PDDist at all.
        ''' </summary>
        Private pDDistField() As SISPair

        Private ratDistField() As SISPair

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property CountryDistrib() As SISPair()
            Get
                Return Me.countryDistribField
            End Get
            Set(ByVal value As SISPair())
                Me.countryDistribField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property SubSectorDist() As SISPair()
            Get
                Return Me.subSectorDistField
            End Get
            Set(ByVal value As SISPair())
                Me.subSectorDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WALDist() As SISPair()
            Get
                Return Me.wALDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wALDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property BaseRRDist() As SISPair()
            Get
                Return Me.baseRRDistField
            End Get
            Set(ByVal value As SISPair())
                Me.baseRRDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property AmoDist() As SISPair()
            Get
                Return Me.amoDistField
            End Get
            Set(ByVal value As SISPair())
                Me.amoDistField = value
            End Set
        End Property

        ''' <summary>
        ''' Typed SISPair like the distributions, so any meaning of the entries' order or ranking is
        ''' set by the code that fills this list.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property TopOblgList() As SISPair()
            Get
                Return Me.topOblgListField
            End Get
            Set(ByVal value As SISPair())
                Me.topOblgListField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property PDDist() As SISPair()
            Get
                Return Me.pDDistField
            End Get
            Set(ByVal value As SISPair())
                Me.pDDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property RatDist() As SISPair()
            Get
                Return Me.ratDistField
            End Get
            Set(ByVal value As SISPair())
                Me.ratDistField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One keyed decimal entry used as the item of every SISPair distribution. Its three properties
    ''' are written as XML attributes, not child elements. XmlRoot lets a SISPair also be serialized
    ''' on its own as a root element with no namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class SISPair

        ''' <summary>
        ''' A Nothing string attribute is left out of the XML, and a missing attribute reads back as
        ''' Nothing. Code that reads s must therefore allow for Nothing.
        ''' </summary>
        Private sField As String

        ''' <summary>
        ''' Independent of s, so an entry may carry s without ss or the reverse.
        ''' </summary>
        Private ssField As String

        ''' <summary>
        ''' Decimal is a value type, so v is always written and reads back as 0 when the attribute
        ''' is missing. A zero therefore cannot be told apart from an absent value.
        ''' </summary>
        Private vField As Decimal

        ''' <summary>
        ''' The attribute is named s, from the property name. For example, s set to "A", ss left as
        ''' Nothing and v set to 0.25 is written as a SISPair element with s="A" v="0.25" and no ss
        ''' attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property s() As String
            Get
                Return Me.sField
            End Get
            Set(ByVal value As String)
                Me.sField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property ss() As String
            Get
                Return Me.ssField
            End Get
            Set(ByVal value As String)
                Me.ssField = value
            End Set
        End Property

        ''' <summary>
        ''' Formatted with invariant culture by the serializer, so 0.25 is always written as 0.25
        ''' whatever the machine's locale.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property v() As Decimal
            Get
                Return Me.vField
            End Get
            Set(ByVal value As Decimal)
                Me.vField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Corporate-segment distributions. It adds rating-by-country-sector, recovery timing and fixed
    ''' and floating rate and margin distributions to the common set. It has no PDDist.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataOutPortfolioStatsPtflCorp

        Private countryDistribField() As SISPair

        Private subSectorDistField() As SISPair

        Private wALDistField() As SISPair

        Private baseRRDistField() As SISPair

        Private amoDistField() As SISPair

        Private topOblgListField() As SISPair

        Private ratDistField() As SISPair

        ''' <summary>
        ''' The property name RatingyContrySectorDist is also the element name, so incoming XML must
        ''' use exactly this spelling to fill it.
        ''' </summary>
        Private ratingyContrySectorDistField() As SISPair

        Private recoveryTimingDistField() As SISPair

        ''' <summary>
        ''' The four rate distributions (floating and fixed amount percentage, then floating and
        ''' fixed margin) are separate arrays. Nothing links their lengths or keys.
        ''' </summary>
        Private wAFloatingRateAmntPrctDistField() As SISPair

        Private wAFixedRateAmntPrctDistField() As SISPair

        Private wAFloatingRateMarginDistField() As SISPair

        Private wAFixedRateMarginDistField() As SISPair

        ''' <summary>
        ''' The only distribution in this class whose entries are IDDItem rather than SISPair. It
        ''' must be read and written differently from the others.
        ''' </summary>
        Private wAAssetFloorDistField() As IDDItem

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property CountryDistrib() As SISPair()
            Get
                Return Me.countryDistribField
            End Get
            Set(ByVal value As SISPair())
                Me.countryDistribField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property SubSectorDist() As SISPair()
            Get
                Return Me.subSectorDistField
            End Get
            Set(ByVal value As SISPair())
                Me.subSectorDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WALDist() As SISPair()
            Get
                Return Me.wALDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wALDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property BaseRRDist() As SISPair()
            Get
                Return Me.baseRRDistField
            End Get
            Set(ByVal value As SISPair())
                Me.baseRRDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property AmoDist() As SISPair()
            Get
                Return Me.amoDistField
            End Get
            Set(ByVal value As SISPair())
                Me.amoDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property TopOblgList() As SISPair()
            Get
                Return Me.topOblgListField
            End Get
            Set(ByVal value As SISPair())
                Me.topOblgListField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property RatDist() As SISPair()
            Get
                Return Me.ratDistField
            End Get
            Set(ByVal value As SISPair())
                Me.ratDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property RatingyContrySectorDist() As SISPair()
            Get
                Return Me.ratingyContrySectorDistField
            End Get
            Set(ByVal value As SISPair())
                Me.ratingyContrySectorDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property RecoveryTimingDist() As SISPair()
            Get
                Return Me.recoveryTimingDistField
            End Get
            Set(ByVal value As SISPair())
                Me.recoveryTimingDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WAFloatingRateAmntPrctDist() As SISPair()
            Get
                Return Me.wAFloatingRateAmntPrctDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wAFloatingRateAmntPrctDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WAFixedRateAmntPrctDist() As SISPair()
            Get
                Return Me.wAFixedRateAmntPrctDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wAFixedRateAmntPrctDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WAFloatingRateMarginDist() As SISPair()
            Get
                Return Me.wAFloatingRateMarginDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wAFloatingRateMarginDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WAFixedRateMarginDist() As SISPair()
            Get
                Return Me.wAFixedRateMarginDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wAFixedRateMarginDistField = value
            End Set
        End Property

        ''' <summary>
        ''' IDDItem is the item element name here. It must match the IDDItem type of the array, as
        ''' the SISPair properties do for theirs.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("IDDItem", IsNullable:=False)> _
        Public Property WAAssetFloorDist() As IDDItem()
            Get
                Return Me.wAAssetFloorDistField
            End Get
            Set(ByVal value As IDDItem())
                Me.wAAssetFloorDistField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' SME corporate distributions. This class has PDDist and WAPDIndustryDist but no RatDist, and
    ''' it adds a nested block of interest-rate buckets. Its margin and amount properties are
    ''' declared fixed before floating, the reverse of the Corp class, so their elements come out in
    ''' that order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataOutPortfolioStatsPtflCorpSME

        Private countryDistribField() As SISPair

        Private subSectorDistField() As SISPair

        Private wALDistField() As SISPair

        Private baseRRDistField() As SISPair

        ''' <summary>
        ''' Present here and in PtflAll but not in PtflCorp or PtflABS. Shared code that walks
        ''' segments must not assume every segment has PD data.
        ''' </summary>
        Private pDDistField() As SISPair

        ''' <summary>
        ''' A separate array from PDDist. The class does not tie one to the other.
        ''' </summary>
        Private wAPDIndustryDistField() As SISPair

        Private amoDistField() As SISPair

        Private topOblgListField() As SISPair

        ''' <summary>
        ''' Fixed is declared before floating here, so WAFixedRateMarginDist is written before
        ''' WAFloatingRateMarginDist. PtflCorp writes them the other way round.
        ''' </summary>
        Private wAFixedRateMarginDistField() As SISPair

        Private wAFloatingRateMarginDistField() As SISPair

        Private wAFixedRateAmntPrctDistField() As SISPair

        Private wAFloatingRateAmntPrctDistField() As SISPair

        ''' <summary>
        ''' One nested object rather than an array. When it is Nothing, the whole
        ''' CFI_OutPortfolioIRBuckets element is left out.
        ''' </summary>
        Private cFI_OutPortfolioIRBucketsField As IODataOutPortfolioStatsPtflCorpSMECFI_OutPortfolioIRBuckets

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property CountryDistrib() As SISPair()
            Get
                Return Me.countryDistribField
            End Get
            Set(ByVal value As SISPair())
                Me.countryDistribField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property SubSectorDist() As SISPair()
            Get
                Return Me.subSectorDistField
            End Get
            Set(ByVal value As SISPair())
                Me.subSectorDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WALDist() As SISPair()
            Get
                Return Me.wALDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wALDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property BaseRRDist() As SISPair()
            Get
                Return Me.baseRRDistField
            End Get
            Set(ByVal value As SISPair())
                Me.baseRRDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property PDDist() As SISPair()
            Get
                Return Me.pDDistField
            End Get
            Set(ByVal value As SISPair())
                Me.pDDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WAPDIndustryDist() As SISPair()
            Get
                Return Me.wAPDIndustryDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wAPDIndustryDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property AmoDist() As SISPair()
            Get
                Return Me.amoDistField
            End Get
            Set(ByVal value As SISPair())
                Me.amoDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property TopOblgList() As SISPair()
            Get
                Return Me.topOblgListField
            End Get
            Set(ByVal value As SISPair())
                Me.topOblgListField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WAFixedRateMarginDist() As SISPair()
            Get
                Return Me.wAFixedRateMarginDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wAFixedRateMarginDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WAFloatingRateMarginDist() As SISPair()
            Get
                Return Me.wAFloatingRateMarginDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wAFloatingRateMarginDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WAFixedRateAmntPrctDist() As SISPair()
            Get
                Return Me.wAFixedRateAmntPrctDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wAFixedRateAmntPrctDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WAFloatingRateAmntPrctDist() As SISPair()
            Get
                Return Me.wAFloatingRateAmntPrctDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wAFloatingRateAmntPrctDistField = value
            End Set
        End Property

        ''' <summary>
        ''' With no XmlArrayItem attribute, this is written as a single child element whose own
        ''' children are the two bucket arrays.
        ''' </summary>
        Public Property CFI_OutPortfolioIRBuckets() As IODataOutPortfolioStatsPtflCorpSMECFI_OutPortfolioIRBuckets
            Get
                Return Me.cFI_OutPortfolioIRBucketsField
            End Get
            Set(ByVal value As IODataOutPortfolioStatsPtflCorpSMECFI_OutPortfolioIRBuckets)
                Me.cFI_OutPortfolioIRBucketsField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the SME interest-rate buckets as two IDDItem arrays, floating first, then fixed.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataOutPortfolioStatsPtflCorpSMECFI_OutPortfolioIRBuckets

        ''' <summary>
        ''' The floating and fixed arrays are independent, so one may be filled while the other is
        ''' Nothing or a different length.
        ''' </summary>
        Private cFI_FloatingBucketsField() As IDDItem

        Private cFI_FixedBucketsField() As IDDItem

        <System.Xml.Serialization.XmlArrayItemAttribute("IDDItem", IsNullable:=False)> _
        Public Property CFI_FloatingBuckets() As IDDItem()
            Get
                Return Me.cFI_FloatingBucketsField
            End Get
            Set(ByVal value As IDDItem())
                Me.cFI_FloatingBucketsField = value
            End Set
        End Property

        ''' <summary>
        ''' Declared second, so CFI_FixedBuckets is written after CFI_FloatingBuckets.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("IDDItem", IsNullable:=False)> _
        Public Property CFI_FixedBuckets() As IDDItem()
            Get
                Return Me.cFI_FixedBucketsField
            End Get
            Set(ByVal value As IDDItem())
                Me.cFI_FixedBucketsField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' ABS-segment distributions. These are the common SISPair set plus RatingyContrySectorDist,
    ''' with no PD or rate distributions. RatDist comes third here rather than last, which changes
    ''' the element order compared with PtflAll.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class IODataOutPortfolioStatsPtflABS

        Private countryDistribField() As SISPair

        Private subSectorDistField() As SISPair

        ''' <summary>
        ''' Declared before WALDist, so RatDist is written ahead of WALDist in this segment only.
        ''' </summary>
        Private ratDistField() As SISPair

        Private wALDistField() As SISPair

        Private baseRRDistField() As SISPair

        ''' <summary>
        ''' Uses the same element name and spelling as in PtflCorp. Code reading both segments can
        ''' share logic for it.
        ''' </summary>
        Private ratingyContrySectorDistField() As SISPair

        Private amoDistField() As SISPair

        Private topOblgListField() As SISPair

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property CountryDistrib() As SISPair()
            Get
                Return Me.countryDistribField
            End Get
            Set(ByVal value As SISPair())
                Me.countryDistribField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property SubSectorDist() As SISPair()
            Get
                Return Me.subSectorDistField
            End Get
            Set(ByVal value As SISPair())
                Me.subSectorDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property RatDist() As SISPair()
            Get
                Return Me.ratDistField
            End Get
            Set(ByVal value As SISPair())
                Me.ratDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property WALDist() As SISPair()
            Get
                Return Me.wALDistField
            End Get
            Set(ByVal value As SISPair())
                Me.wALDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property BaseRRDist() As SISPair()
            Get
                Return Me.baseRRDistField
            End Get
            Set(ByVal value As SISPair())
                Me.baseRRDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property RatingyContrySectorDist() As SISPair()
            Get
                Return Me.ratingyContrySectorDistField
            End Get
            Set(ByVal value As SISPair())
                Me.ratingyContrySectorDistField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property AmoDist() As SISPair()
            Get
                Return Me.amoDistField
            End Get
            Set(ByVal value As SISPair())
                Me.amoDistField = value
            End Set
        End Property

        ''' <summary>
        ''' Declared last, so TopOblgList closes the ABS element. As with every array here, Nothing
        ''' drops the element and an empty array writes it empty.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("SISPair", IsNullable:=False)> _
        Public Property TopOblgList() As SISPair()
            Get
                Return Me.topOblgListField
            End Get
            Set(ByVal value As SISPair())
                Me.topOblgListField = value
            End Set
        End Property
    End Class

End Namespace
