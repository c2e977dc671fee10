' Points at a cell address on one given worksheet instead of a workbook defined name. Range and
' FullName are overridden to resolve against that sheet, so the inherited Worksheet, Value and
' Publish work unchanged through the overridden Range.
Namespace DataModel.Locations
Public Class ExcelLocationCellRef
    Inherits ExcelLocation

    Private cellRefWorksheet_ As Microsoft.Office.Interop.Excel.Worksheet

    'Public constructor that takes worksheet and cellName as argument
    Public Sub New(ByVal targetWorksheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal cellName As String)

        Dim tmpCell As Microsoft.Office.Interop.Excel.Range

        Try
            tmpCell = targetWorksheet.Range(cellName)
        Catch ex As Exception
            pvUtilities.ReportException(ex)
            Throw ex
        End Try

        ' With no MyBase.New call the base's parameterless constructor has run, so the fields are
        ' set here, with workbook_ taken from the sheet's Parent.
        Me.workbook_ = targetWorksheet.Parent
        Me.rangeName_ = cellName
        Me.cellRefWorksheet_ = targetWorksheet

    End Sub

    'Public properties
    Public Overrides ReadOnly Property Range() As Microsoft.Office.Interop.Excel.Range
        Get
            Try
                Return Me.cellRefWorksheet_.Range(rangeName_)
            Catch ex As Exception
                pvUtilities.ReportException(ex)
                Throw ex
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property FullName() As String
        Get
            Return "[" & Me.cellRefWorksheet_.Name & "]![" & Me.rangeName_ & "]"
        End Get
    End Property

End Class
End Namespace
