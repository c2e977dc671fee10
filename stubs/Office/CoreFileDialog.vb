' Stand-in for Office: Office's FileDialog, shown with WinForms' open, save and folder dialogs.
Namespace Microsoft.Office.Core
  Public Enum MsoFileDialogType
    msoFileDialogOpen = 1
    msoFileDialogSaveAs = 2
    msoFileDialogFolderPicker = 4
  End Enum

  Public Class FileDialog
    Private ReadOnly type_ As MsoFileDialogType
    Private ReadOnly filters_ As New FileDialogFilters()
    Private ReadOnly selected_ As New FileDialogSelectedItems()

    Friend Sub New(type As MsoFileDialogType)
      type_ = type
    End Sub

    Public Property Title As String = ""
    Public Property InitialFileName As String = ""
    Public Property AllowMultiSelect As Boolean

    Public ReadOnly Property Filters As FileDialogFilters
      Get
        Return filters_
      End Get
    End Property

    Public ReadOnly Property SelectedItems As FileDialogSelectedItems
      Get
        Return selected_
      End Get
    End Property

    ''' <summary>Shows the dialog: -1 when the user picks, 0 on Cancel.</summary>
    Public Function Show() As Integer
      Dim picked As String() = RunSta(Function() Pick())
      selected_.List.Clear()
      If picked Is Nothing Then Return 0
      selected_.List.AddRange(picked)
      Return -1
    End Function

    Private Function Pick() As String()
      If type_ = MsoFileDialogType.msoFileDialogFolderPicker Then
        Using dlg As New System.Windows.Forms.FolderBrowserDialog()
          dlg.Description = Title
          dlg.SelectedPath = InitialFileName
          If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return Nothing
          Return {dlg.SelectedPath}
        End Using
      End If
      Dim dlgFile As System.Windows.Forms.FileDialog
      If type_ = MsoFileDialogType.msoFileDialogSaveAs Then
        dlgFile = New System.Windows.Forms.SaveFileDialog()
      Else
        dlgFile = New System.Windows.Forms.OpenFileDialog() With {.Multiselect = AllowMultiSelect}
      End If
      Using dlgFile
        dlgFile.Title = Title
        If InitialFileName <> "" Then
          If System.IO.Directory.Exists(InitialFileName) Then dlgFile.InitialDirectory = InitialFileName Else dlgFile.FileName = InitialFileName
        End If
        If filters_.List.Count > 0 Then dlgFile.Filter = String.Join("|", filters_.List.Select(Function(f) f.Item1 & "|" & f.Item2.Replace(",", ";")))
        If dlgFile.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return Nothing
        Return dlgFile.FileNames
      End Using
    End Function
  End Class

  Public Class FileDialogFilters
    Friend ReadOnly List As New List(Of Tuple(Of String, String))

    Public Sub Clear()
      List.Clear()
    End Sub

    ''' <summary>
    ''' Position is ignored, so each filter goes at the end of the list. Office inserts the filter
    ''' at that 1-based position.
    ''' </summary>
    Public Sub Add(Description As String, Extensions As String, Optional Position As Object = Nothing)
      List.Add(Tuple.Create(Description, Extensions))
    End Sub
  End Class

  Public Class FileDialogSelectedItems
    Implements IEnumerable
    Friend ReadOnly List As New List(Of String)

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property

    ''' <summary>1-based, as in Office.</summary>
    Default Public ReadOnly Property Item(Index As Integer) As String
      Get
        Return List(Index - 1)
      End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return List.ToArray().GetEnumerator()
    End Function
  End Class
End Namespace
