' Key strings for the Corporate Parameters sheet: a correlation Start/End block, ICS stress and
' selection settings, and Start/End blocks for GlobalBase, EmergingMarketBase, Region, Country,
' IndustrySector, Industry and LocalIndustry.
Namespace ExcelParametersKeys
    Public Module Corporate
        Public Const SheetName = "Corporate Parameters"

        Public Const CorrelationStart = "CorporateCorrelationStart"
        Public Const CorrelationEnd = "CorporateCorrelationEnd"

        ''' <summary>
        ''' The ICS members map to strings starting with OCU, so searching the keys for ICS finds
        ''' nothing. Each setting has a Corp variant and an SME variant, and both are kept in this
        ''' module.
        ''' </summary>
        Public Const ICSRatingStressCorp = "OCURatingStressCorp"
        Public Const ICSCorrelStressCorp = "OCUCorrelStressCorp"
        Public Const ICSRRStressCorp = "OCURRStressCorp"

        Public Const ICSMinNumIssuersCorp = "OCUMinNumIssuersCorp"

        Public Const ICSIssSizeThresCorp = "OCUIssSizeThresCorp"
        Public Const ICSSelectionBasisCorp = "OCUSelectionBasisCorp"
        Public Const ICSAggNtlThresholdCorp = "OCUAggNtlThresholdCorp"

        Public Const ICSRatingStressSME = "OCURatingStressSME"
        Public Const ICSCorrelStressSME = "OCUCorrelStressSME"
        Public Const ICSRRStressSME = "OCURRStressSME"

        Public Const ICSMinNumIssuersSME = "OCUMinNumIssuersSME"

        Public Const ICSIssSizeThresSME = "OCUIssSizeThresSME"
        Public Const ICSSelectionBasisSME = "OCUSelectionBasisSME"
        Public Const ICSAggNtlThresholdSME = "OCUAggNtlThresholdSME"

        Public Const GlobalBaseStart = "GlobalBaseCorpStart"
        Public Const GlobalBaseEnd = "GlobalBaseCorpEnd"
        Public Const EmergingMarketBaseStart = "EmergingMarketBaseCorpStart"
        Public Const EmergingMarketBaseEnd = "EmergingMarketBaseCorpEnd"

        Public Const RegionStart = "RegionCorpStart"
        Public Const RegionEnd = "RegionCorpEnd"
        Public Const CountryStart = "CountryCorpStart"
        Public Const CountryEnd = "CountryCorpEnd"

        ''' <summary>
        ''' Unlike the region and country keys above, the industry keys have no Corp in their
        ''' strings.
        ''' </summary>
        Public Const IndustrySectorStart = "IndustrySectorStart"
        Public Const IndustrySectorEnd = "IndustrySectorEnd"
        Public Const IndustryStart = "IndustryStart"
        Public Const IndustryEnd = "IndustryEnd"

        Public Const LocalIndustryStart = "LocalIndustryStart"
        Public Const LocalIndustryEnd = "LocalIndustryEnd"
    End Module
End Namespace
