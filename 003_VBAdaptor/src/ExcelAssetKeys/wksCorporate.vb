' Key strings for the Corporate Portfolio sheet, mostly prefixed Corp and sharing member names
' with the other asset modules. Besides the common issuer, rating, recovery and amortisation keys,
' it adds an industry key and inner CDO keys: CorpInnerProperties, three term and attachment keys,
' and a Start/End notional block.
Namespace ExcelAssetKeys
    Public Module wksCorporate
        Public Const SheetName = "Corporate Portfolio"
        Public Const FirstCell = "CorpFirstCell"
        Public Const LastColumn = "CorpLastColumn"

        Public Const AssetName = "CorpAssetName"
        Public Const AssetId = "CorpAssetId"
        Public Const IssuerName = "CorpIssuerName"
        Public Const IssuerId = "CorpIssuerId"
        Public Const MasterNotional = "CorpMasterNotional"
        Public Const CurrentBalDate = "CorpCurrentBalDate"
        Public Const Maturity = "CorpMaturity"

        Public Const GallemexRating = "CorpGallemexRating"
        Public Const GallemexRatingStatus = "CorpGallemexRatingStatus"
        Public Const AlternativeRating1 = "CorpAlternativeRating1"
        Public Const AlternativeRatingStatus1 = "CorpAlternativeRatingStatus1"
        Public Const AlternativeRating2 = "CorpAlternativeRating2"
        Public Const AlternativeRatingStatus2 = "CorpAlternativeRatingStatus2"
        Public Const DPMultiplier = "CorpDPMultiplier"

        Public Const Country = "CorpCountry"
        Public Const Seniority = "CorpSeniority"

        Public Const RRMultiplier = "CorpRRMultiplier"
        ''' <summary>
        ''' RecoveryEstimate and RecoveryTime map to the abbreviated strings CorpRE and CorpRT, so a
        ''' search for the full words will not find them.
        ''' </summary>
        Public Const RecoveryEstimate = "CorpRE"
        Public Const RecoveryTime = "CorpRT"
        ''' <summary>
        ''' These three values start with CORP in capitals, unlike the Corp prefix elsewhere in this
        ''' module, and each member name equals its string.
        ''' </summary>
        Public Const CORPIRBasis = "CORPIRBasis"
        Public Const CORPIRMargin = "CORPIRMargin"
        Public Const CORPIRFloor = "CORPIRFloor"
        Public Const AssetSpecificRRStart = "CorpAssetSpecificRRStart"
        Public Const AssetSpecificRREnd = "CorpAssetSpecificRREnd"
        Public Const AmortisationStart = "CorpAmortisationStart"
        Public Const AmortisationScheduleStart = "CorpAmortisationScheduleStart"
        Public Const AmortisationEnd = "CorpAmortisationEnd"
        Public Const OcuSelection = "CorpOcuSelection"
        ''' <summary>
        ''' CorpMIR is both the member name and the string.
        ''' </summary>
        Public Const CorpMIR = "CorpMIR"

        Public Const Industry = "CorpIndustry"

        Public Const CorpInnerProperties = "CorpInnerProperties"

        ''' <summary>
        ''' These three strings carry no Corp prefix and bear no resemblance to their member names;
        ''' look them up by these exact strings.
        ''' </summary>
        Public Const CorpInnerMaturity = "CDOTerm"
        Public Const CorpInnerAttachmentPoint = "CDOattachpoint"
        Public Const CorpInnerDetachmentPoint = "CDOdetachpoint"

        ''' <summary>
        ''' Start/End pair bounding the inner CDO notional block.
        ''' </summary>
        Public Const CorpInnerCdoNotionalStart = "CorpInnerCdoNotionalStart"
        Public Const CorpInnerCdoNotionalEnd = "CorpInnerCdoNotionalEnd"


        Public Const FinalRatingStringOut = "CorpFinalRatingStringOut"
        Public Const OneYearPDOut = "CorpOneYearPDOut"
        Public Const WALPDOut = "CorpWALPDOut"
        Public Const AAARROut = "CorpAAARROut"
        Public Const AARROut = "CorpAARROut"
        Public Const ARROut = "CorpARROut"
        Public Const BBBRROut = "CorpBBBRROut"
        Public Const BBRROut = "CorpBBRROut"
        Public Const BRROut = "CorpBRROut"
        Public Const BaseCaseRROut = "CorpBaseCaseRROut"
        Public Const WeightedAverageMaturityOut = "CorpWeightedAverageMaturityOut"
        Public Const DPAdustmentOut = "CorpDPAdustmentOut"
        Public Const ExpectedLoss = "CorpExpectedLoss"
        Public Const OcuSelectionOut = "CorpOcuSelectionOut"
    End Module
End Namespace
