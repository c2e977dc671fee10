' Stand-in for Office: Excel's window. The command bars as a tool strip (popups as drop-downs),
' the sheet names to pick the active sheet, and a grid of the active sheet's used range whose
' edits go into the cells. A timer on the window's own thread redraws what changed, so calls
' from other threads never touch the controls.
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel
  Friend Class ExcelWindow
    Inherits Form

    ' Excel's first colour indices (1 black ... 8 cyan); other indices show grey.
    Private Shared ReadOnly Palette() As Color = {Color.Black, Color.White, Color.Red, Color.Lime, Color.Blue, Color.Yellow, Color.Magenta, Color.Cyan}
    Private ReadOnly app_ As Application
    Private ReadOnly bars_ As New ToolStrip()
    Private ReadOnly sheets_ As New ListBox() With {.Dock = DockStyle.Left, .Width = 170, .IntegralHeight = False}
    Private ReadOnly grid_ As New DataGridView() With {.Dock = DockStyle.Fill, .VirtualMode = True, .AllowUserToAddRows = False,
      .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False, .RowHeadersWidth = 60, .SelectionMode = DataGridViewSelectionMode.CellSelect}
    Private ReadOnly timer_ As New Timer() With {.Interval = 300}
    Private seen_ As Integer = -1, barsSeen_ As Integer = -1
    Private sheet_ As Worksheet
    Private updating_ As Boolean
    Private closingByCode_ As Boolean
    Friend HandleValue As Integer

    Friend Sub New(app As Application)
      app_ = app
      Text = "Excel"
      Width = 1000 : Height = 700
      KeyPreview = True
      Controls.Add(grid_)
      Controls.Add(sheets_)
      Controls.Add(bars_)
      AddHandler grid_.CellValueNeeded, AddressOf CellValueNeeded
      AddHandler grid_.CellValuePushed, AddressOf CellValuePushed
      AddHandler grid_.CellBeginEdit, AddressOf CellBeginEdit
      AddHandler grid_.CellFormatting, AddressOf CellFormatting
      AddHandler grid_.CurrentCellChanged, AddressOf CurrentCellChanged
      AddHandler grid_.RowPostPaint, AddressOf RowPostPaint
      AddHandler sheets_.SelectedIndexChanged, AddressOf SheetPicked
      AddHandler timer_.Tick, Sub() RefreshView()
      HandleValue = Handle.ToInt32()
      timer_.Start()
    End Sub

    ''' <summary>Shows or hides the window from any thread.</summary>
    Friend Sub SetShown(value As Boolean)
      OnOwnThread(Sub()
                    If value Then
                      Show()
                      Activate()
                    Else
                      Hide()
                    End If
                  End Sub)
    End Sub

    Friend Sub CloseByCode()
      Dim closeIt As Action = Sub()
                                closingByCode_ = True
                                Close()
                              End Sub
      If InvokeRequired Then Invoke(closeIt) Else closeIt()
    End Sub

    Private Sub OnOwnThread(action As Action)
      If InvokeRequired Then BeginInvoke(action) Else action()
    End Sub

    ''' <summary>Closing the window as a user closes Excel: each workbook's BeforeClose may cancel it.</summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
      If Not closingByCode_ Then
        If Not app_.CloseBooks() Then
          e.Cancel = True
          Return
        End If
      End If
      timer_.Stop()
      MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
      app_.WindowClosed(Me)
      MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>Keys switched off by OnKey do nothing; Ctrl+S saves the active workbook.</summary>
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
      If app_.DisabledKeys.Contains(e.KeyData) Then
        e.Handled = True
        e.SuppressKeyPress = True
      ElseIf e.KeyData = (Keys.Control Or Keys.S) AndAlso app_.ActiveBook IsNot Nothing Then
        e.Handled = True
        app_.ActiveBook.Save()
      End If
      MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
      If app_.DisabledKeys.Contains(keyData) Then Return True
      Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub RefreshView()
      If app_.CommandBars.Version <> barsSeen_ Then
        barsSeen_ = app_.CommandBars.Version
        BuildToolStrip()
      End If
      Dim version As Integer = app_.Version
      If version = seen_ Then Return
      seen_ = version
      updating_ = True
      Try
        Dim book As Workbook = app_.ActiveBook
        Text = "Excel" & If(book Is Nothing, "", " - " & book.Name)
        Dim names As String() = If(book Is Nothing, New String() {}, book.SheetList.ToArray().Where(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible).Select(Function(s) s.Name).ToArray())
        If Not names.SequenceEqual(sheets_.Items.Cast(Of String)()) Then
          sheets_.Items.Clear()
          sheets_.Items.AddRange(names)
        End If
        sheet_ = If(book Is Nothing, Nothing, book.ActiveSheetObj)
        sheets_.SelectedIndex = If(sheet_ Is Nothing, -1, Array.IndexOf(names, sheet_.Name))
        ShowSheet()
      Finally
        updating_ = False
      End Try
    End Sub

    ''' <summary>Sizes the grid to the used range (from A1), hides hidden rows and columns, follows the selection.</summary>
    Private Sub ShowSheet()
      If sheet_ Is Nothing Then
        grid_.Rows.Clear()
        grid_.ColumnCount = 0
        Return
      End If
      Dim used As Area = sheet_.UsedArea()
      ' The grid reaches only to the used range and the selection's top-left cell, unlike Excel,
      ' which shows every row and column of the sheet.
      Dim cols As Integer = Math.Max(used.C2, sheet_.Selection.C1), rows As Integer = Math.Max(used.R2, sheet_.Selection.R1)
      ' Mono drops rows, and columns from each row, one at a time: a long sheet's rows go at once
      ' Mono keeps the current cell's column when the columns go, past a narrower sheet's end
      If grid_.ColumnCount > cols Then grid_.CurrentCell = Nothing
      If grid_.RowCount > rows OrElse grid_.ColumnCount <> cols Then grid_.Rows.Clear()
      If grid_.ColumnCount <> cols Then
        grid_.ColumnCount = cols
        For c As Integer = 0 To cols - 1
          grid_.Columns(c).HeaderText = ColumnName(c + 1)
          grid_.Columns(c).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
      End If
      If grid_.RowCount <> rows Then grid_.RowCount = rows
      For c As Integer = 0 To cols - 1
        grid_.Columns(c).Visible = Not sheet_.HiddenCols.Contains(c + 1)
      Next
      For r As Integer = 0 To rows - 1
        Dim hide As Boolean = sheet_.HiddenRows.Contains(r + 1)
        If hide OrElse grid_.Rows.SharedRow(r).Visible = False Then
          Try
            grid_.Rows(r).Visible = Not hide
          Catch ex As InvalidOperationException
            ' the current row cannot be hidden
          End Try
        End If
      Next
      Dim sel As Area = sheet_.Selection
      If grid_.Columns(sel.C1 - 1).Visible AndAlso grid_.Rows(sel.R1 - 1).Visible AndAlso
         (grid_.CurrentCell Is Nothing OrElse grid_.CurrentCell.RowIndex <> sel.R1 - 1 OrElse grid_.CurrentCell.ColumnIndex <> sel.C1 - 1) Then
        grid_.CurrentCell = grid_(sel.C1 - 1, sel.R1 - 1)
      End If
      grid_.Invalidate()
    End Sub

    Private Sub BuildToolStrip()
      bars_.Items.Clear()
      For Each bar As CommandBar In app_.CommandBars.List.ToArray()
        If Not bar.Visible Then Continue For
        If bars_.Items.Count > 0 Then bars_.Items.Add(New ToolStripSeparator())
        For Each ctrl As CommandBarControl In bar.Controls.List.ToArray()
          If ctrl.Visible Then bars_.Items.Add(MakeItem(ctrl, False))
        Next
      Next
    End Sub

    Private Function MakeItem(ctrl As CommandBarControl, inMenu As Boolean) As ToolStripItem
      Dim item As ToolStripItem
      Dim popup As CommandBarPopup = TryCast(ctrl, CommandBarPopup)
      If popup IsNot Nothing Then
        Dim drop As ToolStripDropDownItem = If(inMenu, CType(New ToolStripMenuItem(ctrl.Caption), ToolStripDropDownItem), New ToolStripDropDownButton(ctrl.Caption))
        For Each child As CommandBarControl In popup.Controls.List.ToArray()
          If child.Visible Then drop.DropDownItems.Add(MakeItem(child, True))
        Next
        item = drop
      Else
        item = If(inMenu, CType(New ToolStripMenuItem(ctrl.Caption), ToolStripItem), New ToolStripButton(ctrl.Caption))
        AddHandler item.Click, Sub() ctrl.Execute()
      End If
      item.ToolTipText = ctrl.TooltipText
      item.Enabled = ctrl.Enabled
      Return item
    End Function

    Private Sub SheetPicked(sender As Object, e As EventArgs)
      If updating_ OrElse sheets_.SelectedItem Is Nothing OrElse app_.ActiveBook Is Nothing Then Return
      Dim picked As Worksheet = app_.ActiveBook.SheetList.FirstOrDefault(Function(s) s.Name = CStr(sheets_.SelectedItem))
      If picked IsNot Nothing Then picked.Activate()
      RefreshView()
    End Sub

    Private Sub CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs)
      If sheet_ IsNot Nothing Then e.Value = sheet_.GetValue(e.RowIndex + 1, e.ColumnIndex + 1)
    End Sub

    Private Sub CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs)
      If sheet_ IsNot Nothing Then sheet_.SetValue(e.RowIndex + 1, e.ColumnIndex + 1, Worksheet.Typed(CStr(If(e.Value, ""))))
    End Sub

    ''' <summary>Locked cells of a protected sheet cannot be edited, as in Excel.</summary>
    Private Sub CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
      If sheet_ IsNot Nothing AndAlso sheet_.ProtectContents AndAlso sheet_.Format(e.RowIndex + 1, e.ColumnIndex + 1).Locked Then e.Cancel = True
    End Sub

    Private Sub CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
      If sheet_ Is Nothing Then Return
      Dim index As Integer = sheet_.Format(e.RowIndex + 1, e.ColumnIndex + 1).ColorIndex
      If index > 0 Then e.CellStyle.BackColor = If(index <= Palette.Length, Palette(index - 1), Color.LightGray)
    End Sub

    Private Sub CurrentCellChanged(sender As Object, e As EventArgs)
      If updating_ OrElse sheet_ Is Nothing OrElse grid_.CurrentCell Is Nothing Then Return
      Dim r As Integer = grid_.CurrentCell.RowIndex + 1, c As Integer = grid_.CurrentCell.ColumnIndex + 1
      sheet_.Selection = New Area(r, c, r, c)
    End Sub

    Private Sub RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs)
      TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), grid_.Font,
        New Rectangle(e.RowBounds.Left, e.RowBounds.Top, grid_.RowHeadersWidth - 4, e.RowBounds.Height), grid_.RowHeadersDefaultCellStyle.ForeColor,
        TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
    End Sub
  End Class
End Namespace
