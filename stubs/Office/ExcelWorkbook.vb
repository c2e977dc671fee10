' Stand-in for Office: Excel's Workbooks, Workbook, Sheets, Names, Name and Window.
Namespace Microsoft.Office.Interop.Excel
  Public Class Workbooks
    Implements IEnumerable
    Private ReadOnly app_ As Application
    Friend ReadOnly List As New List(Of Workbook)

    Friend Sub New(app As Application)
      app_ = app
    End Sub

    ''' <summary>Opens a workbook saved as XML Spreadsheet 2003.</summary>
    Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing, Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing, Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
      ' Of the options, only ReadOnly is used: Password, Format and the rest are ignored, and the
      ' file must be XML Spreadsheet 2003, unlike Excel, which opens its other formats and checks
      ' passwords.
      Dim book As New Workbook(app_, System.IO.Path.GetFileName(Filename))
      book.FullName = System.IO.Path.GetFullPath(Filename)
      book.ReadOnly = Not IsMissing([ReadOnly]) AndAlso CBool([ReadOnly])
      Try
        SpreadsheetMl.Load(book, Filename)
      Catch ex As Exception When Not TypeOf ex Is System.Runtime.InteropServices.COMException
        Throw New System.Runtime.InteropServices.COMException("'" & Filename & "' could not be opened: " & ex.Message, ex)
      End Try
      Attach(book)
      Return book
    End Function

    Public Function Add(Optional Template As Object = Nothing) As Workbook
      ' Template is ignored here, unlike Excel, which bases the new workbook on the given template
      ' file.
      Dim book As New Workbook(app_, "Book" & (List.Count + 1))
      book.SheetList.Add(New Worksheet(book, "Sheet1"))
      Attach(book)
      Return book
    End Function

    Private Sub Attach(book As Workbook)
      If book.SheetList.Count = 0 Then Throw Fail("A workbook must contain at least one visible worksheet.")
      book.ActiveSheetObj = book.SheetList.FirstOrDefault(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible)
      SyncLock List
        List.Add(book)
      End SyncLock
      book.Activate()
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property

    ''' <summary>An open workbook by its 1-based position; a missing one throws COMException.</summary>
    Public Function Item(Index As Object) As Workbook
      ' Only a position is accepted, and a workbook's name fails in CInt with InvalidCastException
      ' rather than COMException, unlike Excel, which also finds an open workbook by its name.
      Dim i As Integer = CInt(Index)
      If i < 1 OrElse i > List.Count Then Throw Fail("Invalid index.")
      Return List(i - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return List.ToArray().GetEnumerator()
    End Function
  End Class

  Public Class Workbook
    Public Event BeforeClose(ByRef Cancel As Boolean)
    Public Event BeforeSave(SaveAsUI As Boolean, ByRef Cancel As Boolean)
    Public Event WindowActivate(Wn As Window)
    Public Event WindowDeactivate(Wn As Window)

    Friend ReadOnly App As Application
    Private name_ As String
    Friend FullName As String
    Friend [ReadOnly] As Boolean
    Friend ReadOnly SheetList As New List(Of Worksheet)
    Friend ReadOnly NameList As New List(Of Name)
    Friend ActiveSheetObj As Worksheet
    Private ReadOnly window_ As New Window()

    Friend Sub New(app As Application, name As String)
      Me.App = app
      name_ = name
    End Sub

    Public ReadOnly Property Application As Application
      Get
        Return App
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return name_
      End Get
    End Property

    Public ReadOnly Property Worksheets As Sheets
      Get
        Return New Sheets(Me)
      End Get
    End Property

    Public ReadOnly Property Sheets As Sheets
      Get
        Return New Sheets(Me)
      End Get
    End Property

    Public ReadOnly Property Names As Names
      Get
        Return New Names(Me)
      End Get
    End Property

    Public ReadOnly Property ActiveSheet As Object
      Get
        Return ActiveSheetObj
      End Get
    End Property

    Public Property Saved As Boolean

    ''' <summary>Makes this the active workbook, raising WindowDeactivate on the one before and WindowActivate here.</summary>
    Friend Sub Activate()
      Dim before As Workbook = App.ActiveBook
      If before Is Me Then Return
      App.ActiveBook = Me
      If before IsNot Nothing Then before.RaiseWindowDeactivate()
      RaiseEvent WindowActivate(window_)
      App.Changed()
    End Sub

    Friend Sub RaiseWindowDeactivate()
      RaiseEvent WindowDeactivate(window_)
    End Sub

    Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
      Dim cancel As Boolean = False
      RaiseEvent BeforeClose(cancel)
      If cancel Then Return
      ' When SaveChanges is omitted, an unsaved workbook closes without saving, unlike Excel,
      ' which may ask the user.
      If Not IsMissing(SaveChanges) AndAlso CBool(SaveChanges) Then
        If IsMissing(Filename) Then Save() Else SaveAs(Filename)
      End If
      App.RemoveBook(Me)
    End Sub

    Public Sub Save()
      If [ReadOnly] OrElse FullName Is Nothing Then
        SaveAs(Nothing)
      Else
        SaveTo(FullName, False)
      End If
    End Sub

    ''' <summary>Saves under a new name; without one the user picks it, as in Excel's Save As dialog.</summary>
    Public Sub SaveAs(Optional Filename As Object = Nothing)
      Dim cancel As Boolean = False
      RaiseEvent BeforeSave(IsMissing(Filename), cancel)
      If cancel Then Return
      If IsMissing(Filename) Then
        Filename = App.GetSaveAsFilename(name_)
        If TypeOf Filename Is Boolean Then Return
      End If
      ' The file is always written as XML Spreadsheet 2003 whatever its extension, as this stub's
      ' SaveAs takes no FileFormat argument.
      SpreadsheetMl.Save(Me, CStr(Filename))
      FullName = System.IO.Path.GetFullPath(CStr(Filename))
      name_ = System.IO.Path.GetFileName(FullName)
      [ReadOnly] = False
      Saved = True
      App.Changed()
    End Sub

    Private Sub SaveTo(path As String, saveAsUI As Boolean)
      Dim cancel As Boolean = False
      RaiseEvent BeforeSave(saveAsUI, cancel)
      If cancel Then Return
      SpreadsheetMl.Save(Me, path)
      Saved = True
    End Sub

    Public Sub SaveCopyAs(Optional Filename As Object = Nothing)
      SpreadsheetMl.Save(Me, CStr(Filename))
    End Sub

    ''' <summary>Protection is recorded only; passwords are not checked.</summary>
    Public Sub Protect(Optional Password As Object = Nothing, Optional [Structure] As Object = Nothing, Optional Windows As Object = Nothing)
      ProtectStructure = Not IsMissing([Structure]) AndAlso CBool([Structure])
    End Sub

    Public Sub Unprotect(Optional Password As Object = Nothing)
      ProtectStructure = False
    End Sub

    Friend ProtectStructure As Boolean

    Friend Function AddSheet(before As Worksheet) As Worksheet
      Dim n As Integer = 1
      While SheetList.Any(Function(s) String.Equals(s.Name, "Sheet" & n, StringComparison.OrdinalIgnoreCase))
        n += 1
      End While
      Dim sheet As New Worksheet(Me, "Sheet" & n)
      SyncLock SheetList
        SheetList.Insert(If(before Is Nothing, 0, SheetList.IndexOf(before)), sheet)
      End SyncLock
      ActiveSheetObj = sheet
      App.Changed()
      Return sheet
    End Function

    Friend Sub RemoveSheet(sheet As Worksheet)
      If Not SheetList.Any(Function(s) s IsNot sheet AndAlso s.Visible = XlSheetVisibility.xlSheetVisible) Then
        Throw Fail("A workbook must contain at least one visible worksheet.")
      End If
      SyncLock SheetList
        SheetList.Remove(sheet)
      End SyncLock
      sheet.Deleted = True
      If ActiveSheetObj Is sheet Then ActiveSheetObj = SheetList.First(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible)
      App.Changed()
    End Sub
  End Class

  ''' <summary>Only the parameter type of the window events.</summary>
  Public Class Window
  End Class

  Public Class Sheets
    Implements IEnumerable
    Private ReadOnly book_ As Workbook

    Friend Sub New(book As Workbook)
      book_ = book
    End Sub

    ''' <summary>A sheet by name (ignoring case) or by 1-based position.</summary>
    Default Public ReadOnly Property Item(Index As Object) As Object
      Get
        Dim found As Worksheet
        If TypeOf Index Is String Then
          found = book_.SheetList.FirstOrDefault(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
        Else
          Dim i As Integer = CInt(Index)
          found = If(i >= 1 AndAlso i <= book_.SheetList.Count, book_.SheetList(i - 1), Nothing)
        End If
        If found Is Nothing Then Throw New System.Runtime.InteropServices.COMException("Invalid index.", &H8002000B)
        Return found
      End Get
    End Property

    Public ReadOnly Property Count As Integer
      Get
        Return book_.SheetList.Count
      End Get
    End Property

    ''' <summary>Adds a new sheet before Before (default: the active sheet) and makes it active.</summary>
    Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object
      ' Count and Type are ignored, so exactly one worksheet is added, unlike Excel, which adds
      ' Count sheets of the given type.
      Dim beforeSheet As Worksheet = If(IsMissing(Before), book_.ActiveSheetObj, CType(Before, Worksheet))
      If Not IsMissing(After) Then
        Dim i As Integer = book_.SheetList.IndexOf(CType(After, Worksheet)) + 1
        beforeSheet = If(i < book_.SheetList.Count, book_.SheetList(i), Nothing)
        If beforeSheet Is Nothing Then
          Dim added As Worksheet = book_.AddSheet(book_.SheetList(0))
          book_.SheetList.Remove(added)
          book_.SheetList.Add(added)
          Return added
        End If
      End If
      Return book_.AddSheet(beforeSheet)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return book_.SheetList.ToArray().GetEnumerator()
    End Function
  End Class

  Public Class Names
    Implements IEnumerable
    Private ReadOnly book_ As Workbook

    Friend Sub New(book As Workbook)
      book_ = book
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return book_.NameList.Count
      End Get
    End Property

    ''' <summary>A name by its text (ignoring case) or 1-based position; a missing one throws COMException.</summary>
    Public Function Item(Optional Index As Object = Nothing, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name
      ' IndexLocal and RefersTo are ignored here, unlike Excel, which can also find a name by what
      ' it refers to.
      Dim found As Name
      If TypeOf Index Is String Then
        found = book_.NameList.FirstOrDefault(Function(n) String.Equals(n.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
      Else
        Dim i As Integer = CInt(Index)
        found = If(i >= 1 AndAlso i <= book_.NameList.Count, book_.NameList(i - 1), Nothing)
      End If
      If found Is Nothing Then Throw Fail("The name '" & CStr(Index) & "' does not exist.")
      Return found
    End Function

    ''' <summary>Adds or replaces a workbook name; RefersTo is a Range or a formula such as "=Sheet1!$A$1".</summary>
    Public Function Add(Optional Name As Object = Nothing, Optional RefersTo As Object = Nothing) As Name
      Dim text As String = CStr(Name)
      Dim existing As Name = book_.NameList.FirstOrDefault(Function(n) String.Equals(n.Name, text, StringComparison.OrdinalIgnoreCase))
      If existing IsNot Nothing Then book_.NameList.Remove(existing)
      Dim added As New Name(book_, text)
      Dim rng As Range = TryCast(RefersTo, Range)
      If rng IsNot Nothing Then added.Target = rng Else added.SetFormula(CStr(RefersTo))
      book_.NameList.Add(added)
      Return added
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return book_.NameList.ToArray().GetEnumerator()
    End Function
  End Class

  Public Class Name
    Private ReadOnly book_ As Workbook
    Private ReadOnly name_ As String
    ' A name refers to a range (Target) or holds some other formula text.
    Friend Target As Range
    Friend Formula As String

    Friend Sub New(book As Workbook, name As String)
      book_ = book
      name_ = name
    End Sub

    ''' <summary>Takes "=Sheet!$A$1:$B$2" or "='A Sheet'!R5C3" as a range on a sheet of the workbook, else keeps the text.</summary>
    Friend Sub SetFormula(text As String)
      Dim sheetName As String = Nothing, area As String = Nothing
      Dim r1, c1, r2, c2 As Integer
      If SplitReference(text, sheetName, area) AndAlso ParseArea(area, r1, c1, r2, c2) Then
        Dim sheet As Worksheet = book_.SheetList.FirstOrDefault(Function(s) String.Equals(s.Name, sheetName, StringComparison.OrdinalIgnoreCase))
        If sheet IsNot Nothing Then
          Target = New Range(sheet, r1, c1, r2, c2)
          Return
        End If
      End If
      Formula = text
    End Sub

    Public ReadOnly Property Name As String
      Get
        Return name_
      End Get
    End Property

    ''' <summary>"=Sheet!$A$1" for a range; "=#REF!..." once its sheet is deleted.</summary>
    Public ReadOnly Property RefersTo As Object
      Get
        If Target Is Nothing Then Return Formula
        Return "=" & If(Target.Sheet.Deleted, "#REF!", QuoteSheet(Target.Sheet.Name) & "!") & Target.Address
      End Get
    End Property

    Public ReadOnly Property Value As String
      Get
        Return CStr(RefersTo)
      End Get
    End Property

    Public ReadOnly Property RefersToRange As Range
      Get
        If Target Is Nothing OrElse Target.Sheet.Deleted Then Throw Fail("The name '" & name_ & "' does not refer to a range.")
        Return Target
      End Get
    End Property

    Public Sub Delete()
      book_.NameList.Remove(Me)
    End Sub
  End Class
End Namespace
