' Stand-in for Office: the Excel window (placeholder, filled in phase 2).
Namespace Microsoft.Office.Interop.Excel
  Friend Class ExcelWindow
    Inherits System.Windows.Forms.Form
    Friend HandleValue As Integer
    Friend Sub New(app As Application)
    End Sub
    Friend Sub SetShown(value As Boolean)
    End Sub
    Friend Sub CloseByCode()
    End Sub
  End Class
End Namespace
