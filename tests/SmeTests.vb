Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Office.Interop

' Answers the program's dialogs as a user would, on whatever thread shows them: the asset-type
' dialog with "Small and Medium Sized Corporates" ticked, the folder dialog with Folder, a file
' dialog with FileName typed in, and message boxes with OK (their text kept in Shown).
Public Class SmeDialogs
    Implements IDisposable

    Public Folder As String
    Public FileName As String
    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly answered_ As New HashSet(Of Form)
    Private ReadOnly timer_ As Threading.Timer

    Public Sub New(folder As String)
        Me.Folder = folder
        timer_ = New Threading.Timer(AddressOf Look, Nothing, 100, 100)
    End Sub

    Private Sub Look(state As Object)
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                SyncLock answered_
                    If Not f.IsHandleCreated OrElse Not f.Visible OrElse Not answered_.Add(f) Then Continue For
                End SyncLock
                f.BeginInvoke(New MethodInvoker(Sub() Answer(f)))
            Next
        Catch ex As InvalidOperationException
            ' the forms changed while being listed: looked at again on the next tick
        End Try
    End Sub

    Private Sub Answer(f As Form)
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim field = Function(o As Object, name As String) o.GetType().GetField(name, flags).GetValue(o)
        If TypeOf f Is VBAdaptor.AssetTypeSelect Then
            CType(f.Controls("CheckBox_SMECorp"), CheckBox).Checked = True
            CType(f.Controls("initialiseModel"), Button).PerformClick()
        ElseIf f.GetType().Name = "MessageBoxForm" Then
            SyncLock Shown
                Shown.Add(CStr(field(f, "msgbox_text")))
            End SyncLock
            f.DialogResult = DialogResult.OK
        ElseIf f.GetType().Name = "DialogForm" Then
            Dim owner As Object = field(f, "owner")
            If TypeOf owner Is FolderBrowserDialog Then
                CType(owner, FolderBrowserDialog).SelectedPath = Folder
                f.DialogResult = DialogResult.OK
            Else
                CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(owner), ComboBox).Text = FileName
                CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(owner), Button).PerformClick()
            End If
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer_.Dispose()
    End Sub

End Class

' The model opened as Go opens it with SME ticked and the stand-in ResiGlobal folder chosen, the
' version service stand-in answering from its own table; dialogs stay answered, messages kept.
Public Class SmeModel
    Implements IDisposable

    Public Shared ReadOnly BinDir As String = Path.GetDirectoryName(GetType(VBAdaptor.SimPara).Assembly.Location)
    Public Shared ReadOnly ResiFolder As String = Path.GetFullPath(Path.Combine(BinDir, "..", "..", "stubs", "ResiGlobal"))
    Public ReadOnly Xl As New Excel.Application
    Public ReadOnly App As VBAdaptor.pvApp
    Public ReadOnly Dialogs As New SmeDialogs(ResiFolder)
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly OpeningMessages As List(Of String)
    Private ReadOnly service_ As Diagnostics.Process = VersionCheckTests.StartService(Path.Combine(BinDir, "versions.tsv"))

    Private ReadOnly scratch_ As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "sme_" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub New()
        ' A run's scratch file (LocalApplicationData\xmlData.xml) in a folder of this model's own.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", scratch_)
        App = New VBAdaptor.pvApp(VBAdaptor.PcmTypes.pvModels.STANDARD, Xl, BinDir, BinDir, Function(p) True)
        AddHandler App.PassMessage, Sub(m, b) Messages.Add(m)
        App.InitialiseSimulation()
        OpeningMessages = Messages.Concat(Dialogs.Shown).ToList()
    End Sub

    Public Function Sheet(name As String) As Excel.Worksheet
        Return CType(Xl.ActiveWorkbook.Worksheets(name), Excel.Worksheet)
    End Function

    ' Presses a toolbar button (popup Nothing for a top-level one) and waits for a run to end.
    Public Sub Press(popup As String, caption As String)
        Dim bar = Xl.CommandBars("GallemexPCMStandard.xls")
        Dim controls = If(popup Is Nothing, bar.Controls, CType(bar.Controls(popup), Microsoft.Office.Core.CommandBarPopup).Controls)
        Dim finished As Boolean = False
        Dim onEnd As VBAdaptor.pvApp.SimulationEndEventEventHandler = Sub() finished = True
        AddHandler App.SimulationEndEvent, onEnd
        CType(controls(caption), Microsoft.Office.Core.CommandBarButton).Execute()
        Do Until popup <> "Run" OrElse finished
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        RemoveHandler App.SimulationEndEvent, onEnd
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        App.Dispose()
        Dialogs.Dispose()
        service_.Kill()
        Environment.SetEnvironmentVariable("FPCM_VERSION_SERVICE", Nothing)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Nothing)
        Directory.Delete(scratch_, True)
    End Sub

End Class

Public Class SmeTests
    Implements IClassFixture(Of SmeModel)

    Private ReadOnly model As SmeModel

    Public Sub New(m As SmeModel)
        model = m
        model.Messages.Clear()
    End Sub

    ' Go with SME ticked and the stand-in folder: the SME sheets stay and Criteria_SME holds the
    ' NACE codes and the ResiGlobal lists; the stand-in's versions are current.
    <Fact>
    Public Sub GoKeepsTheSmeSheetsAndFillsCriteriaSme()
        Assert.Empty(model.OpeningMessages)
        For Each s In {"Corporate SME Portfolio", "SME Portfolio Generator", "Criteria_SME", "SME Ptfl Mapping", "Corp SME Stats"}
            Assert.NotNull(model.Sheet(s))
        Next
        Dim crit = model.Sheet("Criteria_SME")
        Assert.Equal("A01", crit.Range("statDataSMENACECodesStart").Offset(1, 0).Value)
        Assert.Equal("U99", crit.Range("statDataSMENACECodesStart").Offset(88, 0).Value)
        Assert.Equal("UKI - Greater London", crit.Range("statDataSMEMVDUKStart").Offset(1, 0).Value)
    End Sub

    ' The example SME portfolio validates and runs, its stats sheet fills, and it is saved and
    ' loaded back.
    <Fact>
    Public Sub ExampleSmePortfolioValidatesRunsSavesAndLoads()
        model.Sheet("Simulation Parameters").Range("SimParamEvaluationDate").Offset(0, 1).Value = New Date(2024, 6, 28)
        model.Press("Portfolio", "Example portfolios")
        ' a lender label repeated with a trailing space
        Dim collateral = model.Sheet("SME Ptfl Mapping").Range("MapCltTypeIN")
        collateral.Offset(5, 0).Resize(1, 2).Value = {"Other ", "Other"}
        model.Press(Nothing, "Validate")
        model.Press("Run", "Run simulation")
        Assert.Empty(model.Messages)
        Dim stats = model.Sheet("Corp SME Stats")
        Assert.True(CDbl(stats.Range("OutStatSMEPtflPropsStart").Offset(0, 1).Value) > 0)
        ' Portfolio Stats' SME notional row holds the SME stats' total (that sheet is read first).
        Dim all = model.Sheet("Portfolio Stats").Range("OutStatALLPtflPropsStart")
        Assert.Equal({"SME notional", stats.Range("OutStatSMEPtflPropsStart").Offset(0, 1).Value}, {all.Offset(3, 0).Value, all.Offset(3, 1).Value})
        Dim firstAsset = stats.Range("OutStatSMEAssetID").Offset(1, 0).Value
        Assert.NotNull(firstAsset)

        Dim ids = model.Sheet("Corporate SME Portfolio").Range("SMEAssetId")
        Dim saved = Path.Combine(Path.GetTempPath(), "sme_" & Guid.NewGuid().ToString("N") & ".xml")
        Try
            model.Dialogs.FileName = saved
            model.Press("Portfolio", "Save portfolio")
            ids.Offset(1, 0).Value = "edited after saving"
            model.Press("Portfolio", "Load portfolio")
            Assert.Empty(model.Messages)
            Assert.Equal(firstAsset, ids.Offset(1, 0).Value)
        Finally
            File.Delete(saved)
        End Try
    End Sub

    ' Structural analysis: the sheet's inputs (the defaults), the static assumptions loaded into
    ' the assumption rows, and the surveillance framework's results written beside them.
    <Fact>
    Public Sub SurveillanceFrameworkWritesItsResultsOnStructuralAnalysis()
        Dim sa = model.Sheet("Structural Analysis")
        model.Press("Go to", "Structural Analysis")
        model.Press("Defaults", "Reset defaults: this sheet")
        Dim ir = sa.Range("SA_AssumptionsIR")
        ir.Offset(1, 0).Value = Nothing
        ir.Offset(18, 1).Value = Nothing
        model.Press("SA tools", "Load SA assumptions")
        Assert.Equal(0.05, CDbl(ir.Offset(1, 0).Value))
        Assert.Equal(1.0, CDbl(ir.Offset(18, 1).Value))

        model.Press("SA tools", "SME surveillance framework")
        Assert.Empty(model.Messages)
        ' First scenario: ((RDR 0.30 - defaulted 0.01) x (1 - cure 0.5 x tier 0.25) + 0.01) x (1 - losses
        ' 0.01) + 0.01, the servicer having defaulted.
        Assert.Equal(0.2711125, CDbl(ir.Offset(1, 7).Value), 10)
        ' Notes: asset credit enhancement (risky assets + reserve - notes so far) / risky assets,
        ' best passes, and recovery estimates in steps of 0.05.
        Dim ce = sa.Range("SA_AssetCE")
        Assert.Equal({0.22, 0.1, 0.02}, {1, 2, 3}.Select(Function(i) Math.Round(CDbl(ce.Offset(i, 0).Value), 10)))
        Assert.Equal({"AAA", "BBB+", "CCC"}, {1, 2, 3}.Select(Function(i) CStr(ce.Offset(i, 1).Value)))
        Assert.Equal({1.0, 1.0, 0.65}, {1, 2, 3}.Select(Function(i) Math.Round(CDbl(ce.Offset(i, 3).Value), 10)))
    End Sub

    ' ResiViewer on the stand-in's config folder: a new workbook with the countries and the UK
    ' assumptions listed, and one sheet per country table (rows by region, columns by rating or
    ' region).
    <Fact>
    Public Sub ResiViewerPrintsTheCountriesAndTables()
        Using viewer As New VBAdaptor.ResiViewer(Path.Combine(SmeModel.ResiFolder, "ResiGlobal", "xml"))
            Dim book = CType(GetType(VBAdaptor.ResiViewer).GetProperty("_xlwkb", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(viewer), Excel.Workbook)
            viewer.PrintCountries()
            viewer.PrintAssumptionsList()
            Dim first = CType(book.Worksheets(1), Excel.Worksheet)
            Assert.Equal({"BEE", "ESE", "FRE", "GEE", "GRE", "IEE", "ITE", "NLE", "PTE", "UKB", "UK", "NED", "ESP", "ITA", "IRL", "POR"},
                         Enumerable.Range(1, 16).Select(Function(i) CStr(first.Range("C1").Offset(i, 0).Value)))
            Assert.Equal({"aMVDTable", "aIndexTable", Nothing}, Enumerable.Range(1, 3).Select(Function(i) CStr(first.Range("A1").Offset(i, 0).Value)))

            viewer.PrintTables()
            Assert.Equal(13, book.Worksheets.Count)
            Dim mvd = CType(book.Worksheets("UK_aMVDTable"), Excel.Worksheet)
            Assert.Equal({"AAA", "AA", "A"}, Enumerable.Range(1, 3).Select(Function(i) CStr(mvd.Range("A1").Offset(0, i).Value)))
            Assert.Equal({"London", "Rest of United Kingdom"}, Enumerable.Range(1, 2).Select(Function(i) CStr(mvd.Range("A1").Offset(i, 0).Value)))
            Assert.Equal({0.55, 0.5, 0.45, 0.45, 0.4, 0.35}, {1, 2}.SelectMany(Function(r) {1, 2, 3}.Select(Function(c) CDbl(mvd.Range("A1").Offset(r, c).Value))))
            Dim index = CType(book.Worksheets("POR_aIndexTable"), Excel.Worksheet)
            Assert.Equal({1.0, 0.63, 0.63, 1.0}, {1, 2}.SelectMany(Function(r) {1, 2}.Select(Function(c) CDbl(index.Range("A1").Offset(r, c).Value))))

            ' PrintCSVCountries writes the countries to aResults.csv in the working folder, opens it in
            ' Notepad and deletes it once Notepad is closed: read while Notepad shows it, then closed.
            Dim csv = Path.Combine(Directory.GetCurrentDirectory(), "aResults.csv")
            Dim printing = Threading.Tasks.Task.Run(Sub() viewer.PrintCSVCountries())
            Dim notepad As Diagnostics.Process = Nothing
            Do While notepad Is Nothing AndAlso Not printing.IsCompleted
                Threading.Thread.Sleep(50)
                notepad = Diagnostics.Process.GetProcesses().FirstOrDefault(Function(p) ShowsInNotepad(p.Id, csv))
            Loop
            Dim shown = File.ReadAllLines(csv)
            notepad.Kill()
            printing.Wait()
            Assert.Equal(Enumerable.Range(1, 16).Select(Function(i) CStr(first.Range("C1").Offset(i, 0).Value)), shown)
            Assert.False(File.Exists(csv))
        End Using
    End Sub

    ' Whether process id is Notepad (the stand-in, run by mono) showing file.
    Private Shared Function ShowsInNotepad(id As Integer, file As String) As Boolean
        Try
            Dim args = IO.File.ReadAllText("/proc/" & id & "/cmdline").Split(vbNullChar(0))
            Return args.Any(Function(a) a.EndsWith("notepad.exe")) AndAlso args.Any(Function(a) a.Replace("\", "/") = file)
        Catch ex As IOException
            Return False
        End Try
    End Function

End Class

Public Class SmeWrongFolderTests

    ' Go with SME ticked and a folder that is no ResiGlobal install: the code's message, and Go
    ' stays enabled for another try.
    <Fact>
    Public Sub WrongFolderGivesTheMessageAndLeavesGoEnabled()
        Using dialogs As New SmeDialogs(Path.GetTempPath()), window As New GUI.pvModelChoice()
            window.Show()
            CType(window.Controls("initialiseModel"), Button).PerformClick()
            Assert.Contains(dialogs.Shown, Function(m) m.StartsWith("A valid path to the ResiGlobal Model is required to open the Small and Medium Sized Corporates Module."))
            Assert.True(window.Controls("initialiseModel").Enabled)
            Assert.False(window.Controls("modelChoice1").Enabled)
        End Using
    End Sub

End Class
