Namespace ExcelStructuralAnalysis
    ''' <summary>
    ''' Every value carries the SA_ prefix, which keeps it apart from the names used on the other
    ''' sheets.
    ''' </summary>
    Public Module SA
        ''' <summary>
        ''' Unlike the constants below, this value has no SA_ prefix and contains a space, which
        ''' fits a worksheet title rather than a defined name.
        ''' </summary>
        Public Const SheetName As String = "Structural Analysis"

        ''' <summary>
        ''' The first and last cell pair follows the same shape as the first and last cell keys of
        ''' the other sheets, with SA_ in front.
        ''' </summary>
        Public Const SA_StructAnalysisFirstCell As String = "SA_StructAnalysisFirstCell"
        Public Const SA_StructAnalysisLastCell As String = "SA_StructAnalysisLastCell"

        Public Const SA_Notes_RatingStart As String = "SA_Notes_RatingStart"
        Public Const SA_Notes_RatingEnd As String = "SA_Notes_RatingEnd"

        ''' <summary>
        ''' This is the only value with a lower-case word after the prefix; Excel defined names are
        ''' not case-sensitive, so the case matters only to readers.
        ''' </summary>
        Public Const SA_percentile As String = "SA_percentile"
        ''' <summary>
        ''' RDR and RLR appear again below with a _PC suffix, and those are separate workbook names.
        ''' </summary>
        Public Const SA_RDR As String = "SA_RDR"
        Public Const SA_RRR As String = "SA_RRR"
        Public Const SA_RLR As String = "SA_RLR"
        Public Const SA_CureRate As String = "SA_CureRate"
        ''' <summary>
        ''' Several values are spelt differently from their identifiers: WeightedAverageRecoveryLag,
        ''' WAL_Multiplier, Commingling_Loss, Servicer_Default and Total_Balance. Use the value when
        ''' locating the name in the workbook.
        ''' </summary>
        Public Const SA_WARecoveryLag As String = "SA_WeightedAverageRecoveryLag"
        Public Const SA_WAL As String = "SA_WAL"
        Public Const SA_TotalRiskyAssets As String = "SA_TotalRiskyAssets"
        Public Const SA_DefaultedAssetsPCM As String = "SA_DefaultedAssetsPCM"
        Public Const SA_ReserveFund As String = "SA_ReserveFund"
        Public Const SA_WALMultiplier As String = "SA_WAL_Multiplier"
        Public Const SA_SetOffLoss As String = "SA_SetOffLoss"
        Public Const SA_ComminglingLoss As String = "SA_Commingling_Loss"

        ''' <summary>
        ''' The three Assumptions keys after this pair share its stem but are separate names with no
        ''' Start or End of their own.
        ''' </summary>
        Public Const SA_AssumptionsStart As String = "SA_AssumptionsStart"
        Public Const SA_AssumptionsEnd As String = "SA_AssumptionsEnd"

        Public Const SA_AssumptionsIR As String = "SA_AssumptionsIR"
        Public Const SA_AssumptionsCRTiering As String = "SA_AssumptionsCRTiering"
        Public Const SA_AssumptionsTieredCR As String = "SA_AssumptionsTieredCR"
        Public Const SA_ServicerDefault As String = "SA_Servicer_Default"
        Public Const SA_RDR_PC As String = "SA_RDR_PC"
        Public Const SA_RLR_PC As String = "SA_RLR_PC"
        ''' <summary>
        ''' This pair puts an underscore before Start and End, as do the TSAR, CDRRSDD, ONPSRDR and
        ''' CRNSNERPB pairs below; the Assumptions and NotesStructure pairs do not.
        ''' </summary>
        Public Const SA_Rates_PC_Start As String = "SA_Rates_PC_Start"
        Public Const SA_Rates_PC_End As String = "SA_Rates_PC_End"

        ''' <summary>
        ''' The keys from SA_PaymentOrder to SA_TotalBalance follow this pair but have no Start or
        ''' End of their own.
        ''' </summary>
        Public Const SA_NotesStructureStart As String = "SA_NotesStructureStart"
        Public Const SA_NotesStructureEnd As String = "SA_NotesStructureEnd"
        Public Const SA_PaymentOrder As String = "SA_PaymentOrder"
        Public Const SA_Identifier As String = "SA_Identifier"
        Public Const SA_CurrentBalance As String = "SA_CurrentBalance"
        Public Const SA_BasisRate As String = "SA_BasisRate"
        Public Const SA_AssetCE As String = "SA_AssetCE"
        Public Const SA_Coupon As String = "SA_Coupon"
        Public Const SA_BestPassOptimalDeferral As String = "SA_BestPassOptimalDeferral"
        Public Const SA_Defers As String = "SA_Defers"
        Public Const SA_BestPassNoDeferral As String = "SA_BestPassNoDeferral"
        Public Const SA_RecoveryEstimate As String = "SA_RecoveryEstimate"
        Public Const SA_TotalBalance As String = "SA_Total_Balance"

        ''' <summary>
        ''' Short stems such as TSAR, CDRRSDD, ONPSRDR and CRNSNERPB are used as they stand. Each
        ''' bounds a block with a Start and an End name.
        ''' </summary>
        Public Const SA_TSAR_Start As String = "SA_TSAR_Start"
        Public Const SA_TSAR_End As String = "SA_TSAR_End"

        ''' <summary>
        ''' SA_PerformingBalance and SA_Recoveries are single names placed between the block pairs,
        ''' not members of a pair.
        ''' </summary>
        Public Const SA_PerformingBalance As String = "SA_PerformingBalance"

        Public Const SA_CDRRSDD_Start As String = "SA_CDRRSDD_Start"
        Public Const SA_CDRRSDD_End As String = "SA_CDRRSDD_End"

        Public Const SA_Recoveries As String = "SA_Recoveries"

        Public Const SA_ONPSRDR_Start As String = "SA_ONPSRDR_Start"
        Public Const SA_ONPSRDR_End As String = "SA_ONPSRDR_End"

        ''' <summary>
        ''' A new block needs both a Start and an End constant, spelt to match the workbook names
        ''' exactly.
        ''' </summary>
        Public Const SA_CRNSNERPB_Start As String = "SA_CRNSNERPB_Start"
        Public Const SA_CRNSNERPB_End As String = "SA_CRNSNERPB_End"

    End Module
End Namespace
