' Stand-in for Office: Excel's Application. Workbooks live in memory; Visible shows the plain
' window of ExcelWindow.vb.
Imports System.Threading

Namespace Microsoft.Office.Interop.Excel
  Public Class Application
    Private ReadOnly workbooks_ As Workbooks
    Private ReadOnly commandBars_ As Microsoft.Office.Core.CommandBars
    Private visible_ As Boolean
    Private window_ As ExcelWindow
    Private version_ As Integer
    Friend ActiveBook As Workbook
    ' Keys switched off with OnKey(key, ""), as WinForms key data.
    Friend ReadOnly DisabledKeys As New HashSet(Of System.Windows.Forms.Keys)

    Public Sub New()
      workbooks_ = New Workbooks(Me)
      commandBars_ = New Microsoft.Office.Core.CommandBars(AddressOf Changed)
    End Sub

    ''' <summary>Counts changes, so the window knows when to redraw.</summary>
    Friend Sub Changed()
      Interlocked.Increment(version_)
    End Sub

    Friend ReadOnly Property Version As Integer
      Get
        Return Volatile.Read(version_)
      End Get
    End Property

    Public Property DisplayAlerts As Boolean = True
    Public Property ScreenUpdating As Boolean = True
    Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic

    Public ReadOnly Property Workbooks As Workbooks
      Get
        Return workbooks_
      End Get
    End Property

    Public ReadOnly Property CommandBars As Microsoft.Office.Core.CommandBars
      Get
        Return commandBars_
      End Get
    End Property

    Public ReadOnly Property ActiveWorkbook As Workbook
      Get
        Return ActiveBook
      End Get
    End Property

    Public ReadOnly Property ActiveCell As Range
      Get
        If ActiveBook Is Nothing Then Return Nothing
        Dim sheet As Worksheet = ActiveBook.ActiveSheetObj
        Return New Range(sheet, sheet.Selection.R1, sheet.Selection.C1, sheet.Selection.R1, sheet.Selection.C1)
      End Get
    End Property

    Public ReadOnly Property Sheets As Sheets
      Get
        Return If(ActiveBook Is Nothing, Nothing, ActiveBook.Sheets)
      End Get
    End Property

    Public Function Union(Arg1 As Range, Arg2 As Range) As Range
      If Arg1.Sheet IsNot Arg2.Sheet Then Throw Fail("Method 'Union' of object '_Application' failed")
      Return New Range(Arg1.Sheet, Arg1.Areas.Concat(Arg2.Areas))
    End Function

    ''' <summary>OnKey(key, "") switches a key off in the window; without a procedure it is restored. Keys as "{RETURN}", "^v", "+{INSERT}".</summary>
    Public Sub OnKey(Key As String, Optional Procedure As Object = Nothing)
      Dim data As System.Windows.Forms.Keys = System.Windows.Forms.Keys.None
      Dim body As String = Key
      While body.Length > 1 AndAlso "^+%".Contains(body(0))
        data = data Or If(body(0) = "^"c, System.Windows.Forms.Keys.Control, If(body(0) = "+"c, System.Windows.Forms.Keys.Shift, System.Windows.Forms.Keys.Alt))
        body = body.Substring(1)
      End While
      body = body.Trim("{"c, "}"c)
      If body.Equals("RETURN", StringComparison.OrdinalIgnoreCase) OrElse body = "~" Then body = "Enter"
      Dim k As System.Windows.Forms.Keys
      If Not [Enum].TryParse(body, True, k) Then Throw Fail("Method 'OnKey' of object '_Application' failed")
      data = data Or k
      ' A procedure name other than "" is ignored here, and the key keeps its current state. Excel
      ' would run that macro when the key is pressed.
      If IsMissing(Procedure) Then DisabledKeys.Remove(data) Else If CStr(Procedure) = "" Then DisabledKeys.Add(data)
    End Sub

    Public ReadOnly Property FileDialog(fileDialogType As Microsoft.Office.Core.MsoFileDialogType) As Microsoft.Office.Core.FileDialog
      Get
        ' Each read builds a new dialog, so a title and filters set on an earlier read are gone.
        ' Excel hands back one dialog per type, which keeps them between calls.
        Return New Microsoft.Office.Core.FileDialog(fileDialogType)
      End Get
    End Property

    ''' <summary>Asks for a file name with a save dialog; returns the path, or False on Cancel. FileFilter as "Text (*.txt),*.txt".</summary>
    Public Function GetSaveAsFilename(Optional InitialFilename As Object = Nothing, Optional FileFilter As Object = Nothing, Optional FilterIndex As Object = Nothing, Optional Title As Object = Nothing, Optional ButtonText As Object = Nothing) As Object
      Return RunSta(Function() As Object
                      Using dlg As New System.Windows.Forms.SaveFileDialog()
                        dlg.OverwritePrompt = False
                        If Not IsMissing(InitialFilename) Then dlg.FileName = CStr(InitialFilename)
                        If Not IsMissing(Title) Then dlg.Title = CStr(Title)
                        If Not IsMissing(FileFilter) Then
                          Dim parts() As String = CStr(FileFilter).Split(","c)
                          dlg.Filter = String.Join("|", parts.Select(Function(p) p.Trim()))
                          If Not IsMissing(FilterIndex) Then dlg.FilterIndex = CInt(FilterIndex)
                        End If
                        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then Return dlg.FileName
                        Return False
                      End Using
                    End Function)
    End Function

    ''' <summary>The window's handle, 0 while it has none.</summary>
    Public ReadOnly Property Hwnd As Integer
      Get
        Return If(window_ Is Nothing, 0, window_.HandleValue)
      End Get
    End Property

    ''' <summary>True shows the window: on this thread when it runs a message loop, else on a thread of its own.</summary>
    Public Property Visible As Boolean
      Get
        Return visible_
      End Get
      Set(value As Boolean)
        visible_ = value
        If value AndAlso window_ Is Nothing Then
          If HasMessageLoop() Then
            window_ = New ExcelWindow(Me)
          Else
            Dim ready As New ManualResetEvent(False)
            Dim th As New Thread(Sub()
                                   window_ = New ExcelWindow(Me)
                                   ready.Set()
                                   System.Windows.Forms.Application.Run(window_)
                                 End Sub)
            th.SetApartmentState(ApartmentState.STA)
            th.IsBackground = True
            th.Start()
            ready.WaitOne()
          End If
        End If
        If window_ IsNot Nothing Then window_.SetShown(value)
      End Set
    End Property

    ''' <summary>Closes the workbooks (BeforeClose may cancel, as in Excel) and the window.</summary>
    Public Sub Quit()
      If Not CloseBooks() Then Return
      visible_ = False
      Dim w As ExcelWindow = window_
      window_ = Nothing
      If w IsNot Nothing Then w.CloseByCode()
    End Sub

    Friend Sub WindowClosed(window As ExcelWindow)
      If window_ Is window Then
        window_ = Nothing
        visible_ = False
      End If
    End Sub

    Friend Function CloseBooks() As Boolean
      For Each book As Workbook In workbooks_
        book.Close()
        If workbooks_.List.Contains(book) Then Return False
      Next
      Return True
    End Function

    Friend Sub RemoveBook(book As Workbook)
      SyncLock workbooks_.List
        workbooks_.List.Remove(book)
      End SyncLock
      If ActiveBook Is book Then
        ActiveBook = Nothing
        If workbooks_.List.Count > 0 Then workbooks_.List(workbooks_.List.Count - 1).Activate()
      End If
      Changed()
    End Sub
  End Class
End Namespace
