' Stand-in for Office: reads and writes workbooks in Excel's XML Spreadsheet 2003 format
' (SpreadsheetML): sheets, cell values, workbook names, hidden sheets/columns/rows, protection and
' unlocked cells.
Imports System.Globalization
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Excel
  Friend Module SpreadsheetMl
    Private ReadOnly ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
    Private ReadOnly x As XNamespace = "urn:schemas-microsoft-com:office:excel"

    Friend Sub Load(book As Workbook, path As String)
      If Not System.IO.File.Exists(path) Then Throw Fail("'" & path & "' could not be found.")
      Dim doc As XDocument = XDocument.Load(path)
      Dim unlocked As New HashSet(Of String)(
        doc.Root.Elements(ss + "Styles").Elements(ss + "Style").
          Where(Function(st) CStr(st.Element(ss + "Protection")?.Attribute(ss + "Protected")) = "0").
          Select(Function(st) CStr(st.Attribute(ss + "ID"))))
      For Each ws As XElement In doc.Root.Elements(ss + "Worksheet")
        Dim sheet As New Worksheet(book, CStr(ws.Attribute(ss + "Name")))
        book.SheetList.Add(sheet)
        Dim options As XElement = ws.Element(x + "WorksheetOptions")
        If options IsNot Nothing Then
          ' Any x:Visible element hides the sheet, and Save writes SheetHidden for every sheet
          ' that is not visible, so a very hidden sheet comes back as merely hidden, unlike Excel,
          ' which keeps SheetVeryHidden apart.
          If options.Element(x + "Visible") IsNot Nothing Then sheet.VisibleState = XlSheetVisibility.xlSheetHidden
          If options.Element(x + "ProtectContents") IsNot Nothing AndAlso CStr(options.Element(x + "ProtectContents")) <> "False" Then sheet.Protect()
        End If
        Dim table As XElement = ws.Element(ss + "Table")
        If table Is Nothing Then Continue For
        Dim col As Integer = 0
        For Each column As XElement In table.Elements(ss + "Column")
          col = If(column.Attribute(ss + "Index") Is Nothing, col + 1, CInt(column.Attribute(ss + "Index")))
          Dim span As Integer = If(column.Attribute(ss + "Span") Is Nothing, 0, CInt(column.Attribute(ss + "Span")))
          If CStr(column.Attribute(ss + "Hidden")) = "1" Then
            For c As Integer = col To col + span
              sheet.HiddenCols.Add(c)
            Next
          End If
          col += span
        Next
        Dim row As Integer = 0
        For Each rowEl As XElement In table.Elements(ss + "Row")
          row = If(rowEl.Attribute(ss + "Index") Is Nothing, row + 1, CInt(rowEl.Attribute(ss + "Index")))
          If CStr(rowEl.Attribute(ss + "Hidden")) = "1" Then sheet.HiddenRows.Add(row)
          col = 0
          For Each cellEl As XElement In rowEl.Elements(ss + "Cell")
            col = If(cellEl.Attribute(ss + "Index") Is Nothing, col + 1, CInt(cellEl.Attribute(ss + "Index")))
            Dim data As XElement = cellEl.Element(ss + "Data")
            ' Only the cell's Data is read and any ss:Formula attribute is ignored, so a formula
            ' cell loads as its stored value, unlike Excel, which keeps the formula.
            If data IsNot Nothing Then sheet.SetValue(row, col, ReadData(data))
            If unlocked.Contains(CStr(cellEl.Attribute(ss + "StyleID"))) Then sheet.Format(row, col, True).Locked = False
            If cellEl.Attribute(ss + "MergeAcross") IsNot Nothing Then col += CInt(cellEl.Attribute(ss + "MergeAcross"))
          Next
          If rowEl.Attribute(ss + "Span") IsNot Nothing Then row += CInt(rowEl.Attribute(ss + "Span"))
        Next
      Next
      Dim names As XElement = doc.Root.Element(ss + "Names")
      If names IsNot Nothing Then
        For Each nr As XElement In names.Elements(ss + "NamedRange")
          book.Names.Add(CStr(nr.Attribute(ss + "Name")), CStr(nr.Attribute(ss + "RefersTo")))
        Next
      End If
    End Sub

    Private Function ReadData(data As XElement) As Object
      Dim text As String = data.Value
      Select Case CStr(data.Attribute(ss + "Type"))
        Case "Number"
          Return Double.Parse(text, CultureInfo.InvariantCulture)
        Case "DateTime"
          Return Date.Parse(text, CultureInfo.InvariantCulture)
        Case "Boolean"
          Return text.Trim() = "1" OrElse text.Trim().Equals("true", StringComparison.OrdinalIgnoreCase)
        Case Else
          Return text
      End Select
    End Function

    ''' <summary>Writes the workbook's values, names, hidden sheets and unlocked cells back in the same format.</summary>
    Friend Sub Save(book As Workbook, path As String)
      ' Only one style is ever written, the one that unlocks cells, so fonts, colours, number
      ' formats and column widths are not saved, unlike Excel.
      Dim root As New XElement(ss + "Workbook",
        New XAttribute("xmlns", ss.NamespaceName), New XAttribute(XNamespace.Xmlns + "ss", ss.NamespaceName),
        New XAttribute(XNamespace.Xmlns + "x", x.NamespaceName),
        New XElement(ss + "Styles", New XElement(ss + "Style", New XAttribute(ss + "ID", "unlocked"),
          New XElement(ss + "Protection", New XAttribute(ss + "Protected", "0")))))
      root.Add(New XElement(ss + "Names", book.NameList.Select(Function(n) New XElement(ss + "NamedRange",
        New XAttribute(ss + "Name", n.Name), New XAttribute(ss + "RefersTo", CStr(n.RefersTo))))))
      For Each sheet As Worksheet In book.SheetList
        Dim table As New XElement(ss + "Table")
        For Each c As Integer In sheet.HiddenCols.OrderBy(Function(i) i)
          table.Add(New XElement(ss + "Column", New XAttribute(ss + "Index", c), New XAttribute(ss + "Hidden", "1")))
        Next
        Dim cells As List(Of KeyValuePair(Of Long, Cell))
        SyncLock sheet.Cells
          cells = sheet.Cells.OrderBy(Function(kv) kv.Key).ToList()
        End SyncLock
        For Each rowGroup In cells.GroupBy(Function(kv) CInt(kv.Key >> 16))
          Dim rowEl As New XElement(ss + "Row", New XAttribute(ss + "Index", rowGroup.Key))
          If sheet.HiddenRows.Contains(rowGroup.Key) Then rowEl.Add(New XAttribute(ss + "Hidden", "1"))
          For Each kv In rowGroup
            Dim cellEl As New XElement(ss + "Cell", New XAttribute(ss + "Index", kv.Key And &HFFFF))
            If Not kv.Value.Locked Then cellEl.Add(New XAttribute(ss + "StyleID", "unlocked"))
            If kv.Value.Value IsNot Nothing Then cellEl.Add(WriteData(kv.Value.Value))
            rowEl.Add(cellEl)
          Next
          table.Add(rowEl)
        Next
        Dim options As New XElement(x + "WorksheetOptions")
        If sheet.Visible <> XlSheetVisibility.xlSheetVisible Then options.Add(New XElement(x + "Visible", "SheetHidden"))
        If sheet.ProtectContents Then options.Add(New XElement(x + "ProtectContents", "True"))
        root.Add(New XElement(ss + "Worksheet", New XAttribute(ss + "Name", sheet.Name), table, options))
      Next
      Dim doc As New XDocument(New XProcessingInstruction("mso-application", "progid=""Excel.Sheet"""), root)
      doc.Save(path)
    End Sub

    Private Function WriteData(value As Object) As XElement
      Dim type As String = "String", text As String
      If TypeOf value Is Double Then
        type = "Number" : text = CDbl(value).ToString("R", CultureInfo.InvariantCulture)
      ElseIf TypeOf value Is Date Then
        type = "DateTime" : text = CDate(value).ToString("yyyy-MM-dd\THH:mm:ss.fff", CultureInfo.InvariantCulture)
      ElseIf TypeOf value Is Boolean Then
        type = "Boolean" : text = If(CBool(value), "1", "0")
      Else
        text = CStr(value)
      End If
      Return New XElement(ss + "Data", New XAttribute(ss + "Type", type), text)
    End Function
  End Module
End Namespace
