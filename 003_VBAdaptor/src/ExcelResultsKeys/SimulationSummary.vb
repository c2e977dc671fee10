Namespace ExcelResultsKeys
    Public Module SimulationSummary
        ''' <summary>
        ''' The value contains spaces, so it is a worksheet title rather than a workbook defined
        ''' name, since Excel defined names cannot contain spaces.
        ''' </summary>
        Public Const SheetName As String = "Simulation Summary"

        ''' <summary>
        ''' The values match the identifiers character for character, so renaming one of these
        ''' constants also means renaming the workbook name it is looked up by.
        ''' </summary>
        Public Const SimSummaryFirstCell As String = "SimSummaryFirstCell"
        Public Const SimSummaryLastCell As String = "SimSummaryLastCell"

        ''' <summary>
        ''' Each Start key here has a matching End key, and the pair only works together, so rename
        ''' or remove both at once.
        ''' </summary>
        Public Const Notes_RatingStart As String = "Notes_RatingStart"
        Public Const Notes_RatingEnd As String = "Notes_RatingEnd"
        ''' <summary>
        ''' The foreclosed pair puts an underscore before Ratings, while Notes_RatingStart runs
        ''' Rating and Start together; both spellings are exact workbook names.
        ''' </summary>
        Public Const Foreclosed_Ratings_Start As String = "Foreclosed_Ratings_Start"
        Public Const Foreclosed_Ratings_End As String = "Foreclosed_Ratings_End"

        ''' <summary>
        ''' This pair breaks the usual pattern, because the first key has no Start suffix and only
        ''' the closing key carries End.
        ''' </summary>
        Public Const DefaultTimingDist As String = "DefaultTimingDist"
        Public Const DefaultTimingDistEnd As String = "DefaultTimingDistEnd"

        ''' <summary>
        ''' These values carry a SimSum prefix that the identifiers lack, and the workbook names
        ''' must match the values.
        ''' </summary>
        Public Const ResiEMEAversion As String = "SimSumResiEMEAversion"
        Public Const PCMversion As String = "SimSumPCMversion"
        Public Const TimeStamp As String = "SimSumTimeStamp"

        ''' <summary>
        ''' The two notional keys carry the SimSum prefix in both identifier and value, unlike the
        ''' version keys above, where only the value has it.
        ''' </summary>
        Public Const CFI_CPRAss_BaseCase As String = "CFI_CPRAss_BaseCase"
        Public Const CFI_CPRAss_StressedCase As String = "CFI_CPRAss_StressedCase"
        Public Const CFI_WAGrtr12m_Deli As String = "CFI_WAGrtr12m_Deli"
        Public Const CFI_Foreclosed As String = "CFI_Foreclosed"
        Public Const SimSumPerformingNotional As String = "SimSumPerformingNotional"
        Public Const SimSumForeclosedNotional As String = "SimSumForeclosedNotional"

        ''' <summary>
        ''' It pairs with WAC_Comp_Prepay below, whose value is spelt differently from its
        ''' identifier.
        ''' </summary>
        Public Const WAC_Comp_Defaults As String = "WAC_Comp_Defaults"
        ''' <summary>
        ''' The value ends in Prepayments, not Prepay.
        ''' </summary>
        Public Const WAC_Comp_Prepay As String = "WAC_Comp_Prepayments"

        '' Structured finance
        Public Const CFI_CureRate As String = "CFI_CureRate"
        Public Const CFI_CRTiers As String = "CFI_CRTiers"
        Public Const CFI_InputRDR As String = "CFI_InputRDR"
        Public Const CFI_InputRRR As String = "CFI_InputRRR"

        'start 
        Public Const CFI_DelinquencyMultiplesStart As String = "CFI_DelinquencyMultiplesStart"
        ''' <summary>
        ''' The surrounding start comment marks only this pair; the End key must stay beside its
        ''' Start counterpart in value as well as place.
        ''' </summary>
        Public Const CFI_DelinquencyMultiplesEnd As String = "CFI_DelinquencyMultiplesEnd"

        ''' <summary>
        ''' Each DTV stress level has a rate key and a separate Months key, and the two stressed
        ''' levels also have YearOneHC keys; the DTVStart and DTVEnd pair is a further set of names
        ''' apart from these.
        ''' </summary>
        Public Const CFI_CuredRDR As String = "CFI_CuredRDR"
        Public Const CFI_DTV_Base As String = "CFI_DTV_Base"
        Public Const CFI_DTV_BaseMonths As String = "CFI_DTV_BaseMonths"
        Public Const CFI_DTV_Stress1 As String = "CFI_DTV_Stress1"
        Public Const CFI_DTV_Stress1Months As String = "CFI_DTV_Stress1Months"
        Public Const CFI_DTV_Stress2 As String = "CFI_DTV_Stress2"
        Public Const CFI_DTV_Stress2Months As String = "CFI_DTV_Stress2Months"
        Public Const CFI_DTVStart As String = "CFI_DTVStart"
        Public Const CFI_DTVEnd As String = "CFI_DTVEnd"
        Public Const CFI_DTVYearOneHC_Stress1 As String = "CFI_DTVYearOneHC_Stress1"
        Public Const CFI_DTVYearOneHC_Stress2 As String = "CFI_DTVYearOneHC_Stress2"

        ''' <summary>
        ''' The single name and the Start/End pair share a stem but are three distinct workbook
        ''' names.
        ''' </summary>
        Public Const CFI_HighPrepayments As String = "CFI_HighPrepayments"
        Public Const CFI_HighPrepaymentsStart As String = "CFI_HighPrepaymentsStart"
        Public Const CFI_HighPrepaymentsEnd As String = "CFI_HighPrepaymentsEnd"

        ''' <summary>
        ''' The low side has only the Start and End pair and no single name to match
        ''' CFI_HighPrepayments.
        ''' </summary>
        Public Const CFI_LowPrepaymentsStart As String = "CFI_LowPrepaymentsStart"
        Public Const CFI_LowPrepaymentsEnd As String = "CFI_LowPrepaymentsEnd"
        ''' <summary>
        ''' The values drop the underscore before Multiples that the identifiers have.
        ''' </summary>
        Public Const CFI_Prepayments_MultiplesStart As String = "CFI_PrepaymentsMultiplesStart"
        Public Const CFI_Prepayments_MultiplesEnd As String = "CFI_PrepaymentsMultiplesEnd"

        ''' <summary>
        ''' CFI_Time_To_Recovery keeps underscores between words, while the RecLag, ForRecLag and
        ''' RecVector pairs after it run words together.
        ''' </summary>
        Public Const CFI_Time_To_Recovery As String = "CFI_Time_To_Recovery"
        Public Const CFI_RecLagStart As String = "CFI_RecLagStart"
        Public Const CFI_RecLagEnd As String = "CFI_RecLagEnd"
        Public Const CFI_ForRecLagStart As String = "CFI_ForRecLagStart"
        Public Const CFI_ForRecLagEnd As String = "CFI_ForRecLagEnd"
        Public Const CFI_RecVectorStart As String = "CFI_RecVectorStart"
        Public Const CFI_RecVectorEnd As String = "CFI_RecVectorEnd"

    End Module
End Namespace
