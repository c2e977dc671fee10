Namespace ExcelStaticDataKeys
    Public Module SimulationParameters
        ''' <summary>
        ''' Every other value starts with SimParam even where the identifier does not, so a workbook
        ''' name is matched by the value.
        ''' </summary>
        Public Const SheetName As String = "Simulation Parameters"
        Public Const FirstCell As String = "SimParamFirstCell"
        Public Const LastCell As String = "SimParamLastCell"

        Public Const PortfolioName As String = "SimParamPortfolioName"
        Public Const EvaluationDate As String = "SimParamEvaluationDate"

        ''' <summary>
        ''' The identifier lacks the Of that NumberOfThreads has, and the value follows the
        ''' identifier's spelling, so keep it exact when matching workbook names.
        ''' </summary>
        Public Const NumberSimulations As String = "SimParamNumberSimulations"
        Public Const NumberOfThreads As String = "SimParamNumberOfThreads"

        Public Const DealMode As String = "SimParamDealMode"

        Public Const LoadCorrelations As String = "SimParamLoadCorrelations"
        Public Const LoadSimParams As String = "SimParamLoadSimParams"

        Public Const ShowPortfolioDefaultTiming As String = "SimParamShowPortfolioDefaultTiming"

        ''' <summary>
        ''' The values reuse the LoadSimParams stem, so they differ from the identifiers
        ''' MainParametersStart and MainParametersEnd. Search the workbook by value.
        ''' </summary>
        Public Const MainParametersStart As String = "SimParamLoadSimParamsStart"
        Public Const MainParametersEnd As String = "SimParamLoadSimParamsEnd"
    End Module
End Namespace
