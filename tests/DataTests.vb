Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports VBAdaptor.DataModel.Wrappers
Imports VBAdaptor.DataModel.Wrappers.WrapperFactory

' The model workbook, its static data and the toolbar jobs that edit the sheets, on one model opened
' as Go opens it.
Public Class DataTests
    Implements IClassFixture(Of DataTests.Model)

    ''' <summary>
    ''' Go with all four asset types (the ResiGlobal folder answered with the stand-in), then
    ''' InitialiseSimulation, as the program's window does.
    ''' </summary>
    Public Class Model
        Implements IDisposable

        Public Shared ReadOnly BinDir As String = Path.GetDirectoryName(GetType(VBAdaptor.pvApp).Assembly.Location)
        Public ReadOnly Xl As New Excel.Application
        Public ReadOnly App As VBAdaptor.pvApp
        Public ReadOnly Messages As New List(Of String)
        Public ReadOnly GoMessages As List(Of String)
        Public ReadOnly StaticData As New VBAdaptor.pvXML.IOData

        Public Sub New()
            VBAdaptor.globalData.ValidationData.Instance.Destruct()
            Dim resi As String = Path.GetFullPath(Path.Combine(BinDir, "..", "..", "stubs", "ResiGlobal"))
            Dim answer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler answer.Tick, Sub()
                                        For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                            If TypeOf f Is VBAdaptor.AssetTypeSelect Then
                                                For Each c In f.Controls.OfType(Of Windows.Forms.CheckBox)()
                                                    c.Checked = True
                                                Next
                                                CType(f.Controls("initialiseModel"), Windows.Forms.Button).PerformClick()
                                                Return
                                            End If
                                            ' The folder dialog's form holds the FolderBrowserDialog it shows.
                                            Dim fd = f.GetType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Select(Function(x) x.GetValue(f)).OfType(Of Windows.Forms.FolderBrowserDialog).FirstOrDefault
                                            If fd IsNot Nothing Then
                                                fd.SelectedPath = resi
                                                f.AcceptButton.PerformClick()
                                                Return
                                            End If
                                        Next
                                    End Sub
            answer.Start()
            App = New VBAdaptor.pvApp(VBAdaptor.PcmTypes.pvModels.STANDARD, Xl, BinDir, BinDir, Function(p) True)
            answer.Stop()
            AddHandler App.PassMessage, Sub(m, b) Messages.Add(m)
            App.InitialiseSimulation()
            GoMessages = New List(Of String)(Messages)
            VBAdaptor.pvXML.xmlUtils.UnserialiseMe(StaticData, Path.Combine(BinDir, "..", "staticdata", "XML", "StaticData.xml"))
        End Sub

        Public ReadOnly Property Book As Excel.Workbook
            Get
                Return Xl.ActiveWorkbook
            End Get
        End Property

        Public ReadOnly Property Process As VBAdaptor.Processes.SimulationProcess
            Get
                Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
                Dim actions = GetType(VBAdaptor.pvApp).GetField("m_toolbarActions", flags).GetValue(App)
                Return CType(GetType(VBAdaptor.Processes.StandardActions).GetField("simProcess_", flags).GetValue(actions), VBAdaptor.Processes.SimulationProcess)
            End Get
        End Property

        Public Function Cell(sheet As String, name As String, rows As Integer, cols As Integer) As Excel.Range
            Return CType(Book.Worksheets(sheet), Excel.Worksheet).Range(name).Offset(rows, cols)
        End Function

        ''' <summary>
        ''' Clicks the toolbar button of that caption, on the given sheet if one is named; the job
        ''' reports nothing.
        ''' </summary>
        Public Sub Click(caption As String, Optional sheet As String = Nothing)
            If sheet IsNot Nothing Then CType(Book.Worksheets(sheet), Excel.Worksheet).Activate()
            Dim before As Integer = Messages.Count
            Dim find As Func(Of CommandBarControls, CommandBarButton) = Nothing
            find = Function(cs) cs.Cast(Of CommandBarControl).Select(Function(c) If(TypeOf c Is CommandBarPopup, find(CType(c, CommandBarPopup).Controls), If(c.Caption = caption, CType(c, CommandBarButton), Nothing))).FirstOrDefault(Function(b) b IsNot Nothing)
            find(Xl.CommandBars(Book.Name).Controls).Execute()
            Assert.Empty(Messages.Skip(before))
        End Sub

        ''' <summary>
        ''' The assets on the Corporate, ABS, PF and SME portfolio sheets.
        ''' </summary>
        Public Function Assets() As Integer()
            Return {ExcelWrappers.PortfolioCorp, ExcelWrappers.PortfolioABS, ExcelWrappers.PortfolioPF, ExcelWrappers.PortfolioSME}.Select(
                Function(w)
                    Dim wrapper As WrapperBase = Process.GetWrapper(w)
                    wrapper.Refresh()
                    Return wrapper.NumberAssets()
                End Function).ToArray()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            App.Dispose()
        End Sub
    End Class

    Private ReadOnly opened As Model

    Public Sub New(m As Model)
        opened = m
    End Sub

    ' Go with every asset type reports nothing, and every wrapper finds its first cell and builds
    ' its sheet's map of names (Simulation Convergence has no wrapper in the process: the factory
    ' builds it here).
    <Fact>
    Public Sub GoFindsEveryWrappersNames()
        Assert.Empty(opened.GoMessages)
        For Each w As ExcelWrappers In [Enum].GetValues(GetType(ExcelWrappers))
            If w = ExcelWrappers.OutputPtflStats Then Continue For ' no wrapper is registered for it
            Dim wrapper As WrapperBase = If(opened.Process.GetWrapper(w), TheExcelWrapperFactory().GetWrapper(w, opened.Book, opened.StaticData))
            Assert.True(wrapper.IsValidWrapper, w.ToString)
        Next
    End Sub

    ' InitialiseSimulation (run by Go) put the static correlation tables on the three parameter
    ' sheets and the static deal on Simulation Parameters; read back as Save portfolio writes them.
    ' The corporate sheet shows cv and sv, the ABS and PF sheets av, the first four tables all.
    <Fact>
    Public Sub InitialiseSimulationLoadsTheStaticData()
        Dim file As String = Path.GetTempFileName()
        opened.Process.saveDataToXML(file)
        Dim saved As New VBAdaptor.pvXML.IOData
        VBAdaptor.pvXML.xmlUtils.UnserialiseMe(saved, file)
        IO.File.Delete(file)
        For Each table In GetType(VBAdaptor.pvXML.IODataCorrel).GetProperties()
            Dim shown As Func(Of VBAdaptor.pvXML.CEL, String) = Function(c) c.s & If(table.Name Like "CTbl[AP][BF]*", "", " " & CDbl(c.cv) & " " & CDbl(c.sv)) & If(table.Name Like "CTblCorp*", "", " " & CDbl(c.av))
            Assert.Equal(CType(table.GetValue(opened.StaticData.Correl), VBAdaptor.pvXML.CEL()).Select(shown), CType(table.GetValue(saved.Correl), VBAdaptor.pvXML.CEL()).Select(shown))
        Next
        Assert.Equal(opened.StaticData.Para.TransactionName.v, saved.Para.TransactionName.v)
        Assert.Equal(opened.StaticData.Para.NumTrials.v, saved.Para.NumTrials.v)
    End Sub

    ' The criteria sheets hold the CSV lines their loaders pick: the first picked line of each file
    ' is the first row below its block's name (Criteria_PD numbers its rows in the column before).
    <Theory>
    <InlineData("Criteria_PD", "statDataPDInputStart", "DEFAULT_PROBABILITIES_BASE.csv", 3, 1)>
    <InlineData("Criteria_PD", "statDataPDOutputStart", "CORPORATE_CONFIDENCE_INTERVALS.csv", 3, 1)>
    <InlineData("Criteria_RR", "statDataRRABSSeniorStart", "ABS_RECOVERY_RATES.csv", 3, 0)>
    <InlineData("Criteria_RR", "statDataRRABSNonSeniorStart", "ABS_RECOVERY_RATES.csv", 97, 0)>
    <InlineData("Criteria_RR", "statDataRRMVDCMCLStart", "SME_MVDS_CMCL_POST2010.csv", 9, 0)>
    <InlineData("Criteria_RR", "statDataRRCorpStart", "CORPORATE_RECOVERY_RATES.csv", 78, 0)>
    <InlineData("Criteria_RR", "statDataRRRatingStart", "RATING_RECOVERY_RATES.csv", 2, 0)>
    <InlineData("Criteria_SME", "statDataSMENACECodesStart", "NACE_CODE_CORP_INDUSTRY_MAP.csv", 2, 0)>
    Public Sub CriteriaSheetsHoldTheCsvLines(sheet As String, name As String, csv As String, line As Integer, col As Integer)
        Dim lines() As String = IO.File.ReadAllLines(Path.Combine(Model.BinDir, "..", "staticdata", "CSV", csv))
        Dim fields() As String = lines(line).Split(","c).Take(lines(0).Split(","c).Length).ToArray()
        Assert.Equal(fields, fields.Select(Function(f, i) CStr(opened.Cell(sheet, name, 1, col + i).Value)))
    End Sub

    ' Clear portfolios empties the portfolio sheets; Example portfolios fills each with the static
    ' example's assets of its type, and the PF issuers' local regions give the sovereign rows.
    <Fact>
    Public Sub ExamplePortfoliosFillEachPortfolioSheet()
        opened.Click("Clear portfolios")
        Assert.Equal({0, 0, 0, 0}, opened.Assets())
        opened.Click("Example portfolios")
        Dim types = opened.StaticData.Ptfl.Asst.Select(Function(a) a.Ain.AType.v).ToList
        Assert.Equal({"corporate", "structured finance", "pf", "corpsme"}.Select(Function(t) types.Where(Function(x) x = t).Count()), opened.Assets())
        Assert.NotNull(opened.Cell("PF Portfolio", "PFSovName", 1, 0).Value)
    End Sub

    ' A correlation on the Corporate and on the ABS Parameters sheet, and the number of simulations.
    Private Function Edited() As Excel.Range()
        Return {opened.Cell("Corporate Parameters", "GlobalBaseCorpStart", 0, 2), opened.Cell("ABS Parameters", "GlobalBaseABSStart", 0, 2),
                opened.Cell("Simulation Parameters", "SimParamNumberSimulations", 0, 1)}
    End Function

    ' Reset defaults on this sheet puts back its static values only; on all, every sheet's.
    <Fact>
    Public Sub ResetDefaultsThisSheetAndAll()
        Dim cells() As Excel.Range = Edited()
        Dim defaults() As Double = cells.Select(Function(c) CDbl(c.Value)).ToArray()
        For Each c In cells
            c.Value = 0.5
        Next
        opened.Click("Reset defaults: this sheet", "Corporate Parameters")
        Assert.Equal({defaults(0), 0.5, 0.5}, cells.Select(Function(c) CDbl(c.Value)))
        opened.Click("Reset defaults: all")
        Assert.Equal(defaults, cells.Select(Function(c) CDbl(c.Value)))
    End Sub

    ' Set to zero: these sheets' Zero leaves the block as last read, which is written back: an edit
    ' not yet read goes on this sheet, and on all the correlation sheets but not on Simulation
    ' Parameters.
    <Fact>
    Public Sub SetToZeroThisSheetAndAll()
        Dim cells() As Excel.Range = Edited()
        Dim read() As Double = cells.Select(Function(c) CDbl(c.Value)).ToArray()
        For Each c In cells
            c.Value = 0.5
        Next
        opened.Click("Set to zero: this sheet", "Corporate Parameters")
        Assert.Equal({read(0), 0.5, 0.5}, cells.Select(Function(c) CDbl(c.Value)))
        opened.Click("Set to zero: all")
        Assert.Equal({read(0), read(1), 0.5}, cells.Select(Function(c) CDbl(c.Value)))
        cells(2).Value = read(2)
    End Sub

    ' Clear on this sheet empties its block only; clear all empties every sheet's (Reset defaults
    ' brings the static data back).
    <Fact>
    Public Sub ClearThisSheetAndAll()
        Dim cells() As Excel.Range = Edited()
        opened.Click("Clear: this sheet", "Corporate Parameters")
        Assert.Null(cells(0).Value)
        Assert.NotNull(cells(1).Value)
        opened.Click("Clear: all")
        Assert.Null(cells(1).Value)
        For Each sheet In {"Corporate Parameters", "ABS Parameters", "PF Parameters"}
            opened.Click("Reset defaults: this sheet", sheet)
        Next
    End Sub

End Class
