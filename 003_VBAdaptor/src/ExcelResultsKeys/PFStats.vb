' Groups the string keys for a PF statistics sheet: the sheet name, a first/last pair for the
' whole area, a Start/End pair for the property block, single property keys and Start/End pairs
' for five distribution blocks. Each value matches its constant name character for character.
' Compared with the corporate module, the set has no ten-year PD, industry or country property
' key, and it adds ratings and location-region keys.
Namespace ExcelResultsKeys
    Public Module PFStats
        Public Const SheetName As String = "PF Stats"

        Public Const OutStatPFFirstCell As String = "OutStatPFFirstCell"
        Public Const OutStatPFLastCell As String = "OutStatPFLastCell"

        'Portfolio Properties
        Public Const OutStatPFPtflPropsStart As String = "OutStatPFPtflPropsStart"
        Public Const OutStatPFPtflPropsEnd As String = "OutStatPFPtflPropsEnd"

        ''' <summary>
        ''' These are single keys with no End partner. Each one names a single property inside the
        ''' property block.
        ''' </summary>
        Public Const OutStatPFIssuerID As String = "OutStatPFIssuerID"
        Public Const OutStatPFAssetID As String = "OutStatPFAssetID"
        Public Const OutStatPFNotional As String = "OutStatPFNotional"
        Public Const OutStatPFSeniority As String = "OutStatPFSeniority"
        Public Const OutStatPFOneYrPD As String = "OutStatPFOneYrPD"
        Public Const OutStatPFWALPD As String = "OutStatPFWALPD"
        Public Const OutStatPFRatings As String = "OutStatPFRatings"
        Public Const OutStatPFAAARR As String = "OutStatPFAAARR"
        Public Const OutStatPFBaseRR As String = "OutStatPFBaseRR"
        Public Const OutStatPFEL As String = "OutStatPFEL"
        Public Const OutStatPFLocRegion As String = "OutStatPFLocRegion"
        Public Const OutStatPFMaturity As String = "OutStatPFMaturity"
        Public Const OutStatPFWAL As String = "OutStatPFWAL"
        Public Const OutStatPFOCU As String = "OutStatPFOCU"

        'Summary Statistics Distribution
        Public Const OutStatPFWALDistStart As String = "OutStatPFWALDistStart"
        ''' <summary>
        ''' This name writes "dist" in lower case, while its Start partner uses "Dist". Visual Basic
        ''' identifiers ignore case, so OutStatPFWALDistEnd also refers to this constant, but the
        ''' string value keeps the lower-case d.
        ''' </summary>
        Public Const OutStatPFWALdistEnd As String = "OutStatPFWALdistEnd"
        Public Const OutStatPFRRDistStart As String = "OutStatPFRRDistStart"
        Public Const OutStatPFRRDistEnd As String = "OutStatPFRRDistEnd"
        Public Const OutStatPFRatingDistStart As String = "OutStatPFRatingDistStart"
        Public Const OutStatPFRatingDistEnd As String = "OutStatPFRatingDistEnd"
        Public Const OutStatPFCountryDistStart As String = "OutStatPFCountryDistStart"
        Public Const OutStatPFCountryDistEnd As String = "OutStatPFCountryDistEnd"
        Public Const OutStatPFAmoDistStart As String = "OutStatPFAmoDistStart"
        Public Const OutStatPFAmoDistEnd As String = "OutStatPFAmoDistEnd"

    End Module
End Namespace
