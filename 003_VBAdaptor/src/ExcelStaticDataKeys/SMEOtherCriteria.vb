' Holds the keys for an SME criteria sheet: a first/last pair, a Start/End pair for NACE codes,
' and ten MVD keys, one per country code. Every value carries the statDataSME prefix.
Namespace ExcelStaticDataKeys
    Public Module SMEOtherCriteria
        Public Const SheetName As String = "Criteria_SME"
        Public Const FirstCell As String = "statDataSMEFirstCell"
        Public Const LastCell As String = "statDataSMELastCell"

        Public Const NACECodesStart As String = "statDataSMENACECodesStart"
        Public Const NACECodesEnd As String = "statDataSMENACECodesEnd"
        ''' <summary>
        ''' These ten MVD keys each mark only a start, with no End key in this module.
        ''' </summary>
        Public Const MVDUKStart As String = "statDataSMEMVDUKStart"
        Public Const MVDNEDStart As String = "statDataSMEMVDNEDStart"
        Public Const MVDESPStart As String = "statDataSMEMVDESPStart"
        Public Const MVDITAStart As String = "statDataSMEMVDITAStart"
        Public Const MVDIRLStart As String = "statDataSMEMVDIRLStart"
        Public Const MVDBELStart As String = "statDataSMEMVDBELStart"
        Public Const MVDFRAStart As String = "statDataSMEMVDFRAStart"
        Public Const MVDGERStart As String = "statDataSMEMVDGERStart"
        Public Const MVDGREStart As String = "statDataSMEMVDGREStart"
        Public Const MVDPORStart As String = "statDataSMEMVDPORStart"
    End Module
End Namespace
