' Groups the string keys for the whole-portfolio statistics sheet. It has the sheet name, a
' first/last pair, a Start/End property block, single property keys and Start/End pairs for six
' distribution blocks. The ALL infix separates these keys from the Corp, PF and SME sets, which
' repeat many of the same property suffixes. Every value equals its constant name.
Namespace ExcelResultsKeys
    Public Module PortfolioStats
        Public Const SheetName As String = "Portfolio Stats"

        Public Const OutStatALLFirstCell As String = "OutStatALLFirstCell"
        Public Const OutStatALLLastCell As String = "OutStatALLLastCell"

        'Portfolio Properties
        Public Const OutStatALLPtflPropsStart As String = "OutStatALLPtflPropsStart"
        Public Const OutStatALLPtflPropsEnd As String = "OutStatALLPtflPropsEnd"

        Public Const OutStatALLAssetID As String = "OutStatALLAssetID"
        Public Const OutStatALLNotional As String = "OutStatALLNotional"
        Public Const OutStatALLOneYrPD As String = "OutStatALLOneYrPD"
        Public Const OutStatALLTenYrPD As String = "OutStatALLTenYrPD"
        ''' <summary>
        ''' Unlike the corporate module, this set includes delinquency-level and
        ''' collateral-percentage keys.
        ''' </summary>
        Public Const OutStatALLDelLevel As String = "OutStatALLDelLevel"
        Public Const OutStatALLWALPD As String = "OutStatALLWALPD"
        Public Const OutStatALLCltPct As String = "OutStatALLCltPct"
        Public Const OutStatALLAAARR As String = "OutStatALLAAARR"
        Public Const OutStatALLBaseRR As String = "OutStatALLBaseRR"
        Public Const OutStatALLEL As String = "OutStatALLEL"
        Public Const OutStatALLIndustry As String = "OutStatALLIndustry"
        Public Const OutStatALLCountry As String = "OutStatALLCountry"
        Public Const OutStatALLMaturity As String = "OutStatALLMaturity"
        Public Const OutStatALLWAL As String = "OutStatALLWAL"
        ''' <summary>
        ''' This name and value end in lower-case "ocu", while the other statistics modules spell
        ''' the same suffix OCU.
        ''' </summary>
        Public Const OutStatALLocu As String = "OutStatALLocu"

        'Summary Statistics Distribution
        Public Const OutStatALLWALDistStart As String = "OutStatALLWALDistStart"
        Public Const OutStatALLWALDistEnd As String = "OutStatALLWALDistEnd"
        ''' <summary>
        ''' This single issuer key sits among the distribution pairs rather than with the property
        ''' keys, and it has no End partner.
        ''' </summary>
        Public Const OutStatALLIssuerID As String = "OutStatALLIssuerID"
        Public Const OutStatALLCountryDistStart As String = "OutStatALLCountryDistStart"
        Public Const OutStatALLCountryDistEnd As String = "OutStatALLCountryDistEnd"

        Public Const OutStatALLIndustryDistStart As String = "OutStatALLIndustryDistStart"
        Public Const OutStatALLIndustryDistEnd As String = "OutStatALLIndustryDistEnd"
        Public Const OutStatALLBaseRRDistStart As String = "OutStatALLBaseRRDistStart"
        Public Const OutStatALLBaseRRDistEnd As String = "OutStatALLBaseRRDistEnd"
        Public Const OutStatALLPDDistStart As String = "OutStatALLPDDistStart"
        Public Const OutStatALLPDDistEnd As String = "OutStatALLPDDistEnd"
        Public Const OutStatALLAmoDistStart As String = "OutStatALLAmoDistStart"
        Public Const OutStatALLAmoDistEnd As String = "OutStatALLAmoDistEnd"

    End Module
End Namespace
