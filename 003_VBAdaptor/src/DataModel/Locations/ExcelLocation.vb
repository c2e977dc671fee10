' Wraps a workbook defined name so callers can read and write the cells it refers to. The
' constructor checks the name once, but Range resolves it again on every access, so Worksheet,
' Value and Publish follow the name's current target. Lookup failures go to
' pvUtilities.ReportException and are then rethrown.
Namespace DataModel.Locations
Public Class ExcelLocation

    'Protected member variables
    Protected workbook_ As Microsoft.Office.Interop.Excel.Workbook
    Protected rangeName_ As String

    'Protected constructor (cannot create instance of ExcelLocation directly)
    Protected Sub New()

    End Sub

    'Public constructor that takes the target workbook and a range name
    Public Sub New(ByVal targetWorkbook As Microsoft.Office.Interop.Excel.Workbook,
                   ByVal rangeName As String)

        ' Resolving the name here makes construction fail at once for a name the workbook lacks,
        ' rather than on first use.
        Try
            targetWorkbook.Names.Item(rangeName)
        Catch ex As Exception
            pvUtilities.ReportException(ex)
            Throw ex
        End Try

        Me.workbook_ = targetWorkbook
        Me.rangeName_ = rangeName

    End Sub

    'Public properties
    Public Overridable ReadOnly Property Range() As Microsoft.Office.Interop.Excel.Range
        Get
            Try
                Return Me.workbook_.Names.Item(Me.rangeName_).RefersToRange
            Catch ex As Exception
                pvUtilities.ReportException(ex)
                Throw ex
            End Try
        End Get
    End Property

    Public ReadOnly Property Worksheet() As Microsoft.Office.Interop.Excel.Worksheet
        Get
            Try
                ' TryCast gives Nothing instead of an exception if the range's parent is not a
                ' Worksheet.
                Return TryCast(Me.Range.Parent, Microsoft.Office.Interop.Excel.Worksheet)
            Catch ex As Exception
                pvUtilities.ReportException(ex)
                Throw ex
            End Try
        End Get
    End Property

    Public ReadOnly Property Workbook() As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return Me.workbook_
        End Get
    End Property

    Public Overridable ReadOnly Property FullName() As String
        Get
            ' For workbook Book1.xlsx and name Rates this gives [Book1.xlsx]![Rates].
            Return "[" & Me.workbook_.Name & "]![" & Me.rangeName_ & "]"
        End Get
    End Property

    Public Overridable ReadOnly Property Name() As String
        Get
            Return Me.rangeName_
        End Get
    End Property

    Public ReadOnly Property Value() As Object
        Get
            Return Me.Range.Value
        End Get
    End Property

    Public Sub Publish(ByVal data(,) As Object)

        Dim targetRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim targetSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing

        Dim [protected] As Boolean = False

        ' Size comes from the upper bounds: a zero-based array dimensioned (2, 3) gives offsets 2
        ' and 3, so from a single-cell Range the target spans 3 rows by 4 columns.
        Dim i1 As Integer = UBound(data, 1)
        Dim i2 As Integer = UBound(data, 2)

        Try

            targetSheet = Me.Worksheet
            targetRange = targetSheet.Range(Me.Range, Me.Range.Offset(i1, i2))

            ' The flag is kept so that Finally re-protects only a sheet that was protected before,
            ' even if the write throws.
            [protected] = targetSheet.ProtectContents
            If [protected] Then
                pvUtilities.ProtectSheet(targetSheet, "SHEET_PASSWORD", False)
            End If

            targetRange.Value = data

        Catch ex As Exception

            pvUtilities.ReportException(ex)
            Throw ex

        Finally

            ' Releasing in Finally frees the COM references on both the success and the error
            ' path.
            pvUtilities.ReleaseAnyComObject(targetRange)

            If Not targetSheet Is Nothing Then
                If [protected] Then
                    pvUtilities.ProtectSheet(targetSheet, "SHEET_PASSWORD", True)
                End If
                pvUtilities.ReleaseAnyComObject(targetSheet)
            End If

        End Try

    End Sub

End Class
End Namespace
