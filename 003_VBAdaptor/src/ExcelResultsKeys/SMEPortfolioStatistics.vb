' Groups the string keys for the SME statistics sheet, which is the largest set here. It has the
' sheet name, first/last and property-block pairs, a WAIR pair, single property keys, and
' Start/End pairs for country, industry, WAL, recovery, PD, industry-weighted PD and amortisation
' distributions. It also has two bucket pairs for floating and fixed. A separate run of
' SummaryStat keys marks only ends. Most values equal their constant names; the chart key differs
' in the case of its first letter.
Namespace ExcelResultsKeys
    Public Module SMEPortfolioStatistics
        Public Const SheetName As String = "Corp SME Stats"


        Public Const OutStatSMEFirstCell As String = "OutStatSMEFirstCell"
        Public Const OutStatSMELastCell As String = "OutStatSMELastCell"

        'Portfolio Properties
        Public Const OutStatSMEPtflPropsStart As String = "OutStatSMEPtflPropsStart"
        Public Const OutStatSMEPtflPropsEnd As String = "OutStatSMEPtflPropsEnd"

        'Statistics
        Public Const OutStatSMEWAIRStart As String = "OutStatSMEWAIRStart"
        Public Const OutStatSMEWAIREnd As String = "OutStatSMEWAIREnd"
        ''' <summary>
        ''' This list-end key has no Start partner. It is kept apart from the WAIR pair above it.
        ''' </summary>
        Public Const OutStatSMEListEnd As String = "OutStatSMEListEnd"
        ''' <summary>
        ''' These single property keys parallel the whole-portfolio module's set, with the SME infix
        ''' in place of ALL.
        ''' </summary>
        Public Const OutStatSMEAssetID As String = "OutStatSMEAssetID"
        Public Const OutStatSMENotional As String = "OutStatSMENotional"
        Public Const OutStatSMEOneYrPD As String = "OutStatSMEOneYrPD"
        Public Const OutStatSMETenYrPD As String = "OutStatSMETenYrPD"
        Public Const OutStatSMEDelLevel As String = "OutStatSMEDelLevel"
        Public Const OutStatSMEWALPD As String = "OutStatSMEWALPD"
        Public Const OutStatSMECltPct As String = "OutStatSMECltPct"
        Public Const OutStatSMEAAARR As String = "OutStatSMEAAARR"
        Public Const OutStatSMEBaseRR As String = "OutStatSMEBaseRR"
        Public Const OutStatSMEEL As String = "OutStatSMEEL"
        Public Const OutStatSMEIndustry As String = "OutStatSMEIndustry"
        Public Const OutStatSMECountry As String = "OutStatSMECountry"
        Public Const OutStatSMEMaturity As String = "OutStatSMEMaturity"
        Public Const OutStatSMEWAL As String = "OutStatSMEWAL"
        Public Const OutStatSMEocu As String = "OutStatSMEocu"

        'Smarrt summary
        Public Const OutStatSMEIssuerID As String = "OutStatSMEIssuerID"
        Public Const OutStatSMECountryDistStart As String = "OutStatSMECountryDistStart"
        Public Const OutStatSMECountryDistEnd As String = "OutStatSMECountryDistEnd"

        Public Const OutStatSMEIndustryDistStart As String = "OutStatSMEIndustryDistStart"
        Public Const OutStatSMEIndustryDistEnd As String = "OutStatSMEIndustryDistEnd"
        ''' <summary>
        ''' These sixteen keys, from IssuerID through OCU, use the SummaryStat prefix instead of
        ''' OutStatSME. None has a Start partner in this module.
        ''' </summary>
        Public Const SummaryStatIssuerIDEnd As String = "SummaryStatIssuerIDEnd"
        Public Const SummaryStatAssetIDEnd As String = "SummaryStatAssetIDEnd"
        Public Const SummaryStatNotionalEnd As String = "SummaryStatNotionalEnd"
        Public Const SummaryStatOneYrPDEnd As String = "SummaryStatOneYrPDEnd"
        Public Const SummaryStatTenYrPDEnd As String = "SummaryStatTenYrPDEnd"
        Public Const SummaryStatDeliqMonthEnd As String = "SummaryStatDeliqMonthEnd"
        Public Const SummaryStatWALPDEnd As String = "SummaryStatWALPDEnd"
        Public Const SummaryStatCollateralEnd As String = "SummaryStatCollateralEnd"
        Public Const SummaryStatAAARREnd As String = "SummaryStatAAARREnd"
        Public Const SummaryStatBaseRREnd As String = "SummaryStatBaseRREnd"
        Public Const SummaryStatELEnd As String = "SummaryStatELEnd"
        Public Const SummaryStatIndustryEnd As String = "SummaryStatIndustryEnd"
        Public Const SummaryStatCountryEnd As String = "SummaryStatCountryEnd"
        Public Const SummaryStatMaturityEnd As String = "SummaryStatMaturityEnd"
        Public Const SummaryStatWALifeEnd As String = "SummaryStatWALifeEnd"
        Public Const SummaryStatOCUEnd As String = "SummaryStatOCUEnd"
        Public Const OutStatSMEWALDistStart As String = "OutStatSMEWALDistStart"
        Public Const OutStatSMEWALDistEnd As String = "OutStatSMEWALDistEnd"
        Public Const OutStatSMEBaseRRDistStart As String = "OutStatSMEBaseRRDistStart"
        Public Const OutStatSMEBaseRRDistEnd As String = "OutStatSMEBaseRRDistEnd"
        Public Const OutStatSMEPDDistStart As String = "OutStatSMEPDDistStart"
        Public Const OutStatSMEPDDistEnd As String = "OutStatSMEPDDistEnd"
        ''' <summary>
        ''' This pair has no counterpart in the other statistics modules.
        ''' </summary>
        Public Const OutStatSMEIndustryWAPDDistStart As String = "OutStatSMEIndustryWAPDDistStart"
        Public Const OutStatSMEIndustryWAPDDistEnd As String = "OutStatSMEIndustryWAPDDistEnd"
        Public Const OutStatSMEAmoDistStart As String = "OutStatSMEAmoDistStart"
        Public Const OutStatSMEAmoDistEnd As String = "OutStatSMEAmoDistEnd"
        ''' <summary>
        ''' The value starts with a lower-case s, unlike the constant name. A case-sensitive lookup
        ''' therefore has to use the value exactly as written here.
        ''' </summary>
        Public Const SummaryPortfolioChrt1 As String = "summaryPortfolioChrt1"
        ''' <summary>
        ''' Floating and fixed buckets each get their own Start/End pair. Changing one pair does not
        ''' move the other.
        ''' </summary>
        Public Const OutStatSMEPtflBucketsFloatingStart As String = "OutStatSMEPtflBucketsFloatingStart"
        Public Const OutStatSMEPtflBucketsFloatingEnd As String = "OutStatSMEPtflBucketsFloatingEnd"
        Public Const OutStatSMEPtflBucketsFixedStart As String = "OutStatSMEPtflBucketsFixedStart"
        Public Const OutStatSMEPtflBucketsFixedEnd As String = "OutStatSMEPtflBucketsFixedEnd"

    End Module
End Namespace
