' String keys for locations on the sheet titled ABS Portfolio, each value except SheetName
' prefixed ABS, so none can equal a key from the Corporate, SME or PF modules, which reuse many of
' the same member names. FirstCell and LastColumn bound the table, Start/End pairs bound
' multi-cell blocks for asset-specific recovery rates and amortisation, and the members ending in
' Out are grouped after the rest.
Namespace ExcelAssetKeys
    Public Module wksAbs
        ''' <summary>
        ''' Unlike the other members, this value is a sheet title with spaces, not a prefixed key.
        ''' </summary>
        Public Const SheetName = "ABS Portfolio"
        Public Const FirstCell = "ABSFirstCell"
        Public Const LastColumn = "ABSLastColumn"

        Public Const AssetName = "ABSAssetName"
        Public Const AssetId = "ABSAssetId"
        Public Const IssuerName = "ABSIssuerName"
        Public Const IssuerId = "ABSIssuerId"
        Public Const MasterNotional = "ABSMasterNotional"
        Public Const CurrentBalDate = "ABSCurrentBalDate"
        Public Const Maturity = "ABSMaturity"

        Public Const GallemexRating = "ABSGallemexRating"
        Public Const GallemexRatingStatus = "ABSGallemexRatingStatus"
        Public Const AlternativeRating1 = "ABSAlternativeRating1"
        Public Const AlternativeRatingStatus1 = "ABSAlternativeRatingStatus1"
        Public Const AlternativeRating2 = "ABSAlternativeRating2"
        Public Const AlternativeRatingStatus2 = "ABSAlternativeRatingStatus2"
        Public Const DPMultiplier = "ABSDPMultiplier"
        Public Const Country = "ABSCountry"
        Public Const Seniority = "ABSSeniority"



        Public Const RRMultiplier = "ABSRRMultiplier"
        ''' <summary>
        ''' AssetSpecificRRStart pairs with AssetSpecificRREnd; AmortisationScheduleStart sits
        ''' between them only in declaration order, which does not affect any value.
        ''' </summary>
        Public Const AssetSpecificRRStart = "ABSAssetSpecificRRStart"
        Public Const AmortisationScheduleStart = "ABSAmortisationScheduleStart"
        Public Const AssetSpecificRREnd = "ABSAssetSpecificRREnd"
        Public Const AmortisationStart = "ABSAmortisationStart"
        Public Const AmortisationEnd = "ABSAmortisationEnd"

        ''' <summary>
        ''' From here the member names already carry the ABS prefix, so each of these members equals
        ''' its own string.
        ''' </summary>
        Public Const ABSSubSector = "ABSSubSector"
        Public Const ABSVintage = "ABSVintage"
        Public Const ABSStatic = "ABSStatic"
        Public Const ABSZeroRRRating = "ABSZeroRRRating"
        Public Const ABSTrancheSize = "ABSTrancheSize"

        Public Const FinalRatingStringOut = "ABSFinalRatingStringOut"
        Public Const OneYearPDOut = "ABSOneYearPDOut"
        Public Const WALPDOut = "ABSWALPDOut"
        Public Const AAARROut = "ABSAAARROut"
        Public Const AARROut = "ABSAARROut"
        Public Const ARROut = "ABSARROut"
        Public Const BBBRROut = "ABSBBBRROut"
        Public Const BBRROut = "ABSBBRROut"
        Public Const BRROut = "ABSBRROut"
        ''' <summary>
        ''' Among the four asset modules, only ABS has a ZeroRRRating output key.
        ''' </summary>
        Public Const ABSZeroRRRatingOut = "ABSZeroRRRatingOut"
        Public Const BaseCaseRROut = "ABSBaseCaseRROut"
        Public Const WeightedAverageMaturityOut = "ABSWeightedAverageMaturityOut"
        Public Const DPAdustmentOut = "ABSDPAdustmentOut"
        Public Const ExpectedLoss = "ABSExpectedLoss"
        Public Const OcuSelectionOut = "ABSOcuSelectionOut"
    End Module
End Namespace
