Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

' The program as a user starts it: its window on a UI thread of its own, Go with Large Corporates,
' ABS and PF, on the example portfolios with an evaluation date. Dialogs are answered from a timer:
' those a test expects with its answer, any other message box with its No/Cancel (else OK) button,
' its text kept in Messages.
Public Class ProgramFixture
    Implements IDisposable

    Public ReadOnly Form As GUI.pvModelChoice
    Public ReadOnly Xl As Excel.Application
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Labels As New List(Of String)
    Public CancelAtLabel As String
    Private ReadOnly expected_ As New List(Of Tuple(Of Func(Of Windows.Forms.Form, Boolean), Action(Of Windows.Forms.Form)))
    Private ReadOnly answered_ As New HashSet(Of Windows.Forms.Form)
    Private ReadOnly timer_ As Threading.Timer
    Private ReadOnly ended_ As New Threading.ManualResetEventSlim

    Public Sub New()
        Environment.SetEnvironmentVariable("FPCM_VERSION_SERVICE", "http://127.0.0.1:9")
        VBAdaptor.globalData.ValidationData.Instance.Destruct()
        timer_ = New Threading.Timer(AddressOf Answer, Nothing, 100, 100)
        Dim shown As New Threading.ManualResetEventSlim
        WindowsFormsSynchronizationContext.AutoInstall = False
        Dim loop_ As New Threading.Thread(Sub()
                                              Dim f As New GUI.pvModelChoice()
                                              Threading.SynchronizationContext.SetSynchronizationContext(New OwnThread(f))
                                              AddHandler f.Shown, Sub() shown.Set()
                                              Application.Run(f)
                                          End Sub)
        loop_.SetApartmentState(Threading.ApartmentState.STA)
        loop_.IsBackground = True
        loop_.Start()
        shown.Wait()
        Form = CType(Application.OpenForms("pvModelChoice"), GUI.pvModelChoice)
        Xl = CType(Field(Form, "m_xlApp"), Excel.Application)
        AddHandler Form.Controls("progBarText").TextChanged, AddressOf LabelChanged
        Expect(Function(f) TypeOf f Is VBAdaptor.AssetTypeSelect,
               Sub(f)
                   For Each c In {"CheckBox_LCorp", "CheckBox_ABS", "CheckBox_PF"}
                       CType(f.Controls(c), CheckBox).Checked = True
                   Next
                   Call CType(f.Controls("initialiseModel"), Button).PerformClick()
               End Sub)
        Ui(Sub() Call CType(Form.Controls("initialiseModel"), Button).PerformClick())
        If Messages.Count > 0 Then Throw New Exception(String.Join(vbLf, Messages))
        Dim model As VBAdaptor.pvApp = CType(Field(Form, "m_pvApp"), VBAdaptor.pvApp)
        AddHandler model.SimulationEndEvent, Sub() ended_.Set()
        Click("Portfolio", "Example portfolios")
        Sheet("Simulation Parameters").Range("SimParamEvaluationDate").Offset(0, 1).Value = New Date(2024, 6, 30)
    End Sub

    ' Mono's WindowsFormsSynchronizationContext posts to the thread that made the first one, in a
    ' test run maybe another test's; the UI thread here posts to its own window, as the program's
    ' one UI thread does, so a run's end comes back to it.
    Private Class OwnThread
        Inherits Threading.SynchronizationContext
        Private ReadOnly window_ As Control

        Public Sub New(window As Control)
            window_ = window
        End Sub

        Public Overrides Sub Post(d As Threading.SendOrPostCallback, state As Object)
            window_.BeginInvoke(d, state)
        End Sub

        Public Overrides Sub Send(d As Threading.SendOrPostCallback, state As Object)
            window_.Invoke(d, state)
        End Sub

        Public Overrides Function CreateCopy() As Threading.SynchronizationContext
            Return Me
        End Function
    End Class

    ' A private field (a WithEvents one by its backing field).
    Private Shared Function Field(o As Object, name As String) As Object
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Return If(o.GetType().GetField(name, flags), o.GetType().GetField("_" & name, flags)).GetValue(o)
    End Function

    Public Function Sheet(name As String) As Excel.Worksheet
        Return CType(Xl.ActiveWorkbook.Worksheets(name), Excel.Worksheet)
    End Function

    Public Sub Ui(act As Action)
        Form.Invoke(act)
    End Sub

    Public Sub Expect(match As Func(Of Windows.Forms.Form, Boolean), act As Action(Of Windows.Forms.Form))
        SyncLock expected_
            expected_.Add(Tuple.Create(match, act))
        End SyncLock
    End Sub

    ' The message box whose text holds part is answered with the button so captioned.
    Public Sub ExpectMessage(part As String, button As String)
        Expect(Function(f) MessageText(f).Contains(part), Sub(f) f.Controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick())
    End Sub

    ' The file dialog with this title is answered with these files.
    Public Sub ExpectFiles(title As String, ParamArray files() As String)
        Expect(Function(f) f.Text = title,
               Sub(f)
                   f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = String.Join(" ", files.Select(Function(p) """" & p & """"))
                   Call CType(f.AcceptButton, Button).PerformClick()
               End Sub)
    End Sub

    Public ReadOnly Property Pending As Integer
        Get
            SyncLock expected_
                Return expected_.Count
            End SyncLock
        End Get
    End Property

    Private Shared Function MessageText(f As Windows.Forms.Form) As String
        If f.GetType().Name <> "MessageBoxForm" Then Return ""
        Return CStr(Field(f, "msgbox_text"))
    End Function

    ' The open forms, read while other threads open and close them.
    Private Shared Function OpenForms() As List(Of Windows.Forms.Form)
        Do
            Try
                Return Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Function

    Private Sub Answer(state As Object)
        SyncLock answered_
            For Each f As Windows.Forms.Form In OpenForms()
                If Not f.Visible OrElse answered_.Contains(f) Then Continue For
                Dim act As Action(Of Windows.Forms.Form) = Nothing
                SyncLock expected_
                    Dim e = expected_.FirstOrDefault(Function(x) x.Item1(f))
                    If e IsNot Nothing Then expected_.Remove(e) : act = e.Item2
                End SyncLock
                If act Is Nothing AndAlso MessageText(f) <> "" Then
                    SyncLock Messages
                        Messages.Add(MessageText(f))
                    End SyncLock
                    act = Sub(x) Call CType(If(x.CancelButton, x.AcceptButton), Button).PerformClick()
                End If
                If act IsNot Nothing Then
                    answered_.Add(f)
                    f.BeginInvoke(act, f)
                End If
            Next
        End SyncLock
    End Sub

    Private Sub LabelChanged(sender As Object, e As EventArgs)
        Dim text As String = CType(sender, Control).Text
        Labels.Add(text)
        If CancelAtLabel IsNot Nothing AndAlso text = CancelAtLabel Then
            CancelAtLabel = Nothing
            ExpectMessage("Cancel simulation?", "OK")
            Call CType(Form.Controls("cancelRun"), Button).PerformClick()
        End If
    End Sub

    ' Clicks a toolbar entry of a popup on the UI thread; with wait, waits for the run it starts
    ' to end and for any message box that follows to be answered.
    Public Sub Click(popup As String, caption As String, Optional wait As Boolean = False)
        ended_.Reset()
        Dim bar = Xl.CommandBars("GallemexPCMStandard.xls")
        Ui(Sub() Call CType(CType(bar.Controls(popup), CommandBarPopup).Controls(caption), CommandBarButton).Execute())
        If wait Then Assert.True(ended_.Wait(60000), "the run did not end")
        Ui(Sub()
           End Sub)
        While OpenForms().Any(Function(f) MessageText(f) <> "")
            Threading.Thread.Sleep(50)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer_.Dispose()
        Ui(Sub() Form.Close())
        Environment.SetEnvironmentVariable("FPCM_VERSION_SERVICE", Nothing)
        WindowsFormsSynchronizationContext.AutoInstall = True
    End Sub
End Class

Public Class RunJobsTests
    Implements IClassFixture(Of ProgramFixture), IDisposable

    Private ReadOnly m As ProgramFixture
    Private ReadOnly dir_ As String = Path.Combine(Path.GetTempPath(), "pcmjobs_" & Guid.NewGuid().ToString("N"))

    Public Sub New(fixture As ProgramFixture)
        m = fixture
        SyncLock m.Messages
            m.Messages.Clear()
        End SyncLock
        m.Labels.Clear()
        Directory.CreateDirectory(dir_)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir_, True)
    End Sub

    Private Function Cell(sheet As String, name As String, Optional row As Integer = 0, Optional col As Integer = 0) As Object
        Return m.Sheet(sheet).Range(name).Offset(row, col).Value
    End Function

    ' Rating, CI, RDR, RRR and RLR of the summary's rows by rating (0 AAA ... 16 CCC, 17 MEAN).
    Private Function RiskMeasure(row As Integer) As Object()
        Return Enumerable.Range(0, 5).Select(Function(j) Cell("Simulation Summary", "Notes_RatingStart", row, j)).ToArray()
    End Function

    Private Sub NoMessages()
        Assert.True(m.Messages.Count = 0, String.Join(vbLf, m.Messages))
        Assert.Equal(0, m.Pending)
    End Sub

    ' Run simulation: the GUI's bar shows the trials and the statistics step; the summary's risk
    ' measures by rating, the default distribution, each type's stats sheet, Portfolio Stats and
    ' the portfolios' output columns fill.
    <Fact>
    Public Sub RunSimulationFillsTheResults()
        m.Click("Run", "Run simulation", True)
        NoMessages()
        Assert.Contains("Simulating [ 0% ]", m.Labels)
        Assert.Contains("Simulating [ 98% ]", m.Labels)
        Assert.Contains("Calculating statistics...", m.Labels)

        Assert.False(String.IsNullOrEmpty(CStr(Cell("Simulation Summary", "SimSumTimeStamp"))))
        Dim aaa = RiskMeasure(0), mean = RiskMeasure(17)
        Assert.Equal({"AAA", "CCC", "MEAN"}, {aaa(0), RiskMeasure(16)(0), mean(0)})
        Assert.True(CDbl(mean(2)) > 0 AndAlso CDbl(mean(4)) > 0 AndAlso CDbl(aaa(2)) > CDbl(mean(2)))
        Assert.Equal(1.0, Enumerable.Range(1, 20).Sum(Function(i) CDbl(If(Cell("Distribution Outputs", "out_number", i, 1), 0.0))), 3)
        Dim stats = {("Corp Stats", "OutStatCorp"), ("ABS Stats", "OutStatABS"), ("PF Stats", "OutStatPF"), ("Portfolio Stats", "OutStatALL")}
        Dim notionals = stats.Select(Function(s) CDbl(Cell(s.Item1, s.Item2 & "PtflPropsStart", 0, 1))).ToArray()
        Assert.True(notionals(0) > 0 AndAlso notionals(1) > 0 AndAlso notionals(2) > 0)
        Assert.Equal(notionals(0) + notionals(1) + notionals(2), notionals(3))
        Assert.All(stats, Sub(s) Assert.True(CDbl(Cell(s.Item1, s.Item2 & "EL", 1)) > 0, s.Item1))
        Assert.All({"Corporate Portfolio|Corp", "ABS Portfolio|ABS", "PF Portfolio|PF"},
                   Sub(p) Assert.True(CDbl(Cell(p.Split("|"c)(0), p.Split("|"c)(1) & "OneYearPDOut", 1)) > 0, p))
    End Sub

    ' Calculate statistics: the same path without trials; the stats follow a changed notional and
    ' the summary's risk measures stay empty, as the engine writes none for it.
    <Fact>
    Public Sub CalculateStatisticsFillsTheStatsOnly()
        Dim notional As Excel.Range = m.Sheet("Corporate Portfolio").Range("CorpMasterNotional")
        Dim was As Object = notional.Offset(1, 0).Value
        notional.Offset(1, 0).Value = CDbl(was) + 5000000
        Try
            m.Click("Run", "Calculate statistics", True)
            NoMessages()
            Assert.DoesNotContain("Simulating [ 50% ]", m.Labels)
            Assert.Contains("Calculating statistics...", m.Labels)
            Dim total As Double = Enumerable.Range(1, 100).Sum(Function(i) CDbl(If(notional.Offset(i, 0).Value, 0.0)))
            Assert.Equal(total, CDbl(Cell("Corp Stats", "OutStatCorpPtflPropsStart", 0, 1)))
            Assert.True(CDbl(Cell("PF Stats", "OutStatPFEL", 1)) > 0)
            Assert.Null(Cell("Simulation Summary", "Notes_RatingStart", 17, 2))
        Finally
            notional.Offset(1, 0).Value = was
        End Try
    End Sub

    ' Cancel during a run asks "Cancel simulation?"; the trials stop at the next progress call, and
    ' the statistics and the risk measures of the trials done still fill.
    <Fact>
    Public Sub CancelStopsTheTrialsAndStillFillsTheStatistics()
        m.CancelAtLabel = "Simulating [ 50% ]"
        m.Click("Run", "Run simulation", True)
        NoMessages()
        Assert.Contains("Cancelled, calculating statistics...", m.Labels)
        Assert.DoesNotContain("Simulating [ 51% ]", m.Labels)
        Assert.DoesNotContain("Calculating statistics...", m.Labels)
        Assert.True(CDbl(RiskMeasure(17)(2)) > 0)
        Assert.True(CDbl(Cell("Corp Stats", "OutStatCorpPtflPropsStart", 0, 1)) > 0)
        Assert.True(CDbl(Cell("PF Stats", "OutStatPFEL", 1)) > 0)
    End Sub

    Private Function Save(caption As String, title As String, file As String) As String
        Dim p As String = Path.Combine(dir_, file)
        m.ExpectFiles(title, p)
        m.Click("Portfolio", caption)
        NoMessages()
        Return p
    End Function

    ' Save portfolio writes the inputs and results; Load portfolio of that file fills the cleared
    ' sheets again, an ABS amortisation year left blank included, and they save to the same file.
    ' Save PCM file validates and writes.
    <Fact>
    Public Sub SaveAndLoadRoundTrip()
        m.Click("Run", "Run simulation", True)
        Dim amortisation As Excel.Range = m.Sheet("ABS Portfolio").Range("ABSAmortisationStart").Offset(1, 1)
        amortisation.Value = Nothing
        amortisation.Offset(0, 1).Value = 0.5
        ' every one of the 1000 default-count rows filled
        m.Sheet("Distribution Outputs").Range("out_number").Offset(1, 1).Resize(1000, 1).Value = 0.001
        Dim saved As String = Save("Save portfolio", "SaveAs .xml", "example.xml")
        Dim text As String = File.ReadAllText(saved)
        Assert.Contains("<OutRiskMeasures>", text)
        Dim mean = RiskMeasure(17)
        m.Click("Defaults", "Clear: all")
        Assert.Null(Cell("Corporate Portfolio", "CorpAssetId", 1))
        Assert.Null(RiskMeasure(17)(2))

        m.ExpectFiles("Select input files", saved)
        m.Click("Portfolio", "Load portfolio")
        NoMessages()
        Assert.NotNull(Cell("Corporate Portfolio", "CorpAssetId", 1))
        Assert.Equal({Nothing, 0.5}, {amortisation.Value, amortisation.Offset(0, 1).Value})
        Assert.Equal(mean, RiskMeasure(17))
        Assert.Equal(0.001, CDbl(Cell("Distribution Outputs", "out_number", 1000, 1)))
        Assert.True(CDbl(Cell("Corp Stats", "OutStatCorpPtflPropsStart", 0, 1)) > 0)
        ' The same but for the case of the n/a placeholders and an empty attribute left out.
        Dim again As String = File.ReadAllText(Save("Save portfolio", "SaveAs .xml", "again.xml"))
        Assert.Equal(text.Replace(" LargstIndustByOblg=""""", ""), again, ignoreCase:=True)

        Assert.StartsWith("<?xml", File.ReadAllText(Save("Save PCM file", "SaveAs .pcm", "example.pcm")))
    End Sub

    ' Load portfolio of two files runs a batch: each is loaded, run and saved with a time stamp
    ' beside it, their risk measures go to aResults.csv beside the first. The next Run
    ' simulation is a single run again.
    <Fact>
    Public Sub BatchOfTwoFilesWritesEachOutputAndTheResults()
        Dim a As String = Save("Save portfolio", "SaveAs .xml", "a.xml")
        Dim b As String = Path.Combine(dir_, "b.pcm")
        Dim text As String = File.ReadAllText(a)
        Dim at As Integer = text.IndexOf("<ParVal v=""") + 12
        File.WriteAllText(b, text.Insert(at, "9"))

        m.ExpectFiles("Select input files", a, b)
        m.ExpectMessage("Do you want to generate a report", "No")
        m.Click("Portfolio", "Load portfolio", True)
        NoMessages()
        Dim outputs = Directory.GetFiles(dir_, "*_d*").Select(Function(p) Path.GetFileName(p)).OrderBy(Function(p) p).ToList()
        Assert.Equal(2, outputs.Count)
        Assert.Matches("^a_d\d+m\d+y\d+_h\d+m\d+s\d+\.xml$", outputs(0))
        Assert.Matches("^b_d.*\.pcm$", outputs(1))
        Assert.All(outputs, Sub(o) Assert.Contains("<OutRiskMeasures>", File.ReadAllText(Path.Combine(dir_, o))))
        Dim blocks = File.ReadAllText(Path.Combine(dir_, "aResults.csv")).Split({"Rating,CI Level"}, StringSplitOptions.None)
        Assert.Equal(3, blocks.Length)
        Assert.NotEqual(blocks(1).Substring(blocks(1).IndexOf(vbLf)), blocks(2).Substring(blocks(2).IndexOf(vbLf)))

        m.Click("Run", "Run simulation", True)
        NoMessages()
        Assert.Equal(2, Directory.GetFiles(dir_, "*_d*").Length)
        Assert.Contains("Calculating statistics...", m.Labels)
    End Sub

End Class
