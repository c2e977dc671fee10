Imports Microsoft.Office.Interop
Imports VBAdaptor.DataModel.Wrappers.WrapperFactory
Imports VBAdaptor.Processes

Public Class CashflowReportTests

    Private Shared ReadOnly BinDir As String = Path.GetDirectoryName(GetType(VBAdaptor.SimPara).Assembly.Location)
    Private Shared ReadOnly Ratings() As String = {"AAA", "AA+", "AA", "AA-", "A+", "A", "A-", "BBB+", "BBB", "BBB-", "BB+", "BB", "BB-", "B+", "B", "B-", "CCC", "MEAN"}

    ' The model workbook bound to a simulation process, with given results in the Simulation
    ' Summary (RDR 1%, 2%, ... down the ratings, RRR 40%, 5% of the defaults in each year after
    ' the first) and the corporate portfolio's WAL in months on Corp Stats.
    Private Shared Function Start(ByRef wb As Excel.Workbook, Optional wal As Double = 58) As SimulationProcess
        VBAdaptor.globalData.ValidationData.Instance.Destruct()
        VBAdaptor.globalData.AssumptionsData.Instance.Destruct()
        VBAdaptor.globalData.ValidationData.Instance.SetResiGlobalLocation(Path.GetFullPath(Path.Combine(BinDir, "..", "..", "stubs", "ResiGlobal")))
        wb = New Excel.Application().Workbooks.Open(Path.Combine(BinDir, "Resources", "Excel", "GallemexPCMStandard.xls"), ReadOnly:=True)
        Dim sp As New SimulationProcess(wb, BinDir)
        Dim io As New VBAdaptor.pvXML.IOData With {
            .OutRiskMeasures = New VBAdaptor.pvXML.IODataOutRiskMeasures With {
                .RatScenOut = Ratings.Select(Function(r, i) New VBAdaptor.pvXML.RatScenOut With {.Rat = r, .RDR = 0.01D * (i + 1), .RRR = 0.4D}).ToArray()},
            .OutDefaultTiming = Enumerable.Range(1, 19).Select(Function(y) New VBAdaptor.pvXML.Pair With {.i = y, .v = 0.05D}).ToArray()}
        Dim summary As VBAdaptor.DataModel.Wrappers.WrapperBase = sp.GetWrapper(ExcelWrappers.OutputSimulationSummary)
        summary.ReadFromXML(io)
        summary.Publish()
        Dim corp As Excel.Range = Sheet(wb, "Corp Stats").Range("OutStatCorpPtflPropsStart")
        corp.Offset(0, 1).Value = 1000000
        corp.Offset(7, 1).Value = wal
        Return sp
    End Function

    Private Shared Function Sheet(wb As Excel.Workbook, name As String) As Excel.Worksheet
        Return CType(wb.Worksheets(name), Excel.Worksheet)
    End Function

    ' Column col of the named area's rows below its marker (row 1 to n), as Doubles.
    Private Shared Function Column(wb As Excel.Workbook, name As String, n As Integer, Optional col As Integer = 0) As Double()
        Dim start As Excel.Range = Sheet(wb, "Simulation Summary").Range(name)
        Return Enumerable.Range(1, n).Select(Function(i) CDbl(start.Offset(i, col).Value)).ToArray()
    End Function

    Private Shared Function Cell(wb As Excel.Workbook, name As String) As Object
        Return Sheet(wb, "Simulation Summary").Range(name).Offset(0, 1).Value
    End Function

    Private Shared Sub Near(expected As IEnumerable(Of Double), actual As IEnumerable(Of Double))
        Assert.Equal(expected.Count(), actual.Count())
        Assert.All(expected.Zip(actual, Function(e, a) Math.Abs(e - a)), Sub(d) Assert.True(d < 0.0000000001))
    End Sub

    Private Shared ReadOnly Rdr() As Double = Ratings.Select(Function(r, i) CDbl(0.01D * (i + 1))).ToArray()

    Private Shared Function Csv(name As String) As String()
        Return File.ReadAllLines(Path.Combine(BinDir, "..", "staticdata", "CSV", name)).Skip(2).ToArray()
    End Function

    ' Load SME cash-flow assumptions: the static data's cure rate, tiers, time to recovery,
    ' year-one haircuts and CPR cases fill their cells.
    <Fact>
    Public Sub LoadSmeAssumptionsFillsTheCells()
        Dim wb As Excel.Workbook = Nothing
        Dim sp As SimulationProcess = Start(wb)
        Assert.Empty(sp.LoadAssumptionsSME())
        Assert.Equal({0.5, 2.0, 0.25, 0.5, 0.05, 0.25}, {"CFI_CureRate", "CFI_Time_To_Recovery", "CFI_DTVYearOneHC_Stress1", "CFI_DTVYearOneHC_Stress2", "CFI_CPRAss_BaseCase", "CFI_CPRAss_StressedCase"}.Select(Function(n) CDbl(Cell(wb, n))))
        Assert.Equal(0.25, Column(wb, "CFI_CRTiers", 18)(0))
        Assert.Equal(1.0, Column(wb, "CFI_CRTiers", 18)(17))
    End Sub

    ' SME cash-flow inputs from the results and the loaded assumptions: cured RDR, recovery lags
    ' over five tiers of the time to recovery, stressed default timing vectors and the CPR steps.
    <Fact>
    Public Sub GenerateSmeInputsFillsTheCells()
        Dim wb As Excel.Workbook = Nothing
        Dim sp As SimulationProcess = Start(wb)
        sp.LoadAssumptionsSME()
        Assert.Empty(sp.GenerateCFInputsSME())

        Assert.Equal(Rdr, Column(wb, "CFI_InputRDR", 18))
        Assert.All(Column(wb, "CFI_InputRRR", 18), Sub(v) Assert.Equal(0.4, v))
        Dim tiers() As Double = Column(wb, "CFI_CRTiers", 18)
        Near(Rdr.Select(Function(v, i) Math.Round(v * (1 - 0.5 * tiers(i)), 6)), Column(wb, "CFI_CuredRDR", 18))
        Assert.Equal({5.0, 10, 14, 19, 24}, Enumerable.Range(0, 5).Select(Function(j) CDbl(Sheet(wb, "Simulation Summary").Range("CFI_RecLagStart").Offset(3, 1 + j).Value)))

        ' Base vector 10% then 5% a year; stress 1 cuts year one by 25% and spreads the rest pro rata.
        Dim base() As Double = Column(wb, "CFI_DTV_Base", 19)
        Dim stress1() As Double = Column(wb, "CFI_DTV_Stress1", 19)
        Assert.Equal(0.1, base(0), 6)
        Assert.Equal(0.075, stress1(0), 6)
        Assert.Equal(0.05 * 0.925 / 0.9, stress1(1), 6)
        Assert.Equal(1.0, stress1.Sum(), 6)
        Assert.Equal(0.05, Column(wb, "CFI_DTV_Stress2", 19)(0), 6)

        Dim high() As Double = Column(wb, "CFI_HighPrepayments", 18)
        Assert.Equal(0.25, high(0), 6)
        Assert.Equal(0.05 + 0.2 / 14, high(13), 6)
        Assert.Equal({0.05, 0.05, 0.05, 0.05}, high.Skip(14))
    End Sub

    ' CLO cash-flow inputs (EMEA and US): RDR and RRR from the results, recovery timing from the
    ' region's CSV rows with all recovery in the first tier, timing vectors from the WAL's row.
    <Theory>
    <InlineData(False, "eu")>
    <InlineData(True, "us")>
    Public Sub GenerateCloInputsFillsTheCells(isUS As Boolean, region As String)
        Dim wb As Excel.Workbook = Nothing
        Dim sp As SimulationProcess = Start(wb)
        Assert.Empty(sp.LoadAssumptionsCLO())
        Assert.Empty(sp.GenerateCFInputsCLO(isUS))

        Assert.Equal(Rdr, Column(wb, "CFI_InputRDR", 18))
        Assert.Equal(Rdr, Column(wb, "CFI_CuredRDR", 18))
        Assert.All(Column(wb, "CFI_CRTiers", 18), Sub(v) Assert.Equal(0.0, v))
        Dim lags() As String = Csv("CFM_INPUTS_RECOVERY_TIMING_CORP.csv").First(Function(l) l.StartsWith("cfi_rt_ll_clo_" & region & "_bbb,")).Split(","c).Skip(1).ToArray()
        Dim bbb As Excel.Range = Sheet(wb, "Simulation Summary").Range("CFI_RecLagStart").Offset(8, 1)
        Assert.Equal(lags.Select(Function(s) CDbl(s)), Enumerable.Range(0, lags.Length).Select(Function(j) CDbl(bbb.Offset(0, j).Value)))
        Dim warr As Excel.Range = Sheet(wb, "Simulation Summary").Range("CFI_RecVectorStart").Offset(8, 1)
        Assert.Equal({1.0, 0.0}, {CDbl(warr.Value), CDbl(warr.Offset(0, 1).Value)})
        Assert.All(Column(wb, "CFI_HighPrepayments", 18), Sub(v) Assert.Equal(0.0, v))
    End Sub

    ' Default timing vectors by WAL bucket: WAL/12 rounded to half years (halves to even), times
    ' 10, held within 10..140, picks the front, mid and back loaded rows.
    <Theory>
    <InlineData(58, 50)>
    <InlineData(15, 10)>
    <InlineData(3, 10)>
    <InlineData(400, 140)>
    Public Sub DefaultTimingVectorsFollowTheWalBucket(wal As Double, key As Integer)
        Dim wb As Excel.Workbook = Nothing
        Dim sp As SimulationProcess = Start(wb, wal)
        sp.LoadAssumptionsCLO()
        Assert.Empty(sp.GenerateCFInputsCLO(False))
        For Each pair In {("CFI_DTV_Base", "FRONT"), ("CFI_DTV_Stress1", "MID"), ("CFI_DTV_Stress2", "BACK")}
            Dim row() As Double = Csv("CFM_INPUTS_DEFAULT_" & pair.Item2 & "_TIMING_CORP.csv").First(Function(l) l.StartsWith(key & ",")).Split(","c).Skip(1).Select(Function(s) CDbl(s)).ToArray()
            Near(row, Column(wb, pair.Item1, row.Length))
        Next
    End Sub

    ' Cure-rate tiering: cured RDR = RDR x (1 - cure rate x tier), per rating row; a tier of 0 keeps
    ' the RDR and a full cure of a full tier takes it to 0.
    <Fact>
    Public Sub CuredRdrFollowsTheTiers()
        Dim wb As Excel.Workbook = Nothing
        Dim sp As SimulationProcess = Start(wb)
        sp.LoadAssumptionsSME()
        Dim ws As Excel.Worksheet = Sheet(wb, "Simulation Summary")
        ws.Range("CFI_CureRate").Offset(0, 1).Value = 1
        ws.Range("CFI_CRTiers").Offset(1, 0).Value = 0
        ws.Range("CFI_CRTiers").Offset(2, 0).Value = 1
        ws.Range("CFI_CRTiers").Offset(3, 0).Value = 0.3
        Assert.Empty(sp.GenerateCFInputsSME())
        Near({0.01, 0.0, 0.021}, Column(wb, "CFI_CuredRDR", 3))
    End Sub

    ' The SME inputs need the assumptions: with the cure rate blank the run reports that cell on
    ' Simulation Summary and fills nothing.
    <Fact>
    Public Sub SmeInputsWithoutAssumptionsReportTheCell()
        Dim wb As Excel.Workbook = Nothing
        Dim sp As SimulationProcess = Start(wb)
        sp.LoadAssumptionsSME()
        Dim cure As Excel.Range = Sheet(wb, "Simulation Summary").Range("CFI_CureRate").Offset(0, 1)
        cure.Value = Nothing
        Dim reports As List(Of VBAdaptor.pvUtilities.ValidationErrorReport) = sp.GenerateCFInputsSME()
        Dim first As Excel.Range = Sheet(wb, "Simulation Summary").Range("SimSummaryFirstCell")
        Assert.Equal({(cure.Row - first.Row) & "," & (cure.Column - first.Column)}, reports.Single().BadCells.Select(Function(c) c.Row & "," & c.Col))
        Assert.Contains("Simulation Summary", VBAdaptor.pvUtilities.ProcessInvalidList(wb, reports, 7))
        Assert.Null(Sheet(wb, "Simulation Summary").Range("CFI_CuredRDR").Offset(1, 0).Value)
    End Sub

    ' Generate report (batch form): a .doc holding the stats sections with the results table and the
    ' stats table, and the cash-flow model inputs.
    <Fact>
    Public Sub GenerateReportWritesTheSummaryAndStatsTables()
        Dim wb As Excel.Workbook = Nothing
        Dim sp As SimulationProcess = Start(wb)
        sp.LoadAssumptionsCLO()
        sp.GenerateCFInputsCLO(False)
        Dim doc As String = Path.Combine(Path.GetTempPath(), "pcmreport_" & Guid.NewGuid().ToString("N") & ".doc")
        Try
            sp.GenerateReport(False, doc)
            Dim text As String = File.ReadAllText(doc)
            Assert.Contains("Corp Stats", text)
            Assert.Contains("AAA" & vbTab, text)
            Assert.Contains("1000000", text)
            Assert.Contains("Cashflow Model Inputs", text)
            Assert.Contains("Cure rate tiers", text)
        Finally
            File.Delete(doc)
        End Try
    End Sub

End Class
