' Keys for the Simulation Convergence sheet: an AAA expected-loss Start/End pair and one SD key.
Namespace ExcelResultsKeys
    Public Module ConvergenceDistributions
        Public Const SheetName = "Simulation Convergence"

        Public Const out_AAAExpLoss = "out_AAAExpLoss"
        Public Const out_AAAExpLossEnd = "out_AAAExpLossEnd"

        Public Const out_AAA_SD = "out_AAA_SD"
    End Module
End Namespace
