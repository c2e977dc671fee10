Namespace ExcelParametersKeys
    ''' <summary>
    ''' Unlike Corporate, the ICS members here have no class suffix; only their values end in ABS.
    ''' </summary>
    Public Module Abs
        ''' <summary>
        ''' The sheet name is the only value in this module that contains spaces; every other value
        ''' is a single token.
        ''' </summary>
        Public Const SheetName = "ABS Parameters"

        ''' <summary>
        ''' Start and End keys come in pairs, and each End value is its Start value with Start
        ''' replaced by End, so renaming one side of a pair means renaming its partner as well.
        ''' </summary>
        Public Const CorrelationStart = "ABSCorrelationStart"
        Public Const CorrelationEnd = "ABSCorrelationEnd"

        ''' <summary>
        ''' These values put ABS just before Start or End, whereas the correlation pair puts it
        ''' first and the constant names leave it out, so search by value rather than by constant
        ''' name.
        ''' </summary>
        Public Const GlobalBaseStart = "GlobalBaseABSStart"
        Public Const GlobalBaseEnd = "GlobalBaseABSEnd"
        Public Const EmergingMarketBaseStart = "EmergingMarketBaseABSStart"
        Public Const EmergingMarketBaseEnd = "EmergingMarketBaseABSEnd"

        ''' <summary>
        ''' The region and country pairs place ABS the same way as the two base pairs above.
        ''' </summary>
        Public Const RegionStart = "RegionABSStart"
        Public Const RegionEnd = "RegionABSEnd"
        Public Const CountryStart = "CountryABSStart"
        Public Const CountryEnd = "CountryABSEnd"


        ''' <summary>
        ''' Sector tables run from global to local, then local sub-sector, then local sub-sector by
        ''' vintage.
        ''' </summary>
        Public Const ABSGlobSectorStart = "ABSGlobSectorStart"
        ''' <summary>
        ''' From here through ABSLocSubSectorVintEnd, each constant's name is identical to its
        ''' value, unlike the pairs above.
        ''' </summary>
        Public Const ABSGlobSectorEnd = "ABSGlobSectorEnd"
        Public Const ABSGlobSubSectorStart = "ABSGlobSubSectorStart"
        Public Const ABSGlobSubSectorEnd = "ABSGlobSubSectorEnd"
        Public Const ABSLocSectorStart = "ABSLocSectorStart"
        Public Const ABSLocSectorEnd = "ABSLocSectorEnd"
        Public Const ABSLocSubSectorStart = "ABSLocSubSectorStart"
        Public Const ABSLocSubSectorEnd = "ABSLocSubSectorEnd"
        Public Const ABSLocSubSectorVintStart = "ABSLocSubSectorVintStart"
        Public Const ABSLocSubSectorVintEnd = "ABSLocSubSectorVintEnd"


        ''' <summary>
        ''' Each of these three stress values starts with OCU and ends with ABS, while its constant
        ''' name uses ICS where the value has OCU.
        ''' </summary>
        Public Const ICSRatingStress = "OCURatingStressABS"
        Public Const ICSCorrelStress = "OCUCorrelStressABS"
        Public Const ICSRRStress = "OCURRStressABS"

        Public Const ICSMinNumIssuers = "OCUMinNumIssuersABS"

        ''' <summary>
        ''' The threshold and selection keys follow the same OCU-prefix, ABS-suffix pattern as the
        ''' stress and issuer-count keys.
        ''' </summary>
        Public Const ICSIssSizeThres = "OCUIssSizeThresABS"
        Public Const ICSSelectionBasis = "OCUSelectionBasisABS"
        Public Const ICSAggNtlThreshold = "OCUAggNtlThresholdABS"

    End Module
End Namespace
