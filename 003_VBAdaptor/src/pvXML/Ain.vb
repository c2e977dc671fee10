' Holds one Ain record as get/set pairs over private fields, so that XmlSerializer can write it as
' an <Ain> element and read it back. No accessor checks, converts or derives a value, so whatever
' a caller or the serializer assigns is stored unchanged. Most values are TyStr, TyDec, TyDate or
' TyInt child elements. Three Pair arrays sit inside wrapper elements, SMECltItem entries repeat
' as bare sibling elements, and Issuer nests a whole Issuer element. IName, IID, OCUS, Country,
' CoIndustry, SMENace, ABSSubsector, ABSStatic and ABSOrigY also exist on Issuer, and nothing in
' either class copies one set into the other.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace pvXML
    ''' <summary>
    ''' Serializable lets runtime serializers copy the private fields by field name, while
    ''' XmlSerializer reads and writes only the public properties. Renaming a field therefore
    ''' affects field-based stored data, and renaming a property changes the XML element name.
    ''' XmlRoot with an empty namespace means a document whose root is this class must be an
    ''' &lt;Ain&gt; element in no namespace; otherwise Deserialize throws because the root element
    ''' is not expected.
    ''' </summary>
    <Serializable()>
    <System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.1")>
    <DebuggerStepThrough()>
    <DesignerCategory("code")>
    <XmlType(AnonymousType:=True)>
    <XmlRoot([Namespace]:="", IsNullable:=False)>
    Public Class Ain
        ''' <summary>
        ''' Each private field backs exactly one public property below. The blank-line groups are
        ''' for reading only and do not decide XML order, which follows the order in which the
        ''' properties are declared.
        ''' </summary>
        Private aTypeField As TyStr
        Private aNameField As TyStr
        Private aIDField As TyStr

        ''' <summary>
        ''' These three share names with Issuer's IName, IID and OCUS. An &lt;Ain&gt; can therefore
        ''' carry these values both at its own level and inside its &lt;Issuer&gt; child, and the
        ''' two may differ.
        ''' </summary>
        Private iNameField As TyStr
        Private iIDField As TyStr
        Private oCUSField As TyStr

        Private parValField As TyDec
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
        Private rRTimeField As TyDec
        Private rREstimateField As TyDec

        Private corpIRBField As TyStr
        Private corpIRFloorField As TyDec
        Private corpIRMField As TyDec
        Private rRASCapField As TyStr

        ''' <summary>
        ''' These are arrays, not lists: the serializer builds a new array on read and assigns it
        ''' through the setter. When the wrapper element is absent the field stays Nothing, so
        ''' callers must handle Nothing as well as an empty array.
        ''' </summary>
        Private rRASpField() As Pair
        Private aoSchField() As Pair
        Private coCDOField() As Pair

        Private seniorityField As TyStr
        Private coIndustryField As TyStr
        Private coMIRRatField As TyStr

        Private coCERField As TyStr
        Private coCEOAField As TyStr

        Private aBSSubsectorField As TyStr
        Private aBSTrancheSizeField As TyDec
        Private aBSStaticField As TyStr
        Private aBSOrigYField As TyInt
        Private aBSZeroRatField As TyStr
        
        Private sMENaceField As TyStr
        Private sMERatTypeField As TyStr
        Private sMEPDOneYField As TyDec
        Private sMEBankIRField As TyStr
        Private sMEAmProfField As TyStr
        Private sMEDelField As TyInt
        Private sMEDeldField As TyInt
        Private sMEAmMField As TyStr
        Private sMEIRBField As TyStr
        Private sMEIRField As TyDec
        Private sMEIRMField As TyDec
        Private cBalDateField As TyDate
        Private sMEAmFField As TyStr
        Private pFEASDField As TyDec
        ''' <summary>
        ''' Unlike the Pair arrays, this array is written without a wrapper element, so its items
        ''' appear directly among &lt;Ain&gt;'s other children.
        ''' </summary>
        Private sMECltItemField() As SMECltItem
        Private issuerField As Issuer

        ''' <summary>
        ''' Properties without XML attributes become child elements named exactly after the
        ''' property, and the serializer writes them in declaration order. Moving a property
        ''' therefore moves its element in the output and can break a reader that expects the
        ''' current sequence.
        ''' </summary>
        Public Property AType() As TyStr
            Get
                Return aTypeField
            End Get
            Set(ByVal value As TyStr)
                aTypeField = value
            End Set
        End Property
        Public Property AName() As TyStr
            Get
                Return aNameField
            End Get
            Set(ByVal value As TyStr)
                aNameField = value
            End Set
        End Property
        Public Property AID() As TyStr
            Get
                Return aIDField
            End Get
            Set(ByVal value As TyStr)
                aIDField = value
            End Set
        End Property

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
        Public Property OCUS() As TyStr
            Get
                Return oCUSField
            End Get
            Set(ByVal value As TyStr)
                oCUSField = value
            End Set
        End Property

        ''' <summary>
        ''' ParVal and MatDate are the first values that are not TyStr. Their text form in the XML
        ''' is decided by TyDec and TyDate, not by anything in this class.
        ''' </summary>
        Public Property ParVal() As TyDec
            Get
                Return parValField
            End Get
            Set(ByVal value As TyDec)
                parValField = value
            End Set
        End Property
        Public Property MatDate() As TyDate
            Get
                Return matDateField
            End Get
            Set(ByVal value As TyDate)
                matDateField = value
            End Set
        End Property

        ''' <summary>
        ''' FRat through MStatus come in pairs: FRat with FStatus, SPRat with SPStatus, MRat with
        ''' MStatus. Each is an independent element, and nothing ties a status to its partner.
        ''' </summary>
        Public Property FRat() As TyStr
            Get
                Return fRatField
            End Get
            Set(ByVal value As TyStr)
                fRatField = value
            End Set
        End Property
        Public Property FStatus() As TyStr
            Get
                Return fStatusField
            End Get
            Set(ByVal value As TyStr)
                fStatusField = value
            End Set
        End Property
        Public Property SPRat() As TyStr
            Get
                Return sPRatField
            End Get
            Set(ByVal value As TyStr)
                sPRatField = value
            End Set
        End Property
        Public Property SPStatus() As TyStr
            Get
                Return sPStatusField
            End Get
            Set(ByVal value As TyStr)
                sPStatusField = value
            End Set
        End Property
        Public Property MRat() As TyStr
            Get
                Return mRatField
            End Get
            Set(ByVal value As TyStr)
                mRatField = value
            End Set
        End Property
        Public Property MStatus() As TyStr
            Get
                Return mStatusField
            End Get
            Set(ByVal value As TyStr)
                mStatusField = value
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
        Public Property PDMlt() As TyDec
            Get
                Return pDMltField
            End Get
            Set(ByVal value As TyDec)
                pDMltField = value
            End Set
        End Property

        ''' <summary>
        ''' The four RR TyDec values are written in the declared order RRMlt, RRFixed, RRTime,
        ''' RREstimate, with no relation enforced among them.
        ''' </summary>
        Public Property RRMlt() As TyDec
            Get
                Return rRMltField
            End Get
            Set(ByVal value As TyDec)
                rRMltField = value
            End Set
        End Property
        
        Public Property RRFixed() As TyDec
            Get
                Return rRFixedField
            End Get
            Set(ByVal value As TyDec)
                rRFixedField = value
            End Set
        End Property
        Public Property RRTime() As TyDec
            Get
                Return rRTimeField
            End Get
            Set(ByVal value As TyDec)
                rRTimeField = value
            End Set
        End Property

        Public Property RREstimate() As TyDec
            Get
                Return rREstimateField
            End Get
            Set(ByVal value As TyDec)
                rREstimateField = value
            End Set
        End Property
        Public Property CorpIRB() As TyStr
            Get
                Return corpIRBField
            End Get
            Set(ByVal value As TyStr)
                corpIRBField = value
            End Set
        End Property
        Public Property CorpIRFloor() As TyDec
            Get
                Return corpIRFloorField
            End Get
            Set(ByVal value As TyDec)
                corpIRFloorField = value
            End Set
        End Property
        Public Property CorpIRM() As TyDec
            Get
                Return corpIRMField
            End Get
            Set(ByVal value As TyDec)
                corpIRMField = value
            End Set
        End Property
        Public Property RRASCap() As TyStr
            Get
                Return rRASCapField
            End Get
            Set(ByVal value As TyStr)
                rRASCapField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlArrayItem makes RRASp a wrapper element with one &lt;Pair&gt; child per entry.
        ''' Because IsNullable is False, a Nothing entry is skipped rather than written as xsi:nil.
        ''' Example: an array of three Pairs whose middle entry is Nothing is written as
        ''' &lt;RRASp&gt; holding two &lt;Pair&gt; elements and reads back as a two-element array,
        ''' so positions can shift.
        ''' </summary>
        <XmlArrayItem("Pair", IsNullable:=False)> _
        Public Property RRASp() As Pair()
            Get
                Return rRASpField
            End Get
            Set(ByVal value As Pair())
                rRASpField = value
            End Set
        End Property
        ''' <summary>
        ''' AoSch follows the same wrapper and Nothing-entry rules as RRASp, under its own
        ''' &lt;AoSch&gt; element.
        ''' </summary>
        <XmlArrayItem("Pair", IsNullable:=False)> _
        Public Property AoSch() As Pair()
            Get
                Return aoSchField
            End Get
            Set(ByVal value As Pair())
                aoSchField = value
            End Set
        End Property

        Public Property Seniority() As TyStr
            Get
                Return seniorityField
            End Get
            Set(ByVal value As TyStr)
                seniorityField = value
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
        Public Property CoMIRRat() As TyStr
            Get
                Return coMIRRatField
            End Get
            Set(ByVal value As TyStr)
                coMIRRatField = value
            End Set
        End Property
        Public Property CoCER() As TyStr
            Get
                Return coCERField
            End Get
            Set(ByVal value As TyStr)
                coCERField = value
            End Set
        End Property
        Public Property CoCEOA() As TyStr
            Get
                Return coCEOAField
            End Get
            Set(ByVal value As TyStr)
                coCEOAField = value
            End Set
        End Property
        ''' <summary>
        ''' CoCDO's field is declared beside the other Pair fields, but its element is written here,
        ''' after CoCEOA, because output order follows the property declarations.
        ''' </summary>
        <XmlArrayItem("Pair", IsNullable:=False)> _
        Public Property CoCDO() As Pair()
            Get
                Return coCDOField
            End Get
            Set(ByVal value As Pair())
                coCDOField = value
            End Set
        End Property
        ''' <summary>
        ''' ABSSubsector, ABSStatic and ABSOrigY repeat on Issuer, while ABSTrancheSize and
        ''' ABSZeroRat exist only on Ain.
        ''' </summary>
        Public Property ABSSubsector() As TyStr
            Get
                Return aBSSubsectorField
            End Get
            Set(ByVal value As TyStr)
                aBSSubsectorField = value
            End Set
        End Property
        Public Property ABSTrancheSize() As TyDec
            Get
                Return aBSTrancheSizeField
            End Get
            Set(ByVal value As TyDec)
                aBSTrancheSizeField = value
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
        Public Property ABSZeroRat() As TyStr
            Get
                Return aBSZeroRatField
            End Get
            Set(ByVal value As TyStr)
                aBSZeroRatField = value
            End Set
        End Property

        ''' <summary>
        ''' The SME block runs from SMENace to PFEASD, with CBalDate placed among its properties.
        ''' That placement fixes where &lt;CBalDate&gt; appears in the written element sequence.
        ''' </summary>
        Public Property SMENace() As TyStr
            Get
                Return sMENaceField
            End Get
            Set(ByVal value As TyStr)
                sMENaceField = value
            End Set
        End Property
        Public Property SMERatType() As TyStr
            Get
                Return sMERatTypeField
            End Get
            Set(ByVal value As TyStr)
                sMERatTypeField = value
            End Set
        End Property
        Public Property SMEPDOneY() As TyDec
            Get
                Return sMEPDOneYField
            End Get
            Set(ByVal value As TyDec)
                sMEPDOneYField = value
            End Set
        End Property
        Public Property SMEBankIR() As TyStr
            Get
                Return sMEBankIRField
            End Get
            Set(ByVal value As TyStr)
                sMEBankIRField = value
            End Set
        End Property
        Public Property SMEAmProf() As TyStr
            Get
                Return sMEAmProfField
            End Get
            Set(ByVal value As TyStr)
                sMEAmProfField = value
            End Set
        End Property
        ''' <summary>
        ''' SMEDel and SMEDeld differ by one letter but are separate TyInt elements. Mixing them up
        ''' compiles and serializes without any error.
        ''' </summary>
        Public Property SMEDel() As TyInt
            Get
                Return sMEDelField
            End Get
            Set(ByVal value As TyInt)
                sMEDelField = value
            End Set
        End Property
        Public Property SMEDeld() As TyInt
            Get
                Return sMEDeldField
            End Get
            Set(ByVal value As TyInt)
                sMEDeldField = value
            End Set
        End Property
        Public Property SMEAmM() As TyStr
            Get
                Return sMEAmMField
            End Get
            Set(ByVal value As TyStr)
                sMEAmMField = value
            End Set
        End Property

        Public Property SMEIRB() As TyStr
            Get
                Return sMEIRBField
            End Get
            Set(ByVal value As TyStr)
                sMEIRBField = value
            End Set
        End Property
        Public Property SMEIR() As TyDec
            Get
                Return sMEIRField
            End Get
            Set(ByVal value As TyDec)
                sMEIRField = value
            End Set
        End Property
        Public Property SMEIRM() As TyDec
            Get
                Return sMEIRMField
            End Get
            Set(ByVal value As TyDec)
                sMEIRMField = value
            End Set
        End Property
        Public Property CBalDate() As TyDate
            Get
                Return cBalDateField
            End Get
            Set(ByVal value As TyDate)
                cBalDateField = value
            End Set
        End Property

        Public Property SMEAmF() As TyStr
            Get
                Return sMEAmFField
            End Get
            Set(ByVal value As TyStr)
                sMEAmFField = value
            End Set
        End Property
        Public Property PFEASD() As TyDec
            Get
                Return pFEASDField
            End Get
            Set(ByVal value As TyDec)
                pFEASDField = value
            End Set
        End Property
        ''' <summary>
        ''' XmlElement with a name on an array removes the wrapper. Each entry is written as its own
        ''' &lt;SMECltItem&gt; element directly inside &lt;Ain&gt;, and on read every such sibling
        ''' is gathered into this array. Example: three items give three consecutive
        ''' &lt;SMECltItem&gt; children, while a Nothing array writes no element at all. The
        ''' property shares its name with its element type, which Visual Basic allows.
        ''' </summary>
        <XmlElement("SMECltItem")> _
        Public Property SMECltItem() As SMECltItem()
            Get
                Return Me.sMECltItemField
            End Get
            Set(ByVal value As SMECltItem())
                Me.sMECltItemField = value
            End Set
        End Property

        ''' <summary>
        ''' Issuer is written as an &lt;Issuer&gt; child element named after this property, and
        ''' Issuer's own XmlRoot setting plays no part here. A Nothing value leaves the element out.
        ''' </summary>
        Public Property Issuer() As Issuer
            Get
                Return issuerField
            End Get
            Set(ByVal value As Issuer)
                issuerField = value
            End Set
        End Property
    End Class

End Namespace
