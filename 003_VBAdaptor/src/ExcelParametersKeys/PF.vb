' Key strings for the PF Parameters sheet, following the Corporate parameter module with PF in
' each string, one ICS set rather than two, and an added RegionLocal correlation block.
Namespace ExcelParametersKeys
    Public Module PF
        Public Const SheetName = "PF Parameters"

        Public Const CorrelationStart = "PFCorrelationStart"
        Public Const CorrelationEnd = "PFCorrelationEnd"

        Public Const GlobalBaseStart = "GlobalBasePFStart"
        Public Const GlobalBaseEnd = "GlobalBasePFEnd"
        Public Const EmergingMarketBaseStart = "EmergingMarketBasePFStart"
        Public Const EmergingMarketBaseEnd = "EmergingMarketBasePFEnd"

        Public Const RegionStart = "RegionPFStart"
        Public Const RegionEnd = "RegionPFEnd"
        Public Const CountryStart = "CountryPFStart"
        Public Const CountryEnd = "CountryPFEnd"

        ''' <summary>
        ''' The strings carry a PFCorrelation prefix even though the members are named RegionLocal.
        ''' </summary>
        Public Const RegionLocalStart = "PFCorrelationREgionLocalStart"
        Public Const RegionLocalEnd = "PFCorrelationREgionLocalEnd"

        ''' <summary>
        ''' As in the Corporate module, the ICS members map to OCU strings, here with a PF suffix.
        ''' </summary>
        Public Const ICSRatingStress = "OCURatingStressPF"
        Public Const ICSCorrelStress = "OCUCorrelStressPF"
        Public Const ICSRRStress = "OCURRStressPF"

        Public Const ICSMinNumIssuers = "OCUMinNumIssuersPF"


        Public Const ICSIssSizeThres = "OCUIssSizeThresPF"
        Public Const ICSSelectionBasis = "OCUSelectionBasisPF"
        Public Const ICSAggNtlThreshold = "OCUAggNtlThresholdPF"

    End Module
End Namespace
