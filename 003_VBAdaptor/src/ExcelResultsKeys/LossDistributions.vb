' Holds the keys for a distribution output sheet: a sheet name, a count key and one Start/End pair
' each for the default amount and four loss series. Names here use lower case with an out_ prefix,
' and each End key appends End to its start key.
Namespace ExcelResultsKeys
    Public Module LossDistributions

        Public Const SheetName As String = "Distribution Outputs"
        Public Const out_number As String = "out_number"
        Public Const out_numberEnd As String = "out_numberEnd"

        Public Const out_DefaultAmount As String = "out_DefaultAmount"
        Public Const out_DefaultAmountEnd As String = "out_DefaultAmountEnd"
        Public Const out_AAALoss As String = "out_AAALoss"
        Public Const out_AAALossEnd As String = "out_AAALossEnd"
        Public Const out_AALoss As String = "out_AALoss"
        Public Const out_AALossEnd As String = "out_AALossEnd"
        Public Const out_ALoss As String = "out_ALoss"
        Public Const out_ALossEnd As String = "out_ALossEnd"
        Public Const out_BaseLoss As String = "out_BaseLoss"
        Public Const out_BaseLossEnd As String = "out_BaseLossEnd"

    End Module
End Namespace
