' Key strings for the ABS Stats sheet; every value except SheetName equals its member name.
' FirstCell and LastCell bound the content, and a PtflProps Start/End pair bounds one block.
' Single keys follow for fields such as IDs, notional, ratings, PDs, recovery and maturity, and
' Start/End pairs bound the country, sector, WAL, RR, rating and amortisation distributions.
Namespace ExcelResultsKeys
    Public Module ABSStats
        Public Const SheetName = "ABS Stats"

        ''' <summary>
        ''' Unlike the asset modules, this sheet is bounded by a last cell rather than a last
        ''' column.
        ''' </summary>
        Public Const OutStatABSFirstCell = "OutStatABSFirstCell"
        Public Const OutStatABSLastCell = "OutStatABSLastCell"

        Public Const OutStatABSPtflPropsStart = "OutStatABSPtflPropsStart"
        Public Const OutStatABSPtflPropsEnd = "OutStatABSPtflPropsEnd"

        ''' <summary>
        ''' The keys from IssuerID to WAL are single keys with no Start/End pairing.
        ''' </summary>
        Public Const OutStatABSIssuerID = "OutStatABSIssuerID"
        Public Const OutStatABSAssetID = "OutStatABSAssetID"
        Public Const OutStatABSNotional = "OutStatABSNotional"
        Public Const OutStatABSRatings = "OutStatABSRatings"
        Public Const OutStatABSOneYrPD = "OutStatABSOneYrPD"
        Public Const OutStatABSTenYrPD = "OutStatABSTenYrPD"
        Public Const OutStatABSWALPD = "OutStatABSWALPD"
        Public Const OutStatABSSeniority = "OutStatABSSeniority"
        Public Const OutStatABSAAARR = "OutStatABSAAARR"
        Public Const OutStatABSBaseRR = "OutStatABSBaseRR"
        Public Const OutStatABSEL = "OutStatABSEL"
        Public Const OutStatABSSector = "OutStatABSSector"
        Public Const OutStatABSCountry = "OutStatABSCountry"
        Public Const OutStatABSMaturity = "OutStatABSMaturity"
        Public Const OutStatABSWAL = "OutStatABSWAL"

        Public Const OutStatABSCountryDistStart = "OutStatABSCountryDistStart"
        Public Const OutStatABSCountryDistEnd = "OutStatABSCountryDistEnd"

        Public Const OutStatABSSectorDistStart = "OutStatABSSectorDistStart"
        Public Const OutStatABSSectorDistEnd = "OutStatABSSectorDistEnd"

        Public Const OutStatABSWALDistStart = "OutStatABSWALDistStart"
        Public Const OutStatABSWALDistEnd = "OutStatABSWALDistEnd"

        Public Const OutStatABSRRDistStart = "OutStatABSRRDistStart"
        Public Const OutStatABSRRDistEnd = "OutStatABSRRDistEnd"

        Public Const OutStatABSRatingDistStart = "OutStatABSRatingDistStart"
        Public Const OutStatABSRatingDistEnd = "OutStatABSRatingDistEnd"

        Public Const OutStatABSSectorCountryRatingDistStart = "OutStatABSSectorCountryRatingDistStart"

        Public Const OutStatABSAmoDistStart = "OutStatABSAmoDistStart"
        Public Const OutStatABSAmoDistEnd = "OutStatABSAmoDistEnd"

    End Module
End Namespace
