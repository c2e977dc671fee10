Public Class ValidationTests

    Private Shared Function Pair(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As VBAdaptor.PcmTypes.CoordinatePair
        Return New VBAdaptor.PcmTypes.CoordinatePair(New VBAdaptor.PcmTypes.XlCoordinate(r1, c1), New VBAdaptor.PcmTypes.XlCoordinate(r2, c2))
    End Function

    Private Shared Function Cells(bad As Collection) As String
        Return String.Join(" ", bad.Cast(Of VBAdaptor.PcmTypes.XlCoordinate).Select(Function(c) c.Row & "," & c.Col))
    End Function

    ' A correlation lies strictly between -1 and 1 and is not 0; rows without a name are not checked.
    <Fact>
    Public Sub CorrelationsOutsideTheOpenRangeAreReported()
        Dim data(,) As Object = {{"Europe", 1, 0.3, 0.2}, {"Asia", 2, 1.0, 0.2}, {"Africa", 3, 0.0, 0.2},
                                 {"Americas", 4, "x", 0.2}, {"Oceania", 5, Nothing, 0.2}, {Nothing, 6, 7.0, 0.2}}
        Dim bad As New Collection
        VBAdaptor.pvUtilities.ValidateCorrelationsHelper(data, Pair(0, 0, 5, 3), bad, 2)
        Assert.Equal("1,2 2,2 3,2 4,2", Cells(bad))
    End Sub

    ' Each named row is compared with the static row of the same name (any case); the value compared
    ' is picked by k (1 sv, 2 cv); a name missing from the static table is marked too.
    <Fact>
    Public Sub ChangedCorrelationsAreMarkedAgainstStaticData()
        Dim tbl() As VBAdaptor.pvXML.CEL = {New VBAdaptor.pvXML.CEL With {.s = "Europe", .cv = 0.3D, .sv = 0.2D},
                                            New VBAdaptor.pvXML.CEL With {.s = "Asia", .cv = 0.4D, .sv = 0.5D}}
        Dim data(,) As Object = {{"EUROPE", 1, 0.3, 0.25}, {"Asia", 2, 0.41, 0.5}, {"Oceania", 3, 0.1, 0.1}}
        Dim cv As New Collection
        VBAdaptor.pvUtilities.CheckStaticCorrelationsHelper(data, Pair(0, 0, 2, 3), cv, 2, tbl, 2)
        Assert.Equal("1,2 2,2", Cells(cv))
        Dim sv As New Collection
        VBAdaptor.pvUtilities.CheckStaticCorrelationsHelper(data, Pair(0, 0, 2, 3), sv, 3, tbl, 1)
        Assert.Equal("0,3 2,3", Cells(sv))
    End Sub

    ' OCU cells: the rating stress is a PD, the minimum number of issuers whole, the basis listed,
    ' the rest not negative; blanks pass.
    <Fact>
    Public Sub OcuFieldRules()
        Dim keys() As String = {"OCURatingStress", "OCURRStress", "OCUCorrelStress", "OCUMinNumIssuers", "OCUIssSizeThres", "OCUSelectionBasis", "OCUAggNtlThreshold"}
        Dim areas As New Dictionary(Of String, VBAdaptor.PcmTypes.CoordinatePair)
        For i As Integer = 0 To keys.Length - 1
            areas.Add(keys(i) & "Corp", Pair(0, i, 0, i))
            areas.Add(keys(i) & "SME", Pair(1, i, 1, i))
        Next
        Dim data(,) As Object = {{0.02, 0.5, 0.1, 10, 1000000, "All", 0},
                                 {1.5, -0.1, Nothing, 2.5, "big", "Some", Nothing}}
        Dim bad As New Collection
        VBAdaptor.pvUtilities.ValidateOCUGroup(data, areas, "Corp", bad)
        VBAdaptor.pvUtilities.ValidateOCUGroup(data, areas, "SME", bad)
        Assert.Equal("1,0 1,1 1,3 1,4 1,5", Cells(bad))
    End Sub

    ' OCU cells are compared with the static parameters as loading would set them: a rating stress
    ' becomes its one-year PD, a missing aggregate threshold 0, other missing values are skipped.
    <Fact>
    Public Sub OcuFieldsDifferingFromStaticDataAreMarked()
        Dim areas As New Dictionary(Of String, VBAdaptor.PcmTypes.CoordinatePair) From {
            {"OCURatingStressABS", Pair(0, 0, 0, 0)}, {"OCURRStressABS", Pair(0, 1, 0, 1)},
            {"OCUSelectionBasisABS", Pair(0, 2, 0, 2)}, {"OCUAggNtlThresholdABS", Pair(0, 3, 0, 3)},
            {"OCUCorrelStressABS", Pair(0, 4, 0, 4)}}
        Dim pd As Double = VBAdaptor.globalData.ValidationData.Instance.GetMappingRatingsToOneYearPds()("bbb")
        Dim ics As New VBAdaptor.pvXML.TyICS With {
            .RatingStress = New VBAdaptor.pvXML.TyStr With {.v = "BBB"},
            .RRStress = New VBAdaptor.pvXML.TyDec With {.v = 0.1D},
            .SelectBasis = New VBAdaptor.pvXML.TyStr With {.v = "one"}}
        Dim same(,) As Object = {{pd, 0.1, "One", 0, 0.7}}
        Dim bad As New Collection
        VBAdaptor.pvUtilities.CheckOCUGroupEqualStatic(same, areas, "ABS", ics, bad)
        Assert.Equal(0, bad.Count)
        Dim changed(,) As Object = {{0.5, 0.1, "All", 5, 0.7}}
        VBAdaptor.pvUtilities.CheckOCUGroupEqualStatic(changed, areas, "ABS", ics, bad)
        Assert.Equal("0,0 0,2 0,3", Cells(bad))
    End Sub

    Private Shared ReadOnly BinDir As String = Path.GetDirectoryName(GetType(VBAdaptor.SimPara).Assembly.Location)

    ' The model workbook with the static example loaded into the sheet of the wrapper that make builds.
    Private Shared Function Load(ByRef wb As Microsoft.Office.Interop.Excel.Workbook, make As Func(Of Microsoft.Office.Interop.Excel.Workbook, VBAdaptor.DataModel.Wrappers.WrapperBase)) As VBAdaptor.DataModel.Wrappers.WrapperBase
        VBAdaptor.globalData.ValidationData.Instance.Destruct()
        Dim xl As New Microsoft.Office.Interop.Excel.Application
        wb = xl.Workbooks.Open(Path.Combine(BinDir, "Resources", "Excel", "GallemexPCMStandard.xls"), ReadOnly:=True)
        Dim io As New VBAdaptor.pvXML.IOData
        VBAdaptor.pvXML.xmlUtils.UnserialiseMe(io, Path.Combine(BinDir, "..", "staticdata", "XML", "StaticData.xml"))
        Dim w As VBAdaptor.DataModel.Wrappers.WrapperBase = make(wb)
        w.Initialise(io)
        Return w
    End Function

    ' The Validate job: the example portfolio reports nothing; a bad rating, a negative notional, an
    ' empty maturity and an empty issuer ID are reported by their coordinates, coloured, and their
    ' sheet is named.
    <Fact>
    Public Sub ValidateJobReportsBadCorporateCells()
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim w As VBAdaptor.DataModel.Wrappers.WrapperBase = Load(wb, Function(b) VBAdaptor.DataModel.Wrappers.CorporatePortfolio.MakeWrapper(b))
        VBAdaptor.globalData.ValidationData.Instance.SetAssetIDList(New List(Of String))
        Assert.Empty(w.Validate().BadCells)

        Dim ws As Microsoft.Office.Interop.Excel.Worksheet = CType(wb.Worksheets("Corporate Portfolio"), Microsoft.Office.Interop.Excel.Worksheet)
        Dim first As Microsoft.Office.Interop.Excel.Range = ws.Range("CorpFirstCell")
        Dim bad() As Microsoft.Office.Interop.Excel.Range = {ws.Range("CorpFitchRating").Offset(1, 0), ws.Range("CorpMasterNotional").Offset(2, 0), ws.Range("CorpMaturity").Offset(1, 0), ws.Range("CorpIssuerId").Offset(1, 0)}
        bad(0).Value = "ZZ"
        bad(1).Value = -5
        bad(2).Value = Nothing
        bad(3).Value = Nothing
        w.Refresh()
        VBAdaptor.globalData.ValidationData.Instance.SetAssetIDList(New List(Of String))
        Dim report As VBAdaptor.pvUtilities.ValidationErrorReport = w.Validate()

        Dim expected As String = String.Join(" ", bad.Select(Function(c) (c.Row - first.Row) & "," & (c.Column - first.Column)).OrderBy(Function(s) s))
        Assert.Equal(expected, String.Join(" ", report.BadCells.Select(Function(c) c.Row & "," & c.Col).OrderBy(Function(s) s)))
        Dim message As String = VBAdaptor.pvUtilities.ProcessInvalidList(wb, New List(Of VBAdaptor.pvUtilities.ValidationErrorReport) From {report}, 7)
        Assert.Contains("Corporate Portfolio", message)
        For Each c As Microsoft.Office.Interop.Excel.Range In bad
            Assert.Equal(7, CInt(c.Interior.ColorIndex))
        Next
    End Sub

    ' Simulation parameters: the deal mode is one of the deal modes and the loading flags read yes
    ' or no; the loading-flag check looks at the flags only.
    <Fact>
    Public Sub SimulationParametersRules()
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim w As VBAdaptor.DataModel.Wrappers.SimulationParams.pvWrapperParametersSimulation =
            CType(Load(wb, Function(b) VBAdaptor.DataModel.Wrappers.SimulationParams.MakeWrapper(b)), VBAdaptor.DataModel.Wrappers.SimulationParams.pvWrapperParametersSimulation)
        Assert.Empty(w.Validate().BadCells)
        Dim ws As Microsoft.Office.Interop.Excel.Worksheet = CType(wb.Worksheets("Simulation Parameters"), Microsoft.Office.Interop.Excel.Worksheet)
        Dim first As Microsoft.Office.Interop.Excel.Range = ws.Range("SimParamFirstCell")
        Dim mode As Microsoft.Office.Interop.Excel.Range = ws.Range("SimParamDealMode").Offset(0, 1)
        Dim flag As Microsoft.Office.Interop.Excel.Range = ws.Range("SimParamLoadCorrelations").Offset(0, 1)
        Dim goodFlag As Object = flag.Value
        mode.Value = "Sometimes"
        flag.Value = "Maybe"
        w.Refresh()
        Dim at As Func(Of Microsoft.Office.Interop.Excel.Range, String) = Function(c) (c.Row - first.Row) & "," & (c.Column - first.Column)
        Assert.Equal({at(mode), at(flag)}.OrderBy(Function(x) x), w.Validate().BadCells.Select(Function(c) c.Row & "," & c.Col).OrderBy(Function(x) x))
        Assert.Equal({at(flag)}, w.ValidateLoadingFlags().BadCells.Select(Function(c) c.Row & "," & c.Col))
        ' Good flags pass while the evaluation date is not yet a date.
        flag.Value = goodFlag
        ws.Range("SimParamEvaluationDate").Offset(0, 1).Value = "soon"
        w.Refresh()
        Assert.Empty(w.ValidateLoadingFlags().BadCells)
    End Sub

End Class
