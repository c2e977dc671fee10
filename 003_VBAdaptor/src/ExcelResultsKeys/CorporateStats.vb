' Groups the string keys for a corporate statistics sheet: one sheet-name constant, a first/last
' pair for the whole area, Start/End pairs for each block, and single keys for individual
' portfolio-property entries. Every value is spelled like its constant name except the WAIR pair,
' whose values use upper-case CORP. These are Const values, which Visual Basic copies into each
' caller at compile time, so a changed string reaches only code that is recompiled.
Namespace ExcelResultsKeys
    Public Module CorporateStats
        ''' <summary>
        ''' The five SheetName values in this namespace all differ, so a caller selects the sheet by
        ''' choosing the module.
        ''' </summary>
        Public Const SheetName As String = "Corp Stats"


        ''' <summary>
        ''' This pair covers the sheet's statistics as a whole, separately from the narrower block
        ''' Start/End pairs below.
        ''' </summary>
        Public Const OutStatCorpFirstCell As String = "OutStatCorpFirstCell"
        Public Const OutStatCorpLastCell As String = "OutStatCorpLastCell"

        'Portfolio Properties
        Public Const OutStatCorpPtflPropsStart As String = "OutStatCorpPtflPropsStart"
        Public Const OutStatCorpPtflPropsEnd As String = "OutStatCorpPtflPropsEnd"
        ''' <summary>
        ''' These keys each name one property and have no End partner, unlike the Start/End block
        ''' keys around them.
        ''' </summary>
        Public Const OutStatCorpIssuerID As String = "OutStatCorpIssuerID"
        Public Const OutStatCorpAssetID As String = "OutStatCorpAssetID"
        Public Const OutStatCorpNotional As String = "OutStatCorpNotional"
        Public Const OutStatCorpFDR As String = "OutStatCorpFDR"
        Public Const OutStatCorpOneYrPD As String = "OutStatCorpOneYrPD"
        Public Const OutStatCorpTenYrPD As String = "OutStatCorpTenYrPD"
        Public Const OutStatCorpWALPD As String = "OutStatCorpWALPD"
        Public Const OutStatCorpSeniority As String = "OutStatCorpSeniority"
        Public Const OutStatCorpAAARR As String = "OutStatCorpAAARR"
        Public Const OutStatCorpBaseRR As String = "OutStatCorpBaseRR"
        Public Const OutStatCorpEL As String = "OutStatCorpEL"
        Public Const OutStatCorpIndustry As String = "OutStatCorpIndustry"
        Public Const OutStatCorpCountry As String = "OutStatCorpCountry"
        Public Const OutStatCorpMaturity As String = "OutStatCorpMaturity"
        Public Const OutStatCorpWAL As String = "OutStatCorpWAL"
        Public Const OutStatCorpOCU As String = "OutStatCorpOCU"

        'Summary Statistics Distribution
        Public Const OutStatCorpCountryDistStart As String = "OutStatCorpCountryDistStart"
        Public Const OutStatCorpCountryDistEnd As String = "OutStatCorpCountryDistEnd"
        Public Const OutStatCorpSectorDistStart As String = "OutStatCorpSectorDistStart"
        Public Const OutStatCorpSectorDistEnd As String = "OutStatCorpSectorDistEnd"
        Public Const OutStatCorpWALDistStart As String = "OutStatCorpWALDistStart"
        Public Const OutStatCorpWALDistEnd As String = "OutStatCorpWALDistEnd"
        Public Const OutStatCorpRRDistStart As String = "OutStatCorpRRDistStart"
        Public Const OutStatCorpRRDistEnd As String = "OutStatCorpRRDistEnd"
        Public Const OutStatCorpRatingDistStart As String = "OutStatCorpRatingDistStart"
        Public Const OutStatCorpRatingDistEnd As String = "OutStatCorpRatingDistEnd"
        ''' <summary>
        ''' This is the only block key in this module without a matching End key.
        ''' </summary>
        Public Const OutStatCorpSectorCountryRatingDistStart As String = "OutStatCorpSectorCountryRatingDistStart"
        Public Const OutStatCorpAmoDistStart As String = "OutStatCorpAmoDistStart"
        Public Const OutStatCorpAmoDistEnd As String = "OutStatCorpAmoDistEnd"

        'Corporate Statistics
        Public Const OutStatCorpWAIRStart As String = "OutStatCORPWAIRStart"
        Public Const OutStatCorpWAIREnd As String = "OutStatCORPWAIREnd"
        Public Const OutStatCorpListEnd As String = "OutStatCorpListEnd"


        Public Const OutStatCorpRecoveryTimeRatingDistStart As String = "OutStatCorpRecoveryTimeRatingDistStart"
        Public Const OutStatCorpRecoveryTimeRatingDistEnd As String = "OutStatCorpRecoveryTimeRatingDistEnd"
    End Module
End Namespace
