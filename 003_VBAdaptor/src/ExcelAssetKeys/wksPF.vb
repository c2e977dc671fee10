' Key strings for the PF Portfolio sheet, every value except SheetName prefixed PF. It follows the
' Corporate module's layout for issuer, rating, recovery, amortisation and output keys, and adds
' an issuer type, a RegionLocal key, an EASD key and three Sov keys.
Namespace ExcelAssetKeys
    Public Module wksPF
        Public Const SheetName = "PF Portfolio"
        Public Const FirstCell = "PFFirstCell"
        Public Const LastColumn = "PFLastColumn"

        Public Const AssetName = "PFAssetName"
        Public Const AssetId = "PFAssetId"
        ''' <summary>
        ''' As in the SME module, this maps to a string ending in IssuerID, whose letter case
        ''' differs from the member's.
        ''' </summary>
        Public Const AssetissuerId = "PFAssetIssuerID"
        Public Const IssuerName = "PFIssuerName"
        Public Const IssuerType = "PFIssuerType"
        Public Const IssuerId = "PFIssuerId"
        Public Const MasterNotional = "PFMasterNotional"
        Public Const CurrentBalDate = "PFCurrentBalDate"
        Public Const Maturity = "PFMaturity"

        Public Const GallemexRating = "PFGallemexRating"
        Public Const GallemexRatingStatus = "PFGallemexRatingStatus"
        Public Const AlternativeRating1 = "PFAlternativeRating1"
        Public Const AlternativeRatingStatus1 = "PFAlternativeRatingStatus1"
        Public Const AlternativeRating2 = "PFAlternativeRating2"
        Public Const AlternativeRatingStatus2 = "PFAlternativeRatingStatus2"
        Public Const DPMultiplier = "PFDPMultiplier"

        Public Const RegionLocal = "PFRegionLocal"
        ''' <summary>
        ''' The member Easd maps to the all-capitals string PFEASD.
        ''' </summary>
        Public Const Easd = "PFEASD"
        Public Const Seniority = "PFSeniority"

        Public Const RRMultiplier = "PFRRMultiplier"
        ''' <summary>
        ''' Start/End pair bounding the asset-specific recovery rate block; the amortisation keys
        ''' below follow the same pattern.
        ''' </summary>
        Public Const AssetSpecificRRStart = "PFAssetSpecificRRStart"
        Public Const AssetSpecificRREnd = "PFAssetSpecificRREnd"
        Public Const AmortisationStart = "PFAmortisationStart"
        Public Const AmortisationScheduleStart = "PFAmortisationScheduleStart"
        Public Const AmortisationEnd = "PFAmortisationEnd"
        Public Const OcuSelection = "PFOcuSelection"

        Public Const FinalRatingStringOut = "PFFinalRatingStringOut"
        Public Const OneYearPDOut = "PFOneYearPDOut"
        Public Const WALPDOut = "PFWALPDOut"
        Public Const AAARROut = "PFAAARROut"
        Public Const AARROut = "PFAARROut"
        Public Const ARROut = "PFARROut"
        Public Const BBBRROut = "PFBBBRROut"
        Public Const BBRROut = "PFBBRROut"
        Public Const BRROut = "PFBRROut"
        Public Const BaseCaseRROut = "PFBaseCaseRROut"
        Public Const WeightedAverageMaturityOut = "PFWeightedAverageMaturityOut"
        Public Const DPAdustmentOut = "PFDPAdustmentOut"
        Public Const ExpectedLoss = "PFExpectedLoss"
        Public Const OcuSelectionOut = "PFOcuSelectionOut"

        ''' <summary>
        ''' The Sov keys pair a value with its status, as the rating keys above do with
        ''' GallemexRating and GallemexRatingStatus.
        ''' </summary>
        Public Const SovName = "PFSovName"
        Public Const SovFRat = "PFSovFRat"
        Public Const SovFRatStatus = "PFSovFRatStatus"

    End Module
End Namespace
