' Stand-in for Office: Excel's Worksheet, holding its cells in memory (a sparse dictionary).
Imports System.Threading

Namespace Microsoft.Office.Interop.Excel
  ''' <summary>One cell: its value and the formats the project sets.</summary>
  Friend Class Cell
    Public Value As Object
    Public ColorIndex As Integer = XlColorIndex.xlColorIndexNone
    Public Pattern As Integer = XlPattern.xlPatternSolid
    Public Locked As Boolean = True
    Public Validation As ValidationRule
  End Class

  Public Class Worksheet
    Friend Const MaxRows As Integer = 1048576, MaxCols As Integer = 16384
    Friend Book As Workbook
    Private name_ As String
    Friend VisibleState As XlSheetVisibility = XlSheetVisibility.xlSheetVisible
    Private protect_ As Boolean
    Friend ReadOnly Cells As New Dictionary(Of Long, Cell)
    Friend ReadOnly HiddenRows As New HashSet(Of Integer), HiddenCols As New HashSet(Of Integer)
    Friend ReadOnly Charts As New List(Of ChartObject)
    Friend Selection As New Area(1, 1, 1, 1)
    Friend Deleted As Boolean

    Friend Sub New(book As Workbook, name As String)
      Me.Book = book
      name_ = name
    End Sub

    Private Shared Function Key(r As Integer, c As Integer) As Long
      Return (CLng(r) << 16) Or c
    End Function

    Friend Sub Changed()
      Book.App.Changed()
    End Sub

    Friend Function GetValue(r As Integer, c As Integer) As Object
      Dim cell As Cell = Nothing
      SyncLock Cells
        If Cells.TryGetValue(Key(r, c), cell) Then Return cell.Value
      End SyncLock
      Return Nothing
    End Function

    ''' <summary>Stores a value as Excel does: numbers as Double, empty text or DBNull as an empty cell.</summary>
    Friend Sub SetValue(r As Integer, c As Integer, value As Object)
      If TypeOf value Is DBNull OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then value = Nothing
      If TypeOf value Is Char Then value = CStr(value)
      ' Text is kept as text here, including numeric text and text that starts with "=", whereas
      ' Excel treats a string assigned to Value as if it were typed and turns it into a number or
      ' a formula.
      If value IsNot Nothing AndAlso Not TypeOf value Is String AndAlso Not TypeOf value Is Boolean AndAlso Not TypeOf value Is Date Then
        value = Convert.ToDouble(value)
      End If
      SyncLock Cells
        Dim cell As Cell = Nothing
        If Cells.TryGetValue(Key(r, c), cell) Then
          cell.Value = value
        ElseIf value IsNot Nothing Then
          Cells(Key(r, c)) = New Cell With {.Value = value}
        End If
      End SyncLock
      Changed()
    End Sub

    ''' <summary>A cell's formats; create adds the cell when it has none yet.</summary>
    Friend Function Format(r As Integer, c As Integer, Optional create As Boolean = False) As Cell
      SyncLock Cells
        Dim cell As Cell = Nothing
        If Cells.TryGetValue(Key(r, c), cell) Then Return cell
        cell = New Cell()
        If create Then Cells(Key(r, c)) = cell
        Return cell
      End SyncLock
    End Function

    Friend Sub ClearArea(a As Area, formatsToo As Boolean)
      SyncLock Cells
        For Each k As Long In Cells.Keys.ToList()
          Dim r As Integer = CInt(k >> 16), c As Integer = CInt(k And &HFFFF)
          If r >= a.R1 AndAlso r <= a.R2 AndAlso c >= a.C1 AndAlso c <= a.C2 Then
            If formatsToo Then Cells.Remove(k) Else Cells(k).Value = Nothing
          End If
        Next
      End SyncLock
      Changed()
    End Sub

    ''' <summary>The rectangle over every stored cell (A1 when the sheet is empty).</summary>
    Friend Function UsedArea() As Area
      SyncLock Cells
        If Cells.Count = 0 Then Return New Area(1, 1, 1, 1)
        Dim a As New Area(MaxRows, MaxCols, 1, 1)
        For Each k As Long In Cells.Keys
          Dim r As Integer = CInt(k >> 16), c As Integer = CInt(k And &HFFFF)
          a = New Area(Math.Min(a.R1, r), Math.Min(a.C1, c), Math.Max(a.R2, r), Math.Max(a.C2, c))
        Next
        Return a
      End SyncLock
    End Function

    Public Property Name As String
      Get
        Return name_
      End Get
      Set(value As String)
        If Book.SheetList.Any(Function(s) s IsNot Me AndAlso String.Equals(s.Name, value, StringComparison.OrdinalIgnoreCase)) Then Throw Fail("Cannot rename a sheet to the same name as another sheet.")
        name_ = value
        Changed()
      End Set
    End Property

    Public ReadOnly Property Application As Application
      Get
        Return Book.App
      End Get
    End Property

    Public ReadOnly Property Parent As Object
      Get
        Return Book
      End Get
    End Property

    ''' <summary>Range("A1"), Range("A1:C3"), Range("SomeName") (a workbook name on this sheet), Range(cell1, cell2).</summary>
    Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
      Get
        Dim first As Range = ToRange(Cell1)
        If IsMissing(Cell2) Then Return first
        Dim second As Range = ToRange(Cell2)
        Dim a As Area = first.Areas(0), b As Area = second.Areas(0)
        Return New Range(Me, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2))
      End Get
    End Property

    Private Function ToRange(cell As Object) As Range
      Dim rng As Range = TryCast(cell, Range)
      If rng IsNot Nothing Then
        If rng.Sheet IsNot Me Then Throw Fail("Method 'Range' of object '_Worksheet' failed")
        Return rng
      End If
      Dim text As String = CStr(cell)
      Dim r1, c1, r2, c2 As Integer
      If ParseArea(text, r1, c1, r2, c2) Then Return New Range(Me, r1, c1, r2, c2)
      Dim found As Name = Book.NameList.FirstOrDefault(Function(n) String.Equals(n.Name, text, StringComparison.OrdinalIgnoreCase))
      If found Is Nothing Then Throw Fail("Method 'Range' of object '_Worksheet' failed")
      rng = found.RefersToRange
      If rng.Sheet IsNot Me Then Throw Fail("Method 'Range' of object '_Worksheet' failed")
      Return rng
    End Function

    ''' <summary>The sheet's ChartObjects collection, or one chart when Index is given.</summary>
    Public Function ChartObjects(Optional Index As Object = Nothing) As Object
      Dim all As New ChartObjects(Me)
      If IsMissing(Index) Then Return all
      Return all.Item(Index)
    End Function

    Public ReadOnly Property ProtectContents As Boolean
      Get
        Return protect_
      End Get
    End Property

    ''' <summary>
    ''' Only Contents is recorded here. Password and the other flags are ignored, while Excel stores
    ''' the password and sets ProtectDrawingObjects, ProtectScenarios and ProtectionMode from them.
    ''' </summary>
    Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing, Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing)
      protect_ = IsMissing(Contents) OrElse CBool(Contents)
      Changed()
    End Sub

    ''' <summary>
    ''' Any password, or none, lifts protection here, while Excel refuses a wrong password on a
    ''' sheet that was protected with one.
    ''' </summary>
    Public Sub Unprotect(Optional Password As Object = Nothing)
      protect_ = False
      Changed()
    End Sub

    Public Property Visible As XlSheetVisibility
      Get
        Return VisibleState
      End Get
      Set(value As XlSheetVisibility)
        If value <> XlSheetVisibility.xlSheetVisible AndAlso Not Book.SheetList.Any(Function(s) s IsNot Me AndAlso s.Visible = XlSheetVisibility.xlSheetVisible) Then
          Throw Fail("Unable to set the Visible property of the Worksheet class")
        End If
        VisibleState = value
        If value <> XlSheetVisibility.xlSheetVisible AndAlso Book.ActiveSheetObj Is Me Then
          Book.ActiveSheetObj = Book.SheetList.First(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible)
        End If
        Changed()
      End Set
    End Property

    Public Sub Activate()
      If VisibleState <> XlSheetVisibility.xlSheetVisible Then Throw Fail("Activate method of Worksheet class failed")
      Book.ActiveSheetObj = Me
      Book.Activate()
      Changed()
    End Sub

    ''' <summary>
    ''' Replace is ignored here, while in Excel a False value adds this sheet to the selected sheets
    ''' instead of replacing them.
    ''' </summary>
    Public Sub [Select](Optional Replace As Object = Nothing)
      Activate()
    End Sub

    Public ReadOnly Property UsedRange As Range
      Get
        Dim a As Area = UsedArea()
        Return New Range(Me, a.R1, a.C1, a.R2, a.C2)
      End Get
    End Property

    ''' <summary>The stand-in holds values, not formulas, so there is nothing to recalculate.</summary>
    Public Sub Calculate()
    End Sub

    Public Sub Delete()
      Book.RemoveSheet(Me)
    End Sub

    ''' <summary>Pastes the system clipboard's text (tab-separated rows) at the sheet's active cell.</summary>
    Public Sub PasteSpecial(Optional Format As Object = Nothing, Optional Link As Object = Nothing, Optional DisplayAsIcon As Object = Nothing, Optional IconFileName As Object = Nothing, Optional IconIndex As Object = Nothing, Optional IconLabel As Object = Nothing, Optional NoHTMLFormatting As Object = Nothing)
      ' Only plain text is read here and every argument is ignored, whereas Excel pastes the
      ' clipboard in the given Format, such as a picture or HTML.
      Dim text As String = RunSta(Function() If(System.Windows.Forms.Clipboard.ContainsText(), System.Windows.Forms.Clipboard.GetText(), Nothing))
      If String.IsNullOrEmpty(text) Then Throw Fail("PasteSpecial method of Worksheet class failed")
      Dim lines() As String = text.TrimEnd(ControlChars.Cr, ControlChars.Lf).Split({vbCrLf, vbLf}, StringSplitOptions.None)
      For i As Integer = 0 To lines.Length - 1
        Dim fields() As String = lines(i).Split(ControlChars.Tab)
        For j As Integer = 0 To fields.Length - 1
          SetValue(Selection.R1 + i, Selection.C1 + j, Typed(fields(j)))
        Next
      Next
    End Sub

    ''' <summary>Text typed or pasted into a cell: a number, TRUE/FALSE or text.</summary>
    Friend Shared Function Typed(text As String) As Object
      Dim d As Double
      If Double.TryParse(text, d) Then Return d
      Dim b As Boolean
      If Boolean.TryParse(text, b) Then Return b
      Return text
    End Function
  End Class
End Namespace
