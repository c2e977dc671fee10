' Holds the keys for a recovery criteria sheet: a first/last pair and six Start/End pairs covering
' senior and non-senior ABS, two MVD groups, corporate and rating blocks. Every value carries the
' statDataRR prefix, so its name stays distinct from keys for the other criteria sheets.
Namespace ExcelStaticDataKeys
    Public Module RecoveryCriteria
        Public Const SheetName As String = "Criteria_RR"
        Public Const FirstCell As String = "statDataRRFirstCell"
        Public Const LastCell As String = "statDataRRLastCell"

        Public Const ABSSeniorStart As String = "statDataRRABSSeniorStart"
        Public Const ABSSeniorEnd As String = "statDataRRABSSeniorEnd"
        Public Const ABSNonSeniorStart As String = "statDataRRABSNonSeniorStart"
        Public Const ABSNonSeniorEnd As String = "statDataRRABSNonSeniorEnd"

        Public Const MVDCMCLStart As String = "statDataRRMVDCMCLStart"
        Public Const MVDCMCLEnd As String = "statDataRRMVDCMCLEnd"

        Public Const MVDOTHERStart As String = "statDataRRMVDOTHERStart"
        Public Const MVDOTHEREnd As String = "statDataRRMVDOTHEREnd"

        Public Const CorpStart As String = "statDataRRCorpStart"
        Public Const CorpEnd As String = "statDataRRCorpEnd"

        Public Const RRRatingStart As String = "statDataRRRatingStart"
        Public Const RRRatingEnd As String = "statDataRRRatingEnd"
    End Module
End Namespace
