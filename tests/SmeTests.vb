Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Office.Interop

' Answers the program's dialogs on this thread as a user would: the asset-type dialog with "Small
' and Medium Sized Corporates" ticked, the ResiGlobal folder dialog with the given folder, and
' message boxes with OK (their text kept).
Public Class SmeDialogs
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly timer_ As New Timer With {.Interval = 100}

    Public Sub New(folder As String)
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        AddHandler timer_.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If TypeOf f Is VBAdaptor.AssetTypeSelect Then
                                            CType(f.Controls("CheckBox_SMECorp"), CheckBox).Checked = True
                                            CType(f.Controls("initialiseModel"), Button).PerformClick()
                                        ElseIf f.GetType().Name = "DialogForm" Then
                                            CType(f.GetType().GetField("owner", flags).GetValue(f), FolderBrowserDialog).SelectedPath = folder
                                            f.DialogResult = DialogResult.OK
                                        ElseIf f.GetType().Name = "MessageBoxForm" Then
                                            Shown.Add(CStr(f.GetType().GetField("msgbox_text", flags).GetValue(f)))
                                            f.DialogResult = DialogResult.OK
                                        End If
                                    Next
                                End Sub
        timer_.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer_.Dispose()
    End Sub

End Class

' The model opened as Go opens it with SME ticked and the stand-in ResiGlobal folder chosen.
Public Class SmeModel
    Implements IDisposable

    Public Shared ReadOnly BinDir As String = Path.GetDirectoryName(GetType(VBAdaptor.SimPara).Assembly.Location)
    Public Shared ReadOnly ResiFolder As String = Path.GetFullPath(Path.Combine(BinDir, "..", "..", "stubs", "ResiGlobal"))
    Public ReadOnly Xl As New Excel.Application
    Public ReadOnly App As VBAdaptor.pvApp
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Shown As List(Of String)

    Public Sub New()
        Using answers As New SmeDialogs(ResiFolder)
            App = New VBAdaptor.pvApp(VBAdaptor.PcmTypes.pvModels.STANDARD, Xl, BinDir, BinDir, Function(p) True)
            Shown = answers.Shown
        End Using
        AddHandler App.PassMessage, Sub(m, b) Messages.Add(m)
        App.InitialiseSimulation()
    End Sub

    Public ReadOnly Property Book As Excel.Workbook
        Get
            Return Xl.ActiveWorkbook
        End Get
    End Property

    Public Function Sheet(name As String) As Excel.Worksheet
        Return CType(Book.Worksheets(name), Excel.Worksheet)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        App.Dispose()
    End Sub

End Class

Public Class SmeTests
    Implements IClassFixture(Of SmeModel)

    Private ReadOnly model As SmeModel

    Public Sub New(m As SmeModel)
        model = m
    End Sub

    ' Go with SME ticked and the stand-in folder: the SME sheets stay and Criteria_SME holds the
    ' NACE codes and the ResiGlobal lists.
    <Fact>
    Public Sub GoKeepsTheSmeSheetsAndFillsCriteriaSme()
        Assert.Empty(model.Messages)
        Assert.Empty(model.Shown)
        For Each s In {"Corporate SME Portfolio", "SME Portfolio Generator", "Criteria_SME", "SME Ptfl Mapping", "Corp SME Stats"}
            Assert.NotNull(model.Sheet(s))
        Next
        Dim crit = model.Sheet("Criteria_SME")
        Assert.Equal("A01", crit.Range("statDataSMENACECodesStart").Offset(1, 0).Value)
        Assert.Equal("UKI - Greater London", crit.Range("statDataSMEMVDUKStart").Offset(1, 0).Value)
    End Sub

End Class
