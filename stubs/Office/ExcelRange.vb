' Stand-in for Office: Excel's Range, Interior and Validation, working on a worksheet's in-memory
' cells. A Range is one or more rectangular areas (several after Application.Union).
Namespace Microsoft.Office.Interop.Excel
  Friend Structure Area
    Public R1, C1, R2, C2 As Integer
    Public Sub New(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
      Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
    End Sub
    Public ReadOnly Property Rows As Integer
      Get
        Return R2 - R1 + 1
      End Get
    End Property
    Public ReadOnly Property Cols As Integer
      Get
        Return C2 - C1 + 1
      End Get
    End Property
  End Structure

  Public Class Range
    Friend ReadOnly Sheet As Worksheet
    Friend ReadOnly Areas As List(Of Area)
    ' "c": cells, "r": the Rows of a range, "k": its Columns (changes Count and Hidden)
    Private ReadOnly mode_ As Char

    Friend Sub New(sheet As Worksheet, areas As IEnumerable(Of Area), Optional mode As Char = "c"c)
      Me.Sheet = sheet
      Me.Areas = New List(Of Area)(areas)
      mode_ = mode
      For Each a As Area In Me.Areas
        If a.R1 < 1 OrElse a.C1 < 1 OrElse a.R2 > Worksheet.MaxRows OrElse a.C2 > Worksheet.MaxCols Then Throw Fail("Reference is not valid.")
      Next
    End Sub

    Friend Sub New(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
      Me.New(sheet, {New Area(r1, c1, r2, c2)})
    End Sub

    Private ReadOnly Property First As Area
      Get
        Return Areas(0)
      End Get
    End Property

    Public ReadOnly Property Application As Application
      Get
        Return Sheet.Application
      End Get
    End Property

    Public ReadOnly Property Parent As Object
      Get
        Return Sheet
      End Get
    End Property

    Public ReadOnly Property Worksheet As Worksheet
      Get
        Return Sheet
      End Get
    End Property

    Public ReadOnly Property Row As Integer
      Get
        Return First.R1
      End Get
    End Property

    Public ReadOnly Property Column As Integer
      Get
        Return First.C1
      End Get
    End Property

    Public ReadOnly Property Count As Integer
      Get
        If mode_ = "r"c Then Return First.Rows
        If mode_ = "k"c Then Return First.Cols
        Return Areas.Sum(Function(a) a.Rows * a.Cols)
      End Get
    End Property

    Public ReadOnly Property Rows As Range
      Get
        Return New Range(Sheet, Areas, "r"c)
      End Get
    End Property

    Public ReadOnly Property Columns As Range
      Get
        Return New Range(Sheet, Areas, "k"c)
      End Get
    End Property

    Public ReadOnly Property Offset(Optional RowOffset As Object = Nothing, Optional ColumnOffset As Object = Nothing) As Range
      Get
        Dim dr As Integer = If(IsMissing(RowOffset), 0, CInt(RowOffset))
        Dim dc As Integer = If(IsMissing(ColumnOffset), 0, CInt(ColumnOffset))
        Return New Range(Sheet, Areas.Select(Function(a) New Area(a.R1 + dr, a.C1 + dc, a.R2 + dr, a.C2 + dc)))
      End Get
    End Property

    Public ReadOnly Property Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
      Get
        Dim rows As Integer = If(IsMissing(RowSize), First.Rows, CInt(RowSize))
        Dim cols As Integer = If(IsMissing(ColumnSize), First.Cols, CInt(ColumnSize))
        If rows < 1 OrElse cols < 1 Then Throw Fail("Resize needs at least one row and one column.")
        Return New Range(Sheet, First.R1, First.C1, First.R1 + rows - 1, First.C1 + cols - 1)
      End Get
    End Property

    ''' <summary>As Ctrl+arrow: to the edge of the filled block, or to the next filled cell, or to the sheet's edge.</summary>
    Public ReadOnly Property [End](Direction As XlDirection) As Range
      Get
        Dim dr As Integer = If(Direction = XlDirection.xlDown, 1, 0)
        Dim dc As Integer = If(Direction = XlDirection.xlToRight, 1, 0)
        Dim r As Integer = First.R1, c As Integer = First.C1
        Dim last As Area = Sheet.UsedArea()
        Dim inside = Function(rr As Integer, cc As Integer) rr <= Worksheet.MaxRows AndAlso cc <= Worksheet.MaxCols
        Dim filled = Function(rr As Integer, cc As Integer) Sheet.GetValue(rr, cc) IsNot Nothing
        If filled(r, c) AndAlso inside(r + dr, c + dc) AndAlso filled(r + dr, c + dc) Then
          While inside(r + dr, c + dc) AndAlso filled(r + dr, c + dc)
            r += dr : c += dc
          End While
        ElseIf inside(r + dr, c + dc) Then
          r += dr : c += dc
          While Not filled(r, c) AndAlso r <= last.R2 AndAlso c <= last.C2 AndAlso inside(r + dr, c + dc)
            r += dr : c += dc
          End While
          If Not filled(r, c) Then
            If dr = 1 Then r = Worksheet.MaxRows Else c = Worksheet.MaxCols
          End If
        End If
        Return New Range(Sheet, r, c, r, c)
      End Get
    End Property

    Public ReadOnly Property Address(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing, Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1, Optional External As Object = Nothing, Optional RelativeTo As Object = Nothing) As String
      Get
        Dim rowAbs As Boolean = IsMissing(RowAbsolute) OrElse CBool(RowAbsolute)
        Dim colAbs As Boolean = IsMissing(ColumnAbsolute) OrElse CBool(ColumnAbsolute)
        ' ReferenceStyle and RelativeTo are ignored, so the text is always in A1 style. Excel
        ' gives R1C1 text for xlR1C1.
        Dim cell = Function(r As Integer, c As Integer) If(colAbs, "$", "") & ColumnName(c) & If(rowAbs, "$", "") & r
        Dim text As String = String.Join(",", Areas.Select(Function(a) cell(a.R1, a.C1) & If(a.Rows * a.Cols > 1, ":" & cell(a.R2, a.C2), "")))
        If Not IsMissing(External) AndAlso CBool(External) Then text = "[" & Sheet.Book.Name & "]" & QuoteSheet(Sheet.Name) & "!" & text
        Return text
      End Get
    End Property

    ''' <summary>One cell's value, or a 1-based 2-D array for several; setting takes a value for every cell or an array.</summary>
    Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
      Get
        Dim a As Area = First
        If a.Rows = 1 AndAlso a.Cols = 1 Then Return Sheet.GetValue(a.R1, a.C1)
        Dim arr As Object(,) = CType(Array.CreateInstance(GetType(Object), {a.Rows, a.Cols}, {1, 1}), Object(,))
        For i As Integer = 0 To a.Rows - 1
          For j As Integer = 0 To a.Cols - 1
            arr(i + 1, j + 1) = Sheet.GetValue(a.R1 + i, a.C1 + j)
          Next
        Next
        Return arr
      End Get
      Set(value As Object)
        Dim arr As Array = TryCast(value, Array)
        If arr IsNot Nothing AndAlso arr.Rank = 2 Then
          Dim a As Area = First
          ' Cells beyond the array's size keep their old values here, while Excel fills them with
          ' #N/A. For example, a 2 by 2 array set on A1:C3 leaves column C and row 3 unchanged.
          For i As Integer = 0 To Math.Min(a.Rows, arr.GetLength(0)) - 1
            For j As Integer = 0 To Math.Min(a.Cols, arr.GetLength(1)) - 1
              Sheet.SetValue(a.R1 + i, a.C1 + j, arr.GetValue(arr.GetLowerBound(0) + i, arr.GetLowerBound(1) + j))
            Next
          Next
        ElseIf arr IsNot Nothing Then
          Dim a As Area = First
          For i As Integer = 0 To a.Rows - 1
            For j As Integer = 0 To Math.Min(a.Cols, arr.Length) - 1
              Sheet.SetValue(a.R1 + i, a.C1 + j, arr.GetValue(arr.GetLowerBound(0) + j))
            Next
          Next
        Else
          ForEachCell(Sub(r, c) Sheet.SetValue(r, c, value))
        End If
      End Set
    End Property

    Friend Sub ForEachCell(action As Action(Of Integer, Integer))
      For Each a As Area In Areas
        For r As Integer = a.R1 To a.R2
          For c As Integer = a.C1 To a.C2
            action(r, c)
          Next
        Next
      Next
    End Sub

    Public ReadOnly Property Interior As Interior
      Get
        Return New Interior(Me)
      End Get
    End Property

    Public ReadOnly Property Validation As Validation
      Get
        Return New Validation(Me)
      End Get
    End Property

    Public Property Locked As Object
      Get
        ' Only the top left cell is read. Excel gives Null when the cells of the range differ.
        Return Sheet.Format(First.R1, First.C1).Locked
      End Get
      Set(value As Object)
        ForEachCell(Sub(r, c) Sheet.Format(r, c, True).Locked = CBool(value))
        Sheet.Changed()
      End Set
    End Property

    ''' <summary>Hidden of whole rows (Rows) or columns (Columns, or any other range).</summary>
    Public Property Hidden As Object
      Get
        If mode_ = "r"c Then Return Sheet.HiddenRows.Contains(First.R1)
        Return Sheet.HiddenCols.Contains(First.C1)
      End Get
      Set(value As Object)
        ' Excel rejects Hidden on a range that is not whole rows or columns. Here such a range
        ' hides or shows its columns.
        For Each a As Area In Areas
          Dim lo As Integer = If(mode_ = "r"c, a.R1, a.C1), hi As Integer = If(mode_ = "r"c, a.R2, a.C2)
          Dim target As HashSet(Of Integer) = If(mode_ = "r"c, Sheet.HiddenRows, Sheet.HiddenCols)
          For i As Integer = lo To hi
            If CBool(value) Then target.Add(i) Else target.Remove(i)
          Next
        Next
        Sheet.Changed()
      End Set
    End Property

    Public Sub Clear()
      For Each a As Area In Areas
        Sheet.ClearArea(a, True)
      Next
    End Sub

    Public Sub ClearContents()
      For Each a As Area In Areas
        Sheet.ClearArea(a, False)
      Next
    End Sub

    Public Sub [Select]()
      Activate()
    End Sub

    ''' <summary>Selects the range; as in Excel its sheet must be the active one.</summary>
    Public Sub Activate()
      If Sheet.Book.ActiveSheetObj IsNot Sheet Then Throw Fail("Select method of Range class failed")
      Sheet.Selection = First
      Sheet.Changed()
    End Sub

    ''' <summary>Column widths are not kept, so there is nothing to fit.</summary>
    Public Sub AutoFit()
    End Sub

    ''' <summary>Copies the values; the areas of a union are stacked in row order.</summary>
    Public Sub Copy(Optional Destination As Object = Nothing)
      ' Excel copies formats too and refuses a union whose areas don't line up. Here only values
      ' are kept, and the areas are stacked from column 0. For example, A1:B1 and A3:C3 give a 2
      ' by 3 block whose first row has its third cell empty.
      Dim parts = Areas.OrderBy(Function(a) a.R1).ToList()
      Dim rows As Integer = parts.Sum(Function(a) a.Rows), cols As Integer = parts.Max(Function(a) a.Cols)
      Dim values(rows - 1, cols - 1) As Object
      Dim i As Integer = 0
      For Each a As Area In parts
        For r As Integer = a.R1 To a.R2
          For c As Integer = a.C1 To a.C2
            values(i, c - a.C1) = Sheet.GetValue(r, c)
          Next
          i += 1
        Next
      Next
      CopiedValues = values
      If Not IsMissing(Destination) Then CType(Destination, Range).PasteSpecial()
    End Sub

    ''' <summary>Pastes the copied values at the range's top left cell.</summary>
    Public Sub PasteSpecial(Optional Paste As XlPasteType = XlPasteType.xlPasteAll, Optional Operation As XlPasteSpecialOperation = XlPasteSpecialOperation.xlPasteSpecialOperationNone, Optional SkipBlanks As Object = Nothing, Optional Transpose As Object = Nothing)
      ' Paste, Operation, SkipBlanks and Transpose are ignored, so every paste writes the copied
      ' values as they are, blanks included. Excel would skip blanks or transpose when asked.
      Dim values As Object(,) = CopiedValues
      If values Is Nothing Then Throw Fail("PasteSpecial method of Range class failed")
      Resize(values.GetLength(0), values.GetLength(1)).Value = values
    End Sub

    ''' <summary>Keeps the cells' values as the picture Word's Selection.Paste puts in.</summary>
    Public Sub CopyPicture(Optional Appearance As XlPictureAppearance = XlPictureAppearance.xlScreen, Optional Format As XlCopyPictureFormat = XlCopyPictureFormat.xlPicture)
      Copy()
    End Sub
  End Class

  Public Class Interior
    Private ReadOnly range_ As Range
    Friend Sub New(range As Range)
      range_ = range
    End Sub

    Public Property ColorIndex As Object
      Get
        ' Only the top left cell is read; Excel gives Null when the cells' colors differ.
        Return range_.Sheet.Format(range_.Row, range_.Column).ColorIndex
      End Get
      Set(value As Object)
        range_.ForEachCell(Sub(r, c) range_.Sheet.Format(r, c, True).ColorIndex = CInt(value))
        range_.Sheet.Changed()
      End Set
    End Property

    Public Property Pattern As Object
      Get
        Return range_.Sheet.Format(range_.Row, range_.Column).Pattern
      End Get
      Set(value As Object)
        range_.ForEachCell(Sub(r, c) range_.Sheet.Format(r, c, True).Pattern = CInt(value))
      End Set
    End Property
  End Class

  ''' <summary>A cell's validation rule; cells of one Validation.Add share it.</summary>
  Friend Class ValidationRule
    Public Type As XlDVType
    Public AlertStyle, [Operator], Formula1, Formula2 As Object
    Public InCellDropdown As Boolean = True, IgnoreBlank As Boolean = True, ShowInput As Boolean = True, ShowError As Boolean = True
    Public InputTitle As String = "", InputMessage As String = "", ErrorTitle As String = "", ErrorMessage As String = ""
  End Class

  Public Class Validation
    Private ReadOnly range_ As Range
    Friend Sub New(range As Range)
      range_ = range
    End Sub

    Private ReadOnly Property Rule As ValidationRule
      Get
        Dim r As ValidationRule = range_.Sheet.Format(range_.Row, range_.Column).Validation
        If r Is Nothing Then Throw Fail("The range has no validation.")
        Return r
      End Get
    End Property

    Public Sub Add(Type As XlDVType, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing)
      If range_.Sheet.Format(range_.Row, range_.Column).Validation IsNot Nothing Then Throw Fail("Add method of Validation class failed")
      Dim r As New ValidationRule With {.Type = Type, .AlertStyle = AlertStyle, .Operator = [Operator], .Formula1 = Formula1, .Formula2 = Formula2}
      range_.ForEachCell(Sub(row, col) range_.Sheet.Format(row, col, True).Validation = r)
    End Sub

    Public Sub Delete()
      range_.ForEachCell(Sub(row, col) range_.Sheet.Format(row, col, True).Validation = Nothing)
    End Sub

    Public Property InCellDropdown As Boolean
      Get
        Return Rule.InCellDropdown
      End Get
      Set(value As Boolean)
        Rule.InCellDropdown = value
      End Set
    End Property
    Public Property IgnoreBlank As Boolean
      Get
        Return Rule.IgnoreBlank
      End Get
      Set(value As Boolean)
        Rule.IgnoreBlank = value
      End Set
    End Property
    Public Property ShowInput As Boolean
      Get
        Return Rule.ShowInput
      End Get
      Set(value As Boolean)
        Rule.ShowInput = value
      End Set
    End Property
    Public Property ShowError As Boolean
      Get
        Return Rule.ShowError
      End Get
      Set(value As Boolean)
        Rule.ShowError = value
      End Set
    End Property
    Public Property InputTitle As String
      Get
        Return Rule.InputTitle
      End Get
      Set(value As String)
        Rule.InputTitle = value
      End Set
    End Property
    Public Property InputMessage As String
      Get
        Return Rule.InputMessage
      End Get
      Set(value As String)
        Rule.InputMessage = value
      End Set
    End Property
    Public Property ErrorTitle As String
      Get
        Return Rule.ErrorTitle
      End Get
      Set(value As String)
        Rule.ErrorTitle = value
      End Set
    End Property
    Public Property ErrorMessage As String
      Get
        Return Rule.ErrorMessage
      End Get
      Set(value As String)
        Rule.ErrorMessage = value
      End Set
    End Property
  End Class
End Namespace
