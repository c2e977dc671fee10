' Holds the keys for a PD criteria sheet: a first/last pair for the whole area and Start/End pairs
' for an input block and an output block. Every value carries the statDataPD prefix.
Namespace ExcelStaticDataKeys
    Public Module ProabilityOfDefaultCriteria
        Public Const SheetName As String = "Criteria_PD"
        Public Const FirstCell As String = "statDataPDFirstCell"
        Public Const LastCell As String = "statDataPDLastCell"

        Public Const PDInputStart As String = "statDataPDInputStart"
        Public Const PDInputEnd As String = "statDataPDInputEnd"

        Public Const PDOutputStart As String = "statDataPDOutputStart"
        Public Const PDOutputEnd As String = "statDataPDOutputEnd"
    End Module
End Namespace
