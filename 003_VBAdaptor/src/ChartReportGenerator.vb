' Draws single-series charts on stats worksheets from named ranges, and builds a Word report from
' pictures of worksheet ranges and of those charts. Each chart method turns a named cell and a row
' count into X and Y ranges and passes them to chartGenerator, which gives the chart its title.
' The get*TableEntries methods later find charts by that exact title. GenerateReport starts Word,
' then runs generateOutputTable, generateCashflowReport and generateParameterReport in that order.
' Each appends sections and advances one section number passed by reference. The other members
' store counts and par totals on a shared instance.
Imports Microsoft.Office.Interop

Imports Microsoft.Office.Interop.Word
Partial Public Class ChartReportGenerator
    Implements IDisposable

    Private chrtRngxMin As Microsoft.Office.Interop.Excel.Range
    Private chrtRngxMax As Microsoft.Office.Interop.Excel.Range
    ''' <summary>
    ''' Chart position in points from the sheet's top-left corner, set by each chart method before
    ''' it calls chartGenerator.
    ''' </summary>
    Private chrtLeft, chrtTop As Double
    ''' <summary>
    ''' Chart width in points, used by every chart method except AmortisationChart, which passes
    ''' 650.
    ''' </summary>
    Private chrtWidth As Double = 450
    Private chrtNm As String
    ''' <summary>
    ''' Ranges for the chart being built. Each chart method overwrites them and hands them to
    ''' pvUtilities.ReleaseAnyComObject in its Finally block, so their values matter only during one
    ''' chart method.
    ''' </summary>
    Private chrtRngX, chrtRngY As Microsoft.Office.Interop.Excel.Range
    ''' <summary>
    ''' Last worksheet row of both chart ranges, computed as 9 plus the caller's row count.
    ''' </summary>
    Private rngEnd As Integer
    Private chrtRngYColname As String
    ''' <summary>
    ''' Replaced with a new PortfolioStatsGenerator at the start of each GenerateReport.
    ''' </summary>
    Private statGenerator As PortfolioStatsGenerator
    ''' <summary>
    ''' These counts and par totals are only written and read through the set/get methods at the end
    ''' of the class. On the shared instance they keep their values from one report to the next
    ''' until they are set again.
    ''' </summary>
    Private obligorListCountCorp As Integer = 0
    Private obligorListCountSME As Integer = 0
    Private obligorListCountABS As Integer = 0
    Private obligorListCountPF As Integer = 0
    Private obligorListCountPortfolio As Integer = 0
    Private numRowsHeatMapCorp As Integer = 0
    Private numRowsHeatMapABs As Integer = 0
    Protected parTotalABS As Double = 0
    Protected parTotalCORP As Double = 0
    Protected parTotalSME As Double = 0
    Protected parTotalPF As Double = 0
    ''' <summary>
    ''' Lazily created instance returned by GetChartReportGenerator.
    ''' </summary>
    Private Shared _chartReportGenerator As ChartReportGenerator
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Creates the shared instance on the first call and returns that same object afterwards. The
    ''' implicit public constructor still allows separate instances.
    ''' </summary>
    Public Shared Function GetChartReportGenerator() As ChartReportGenerator
        If _chartReportGenerator Is Nothing Then
            _chartReportGenerator = New ChartReportGenerator()
        End If
        Return _chartReportGenerator

    End Function

    ''' <summary>
    ''' Plots the columns that start one row under the named cell: the named cell's column gives the
    ''' X categories and the column to its right gives the values. Both ranges end on row 9 +
    ''' WALrngXCnt, whatever row the name sits on, so the count equals the number of data rows only
    ''' when the name is on row 9.
    ''' </summary>
    Public Sub WALChart(ByRef wks As Excel.Worksheet, ByRef WALRRRngNm As String, ByRef WALrngXCnt As Integer)
        chrtLeft = 50
        chrtTop = 100

        ' Example: a name on $C$9 with a count of 4 gives rngEnd 13. X is then C$10:C13, and Y
        ' covers rows 10 to 13 of the next column, which is four rows.
        rngEnd = 9 + WALrngXCnt
        Try
            ' No get*TableEntries method matches this title, so the WAL chart stays on the sheet
            ' and does not appear in the Word report.
            chrtNm = "Weighted Average Life "
            ' Address comes back absolute, e.g. $C$9. Substring(1, 2) takes the two characters
            ' after the first $, giving C$ for a one-letter column or AB for a two-letter one.
            ' Either still forms a valid reference once the row is appended, so the named cell
            ' must sit in a column of at most two letters.
            chrtRngX = wks.Range(wks.Range(WALRRRngNm).Address.Substring(1, 2) & (wks.Range(WALRRRngNm).Row + 1).ToString, wks.Range(WALRRRngNm).Address.Substring(1, 2) & rngEnd.ToString)
            ' Index of the next column to the right, turned into its column name so the Y address
            ' can be built as text.
            chrtRngYColname = pvUtilities.GetExcelColumnName(wks.Range(WALRRRngNm).Column + 1)

            chrtRngY = wks.Range(chrtRngYColname & (wks.Range(WALRRRngNm).Row + 1).ToString, chrtRngYColname & rngEnd.ToString)

            chartGenerator(wks, chrtRngX, chrtRngY, chrtNm, chrtLeft, chrtTop, chrtWidth)
        Catch ex As Exception

        Finally
            ' Runs whether or not the chart was built, handing both range fields to
            ' ReleaseAnyComObject.
            pvUtilities.ReleaseAnyComObject(chrtRngX)
            pvUtilities.ReleaseAnyComObject(chrtRngY)
        End Try

    End Sub

    ''' <summary>
    ''' Same range construction as WALChart, for a chart placed at 50,600.
    ''' </summary>
    Public Sub BaseRRChart(ByRef wks As Excel.Worksheet, ByRef BaseRRRngNm As String, ByRef baseRRrngXCnt As Integer)
        ' getPortStatEntries and the other get*TableEntries methods match this exact title,
        ' trailing space included and case ignored, to pick the chart for the Word report. Any
        ' change here must be made there too.
        chrtNm = "Base Recovery Rate "
        chrtLeft = 50
        chrtTop = 600
        rngEnd = 9 + baseRRrngXCnt
        Try
            chrtRngX = wks.Range(wks.Range(BaseRRRngNm).Address.Substring(1, 2) & (wks.Range(BaseRRRngNm).Row + 1).ToString, wks.Range(BaseRRRngNm).Address.Substring(1, 2) & rngEnd.ToString)
            chrtRngYColname = pvUtilities.GetExcelColumnName(wks.Range(BaseRRRngNm).Column + 1)
            chrtRngY = wks.Range(chrtRngYColname & (wks.Range(BaseRRRngNm).Row + 1).ToString, chrtRngYColname & rngEnd.ToString)
            chartGenerator(wks, chrtRngX, chrtRngY, chrtNm, chrtLeft, chrtTop, chrtWidth)

        Catch ex As Exception

        Finally
            pvUtilities.ReleaseAnyComObject(chrtRngX)
            pvUtilities.ReleaseAnyComObject(chrtRngY)
        End Try
    End Sub

    ''' <summary>
    ''' Same construction as WALChart. The Portfolio, Corp, ABS and PF entry lists pick this title
    ''' up, but the Corp SME list does not.
    ''' </summary>
    Public Sub CountryDistChart(ByRef wks As Excel.Worksheet, ByRef countryRngNm As String, ByRef countryRngXCnt As Integer)
        chrtNm = "Country "
        chrtLeft = 600
        chrtTop = 600
        rngEnd = 9 + countryRngXCnt
        Try
            chrtRngX = wks.Range(wks.Range(countryRngNm).Address.Substring(1, 2) & (wks.Range(countryRngNm).Row + 1).ToString, wks.Range(countryRngNm).Address.Substring(1, 2) & rngEnd.ToString)
            chrtRngYColname = pvUtilities.GetExcelColumnName(wks.Range(countryRngNm).Column + 1)
            chrtRngY = wks.Range(chrtRngYColname & (wks.Range(countryRngNm).Row + 1).ToString, chrtRngYColname & rngEnd.ToString)
            chartGenerator(wks, chrtRngX, chrtRngY, chrtNm, chrtLeft, chrtTop, chrtWidth)

        Catch ex As Exception

        Finally
            pvUtilities.ReleaseAnyComObject(chrtRngX)
            pvUtilities.ReleaseAnyComObject(chrtRngY)
        End Try
    End Sub

    ''' <summary>
    ''' Same construction as WALChart. Only the Corp, Corp SME and ABS entry lists pick this title
    ''' up.
    ''' </summary>
    Public Sub IndustryDistChart(ByRef wks As Excel.Worksheet, ByRef IndustryRngNm As String, ByRef industryRngXCnt As Integer)
        chrtNm = "Industry "
        chrtLeft = 800
        chrtTop = 1100
        rngEnd = 9 + industryRngXCnt
        Try
            chrtRngX = wks.Range(wks.Range(IndustryRngNm).Address.Substring(1, 2) & (wks.Range(IndustryRngNm).Row + 1).ToString, wks.Range(IndustryRngNm).Address.Substring(1, 2) & rngEnd.ToString)
            chrtRngYColname = pvUtilities.GetExcelColumnName(wks.Range(IndustryRngNm).Column + 1)
            chrtRngY = wks.Range(chrtRngYColname & (wks.Range(IndustryRngNm).Row + 1).ToString, chrtRngYColname & rngEnd.ToString)
            chartGenerator(wks, chrtRngX, chrtRngY, chrtNm, chrtLeft, chrtTop, chrtWidth)

        Catch ex As Exception

        Finally
            pvUtilities.ReleaseAnyComObject(chrtRngX)
            pvUtilities.ReleaseAnyComObject(chrtRngY)
        End Try
    End Sub

    ''' <summary>
    ''' Same construction as WALChart. Only the Portfolio and Corp SME entry lists pick this title
    ''' up.
    ''' </summary>
    Public Sub PDChart(ByRef wks As Excel.Worksheet, ByRef PDRngNm As String, ByRef PDrngxCnt As Integer)
        chrtNm = "PD(%) "
        chrtLeft = 600
        chrtTop = 100
        rngEnd = 9 + PDrngxCnt
        Try
            chrtRngX = wks.Range(wks.Range(PDRngNm).Address.Substring(1, 2) & (wks.Range(PDRngNm).Row + 1).ToString, wks.Range(PDRngNm).Address.Substring(1, 2) & rngEnd.ToString)
            chrtRngYColname = pvUtilities.GetExcelColumnName(wks.Range(PDRngNm).Column + 1)
            chrtRngY = wks.Range(chrtRngYColname & (wks.Range(PDRngNm).Row + 1).ToString, chrtRngYColname & rngEnd.ToString)
            chartGenerator(wks, chrtRngX, chrtRngY, chrtNm, chrtLeft, chrtTop, chrtWidth)

        Catch ex As Exception

        Finally
            pvUtilities.ReleaseAnyComObject(chrtRngX)
            pvUtilities.ReleaseAnyComObject(chrtRngY)
        End Try
    End Sub

    ''' <summary>
    ''' Same construction as WALChart, at the same 600,100 position as PDChart. The Corp, ABS and PF
    ''' entry lists pick this title up.
    ''' </summary>
    Public Sub RatingsChart(ByRef wks As Excel.Worksheet, ByRef RatingsRngNm As String, ByRef RatingrngxCnt As Integer)
        chrtNm = "Ratings "
        chrtLeft = 600
        chrtTop = 100
        rngEnd = 9 + RatingrngxCnt
        Try
            chrtRngX = wks.Range(wks.Range(RatingsRngNm).Address.Substring(1, 2) & (wks.Range(RatingsRngNm).Row + 1).ToString, wks.Range(RatingsRngNm).Address.Substring(1, 2) & rngEnd.ToString)
            chrtRngYColname = pvUtilities.GetExcelColumnName(wks.Range(RatingsRngNm).Column + 1)
            chrtRngY = wks.Range(chrtRngYColname & (wks.Range(RatingsRngNm).Row + 1).ToString, chrtRngYColname & rngEnd.ToString)
            chartGenerator(wks, chrtRngX, chrtRngY, chrtNm, chrtLeft, chrtTop, chrtWidth)

        Catch ex As Exception

        Finally
            pvUtilities.ReleaseAnyComObject(chrtRngX)
            pvUtilities.ReleaseAnyComObject(chrtRngY)
        End Try
    End Sub

    ''' <summary>
    ''' Same construction as WALChart, but 650 points wide instead of chrtWidth. All five entry
    ''' lists pick this title up.
    ''' </summary>
    Public Sub AmortisationChart(ByRef wks As Excel.Worksheet, ByRef AmoRngNm As String, ByRef AmorngxCnt As Integer)
        chrtNm = "Amortisation "
        chrtLeft = 50
        chrtTop = 1100
        rngEnd = 9 + AmorngxCnt
        Try
            chrtRngX = wks.Range(wks.Range(AmoRngNm).Address.Substring(1, 2) & (wks.Range(AmoRngNm).Row + 1).ToString, wks.Range(AmoRngNm).Address.Substring(1, 2) & rngEnd.ToString)
            chrtRngYColname = pvUtilities.GetExcelColumnName(wks.Range(AmoRngNm).Column + 1)
            chrtRngY = wks.Range(chrtRngYColname & (wks.Range(AmoRngNm).Row + 1).ToString, chrtRngYColname & rngEnd.ToString)
            chartGenerator(wks, chrtRngX, chrtRngY, chrtNm, chrtLeft, chrtTop, 650)

        Catch ex As Exception

        Finally
            pvUtilities.ReleaseAnyComObject(chrtRngX)
            pvUtilities.ReleaseAnyComObject(chrtRngY)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one chart, 300 points high, at the given position on wks. It has a single series with
    ''' rngx as categories and rngy as values, the title crtNm, no legend, and category labels
    ''' turned 45 degrees. The sheet is unprotected for the addition and protected again in Finally,
    ''' so it ends up protected even if a chart step throws.
    ''' </summary>
    Public Sub chartGenerator(ByRef wks As Excel.Worksheet, ByRef rngx As Excel.Range, ByRef rngy As Excel.Range, ByRef crtNm As String, ByRef chrtLft As Double, ByRef chrtTop As Double, ByRef wdth As Double)
        ' Passing Type.Missing as the index makes ChartObjects return the whole collection rather
        ' than one chart.
        Dim index As Object = Type.Missing
        Dim objects As Excel.ChartObjects = wks.ChartObjects(index)
        Try
            wks.Unprotect("<sheet-password>")
            Dim chrt As Excel.Chart = objects.Add(chrtLft, chrtTop, wdth, 300).Chart
            Dim series As Excel.Series = CType(chrt.SeriesCollection, Excel.SeriesCollection).NewSeries()
            series.XValues = rngx
            series.Values = rngy
            chrt.HasTitle = True
            chrt.HasLegend = False
            ' Font sizes are in points: 6.5 for the whole chart area, then the title is raised to
            ' 10 and made bold.
            chrt.ChartArea.Font.Size = 6.5
            chrt.ChartTitle.Font.Size = 10
            chrt.ChartTitle.Font.Bold = True
            chrt.ChartTitle.Text = crtNm
            CType(chrt.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).TickLabels.Orientation = 45
        Catch ex As Exception

        Finally
            wks.Protect("<sheet-password>")

        End Try
    End Sub

    ''' <summary>
    ''' Builds the report in a new, hidden Word instance: stats sections first, then the cashflow
    ''' section, then the correlation-table sections. With saveDialog True, the finished document is
    ''' left open in a visible Word window. Otherwise it is saved to saveLoc and Word is closed. Any
    ''' exception quits Word without saving and is rethrown to the caller.
    ''' </summary>
    Public Sub GenerateReport(ByRef wksList As List(Of Excel.Worksheet), Optional ByVal saveDialog As Boolean = True, Optional ByVal saveLoc As String = "")
        Dim WdGoToItem As Object = Microsoft.Office.Interop.Word.WdBreakType.wdPageBreak
        Dim sectionNo As Integer = 1
        Dim portfolioStats As String = String.Empty
        Dim fopath As String = String.Empty
        Dim range As Microsoft.Office.Interop.Word.Range = Nothing
        statGenerator = New PortfolioStatsGenerator()
        ' Start Word and get Application object.
        Dim wrdApp As Microsoft.Office.Interop.Word.Application = CreateObject("Word.Application")
        Dim wrdDoc As Microsoft.Office.Interop.Word.Document

        Try
            ' Kept hidden while pictures are pasted through its Selection.
            wrdApp.Visible = False

            'changed to place content in a document
            With wrdApp.Documents
                wrdDoc = .Add
                ' Appends one section per stats sheet and leaves sectionNo on the empty section
                ' after them, which becomes the cashflow section headed below.
                generateOutputTable(wrdApp, wrdDoc, wksList, sectionNo)

            End With

            ' Heads the section that generateCashflowReport fills. Unlinking it from the previous
            ' header stops the text set here from replacing the title of the last stats section.
            With wrdDoc
                'creating a main header for the document 
                .Sections(sectionNo).Headers(Microsoft.Office.Interop.Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).LinkToPrevious = False
                range = .Sections(sectionNo).Headers(Microsoft.Office.Interop.Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Range
                ' Header sequence used for every section: add a PAGE field to the header range,
                ' collapse to its start, add an alignment tab, then write the section title into
                ' the collapsed range.
                range.Fields.Add(range, Type:=Microsoft.Office.Interop.Word.WdFieldType.wdFieldPage)
                range.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseStart)
                range.InsertAlignmentTab(2)
                range.Text = "Cashflow Model Inputs"
            End With

            ' Must follow the header step, because it writes into section sectionNo and then moves
            ' sectionNo past its own break.
            generateCashflowReport(wrdApp, wrdDoc, wksList, sectionNo)

            ' Adds the portrait correlation-table sections after the cashflow section.
            generateParameterReport(wrdApp, wrdDoc, wksList, sectionNo)

            If saveDialog = True Then

                ' Word is left running with the document unsaved, so the user decides where to
                ' save it.
                wrdApp.Visible = True

            Else
                'save document
                wrdDoc.SaveAs2(saveLoc, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatDocument)
                ' Close and Quit run only after SaveAs2 succeeds. A failed save goes to the Catch,
                ' which quits without saving.
                wrdDoc.Close()
                wrdApp.Application.Quit()
            End If
            wrdDoc = Nothing
        Catch ex As Exception
            ' Quits without saving so a failed run does not leave the hidden Word instance
            ' running, then rethrows the original exception.
            wrdApp.Application.Quit(False)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Adds one portrait section per parameter sheet that is present, in the fixed order Corporate,
    ''' ABS, PF. Each is headed with its title and holds pictures of the correlation-table rows that
    ''' validation flagged. The Excel Application is taken from the Simulation Parameters sheet, so
    ''' that sheet must be in the list whenever any parameter sheet is. secNo ends on the last
    ''' section added.
    ''' </summary>
    Private Sub generateParameterReport(ByRef wrd As Microsoft.Office.Interop.Word.Application, ByRef doc As Microsoft.Office.Interop.Word.Document, ByRef wksList As List(Of Excel.Worksheet), ByRef secNo As Integer)
        Dim SimParamSheet As Excel.Worksheet = Nothing
        Dim corpPsht As Excel.Worksheet = Nothing
        Dim ABSPsht As Excel.Worksheet = Nothing
        Dim pfPsht As Excel.Worksheet = Nothing
        Dim range As Microsoft.Office.Interop.Word.Range = Nothing

        ' Names are compared case-insensitively; if two sheets match the same name, the later one
        ' wins.
        For Each wksl In wksList
            If String.Compare(wksl.Name.ToString, "Simulation Parameters", True) = 0 Then
                SimParamSheet = wksl
            ElseIf String.Compare(wksl.Name.ToString, "Corporate Parameters", True) = 0 Then
                corpPsht = wksl
            ElseIf String.Compare(wksl.Name.ToString, "ABS Parameters", True) = 0 Then
                ABSPsht = wksl
            ElseIf String.Compare(wksl.Name.ToString, "PF Parameters", True) = 0 Then
                pfPsht = wksl
            End If
        Next

        Try
            range = doc.Sections(secNo).Range()
            ' Set before any break is inserted, so the sections split off below start in portrait
            ' rather than in the landscape layout set for the cashflow section.
            doc.Sections(secNo).PageSetup.Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientPortrait ' set to portrait for new section
            If Not (corpPsht) Is Nothing Then
                ' Collapses to the section's end and breaks there, so the new section follows
                ' everything already placed.
                range.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseEnd)
                range.InsertBreak(Microsoft.Office.Interop.Word.WdBreakType.wdSectionBreakNextPage)
                ' secNo now names the section just created, and the header and pastes below target
                ' it.
                secNo = secNo + 1
                range = Nothing
                ' creating the next page number format 
                doc.Sections(secNo).Headers(Microsoft.Office.Interop.Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).LinkToPrevious = False
                range = doc.Sections(secNo).Headers(Microsoft.Office.Interop.Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Range
                range.Fields.Add(range, Type:=Microsoft.Office.Interop.Word.WdFieldType.wdFieldPage)
                range.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseStart)
                range.InsertAlignmentTab(2)
                range.Text = "Corp & SME Correlation Tables"
                range = doc.Sections(secNo).Range()
                ' Selecting the new section makes it the Word Selection, which is where
                ' copyLongCorrelationTables pastes each picture.
                range.Select()
                ' One call per correlation table, in report order. A table with no matching
                ' validation report adds nothing.
                copyLongCorrelationTables(SimParamSheet.Application, wrd, corpPsht, "GlobalBaseCorpStart", "EmergingMarketBaseCorpEnd", globalData.ValidationData.Instance().GetCorpParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, corpPsht, "RegionCorpStart", "RegionCorpEnd", globalData.ValidationData.Instance().GetCorpParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, corpPsht, "CountryCorpStart", "CountryCorpEnd", globalData.ValidationData.Instance().GetCorpParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, corpPsht, "IndustrySectorStart", "IndustrySectorEnd", globalData.ValidationData.Instance().GetCorpParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, corpPsht, "IndustryStart", "IndustryEnd", globalData.ValidationData.Instance().GetCorpParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, corpPsht, "LocalIndustryStart", "LocalIndustryEnd", globalData.ValidationData.Instance().GetCorpParameterBadCoords())
            End If

            'loads the abs parameters
            If Not (ABSPsht) Is Nothing Then
                ' If the Corp block ran, range is that block's section; otherwise it is still the
                ' section taken at the start.
                range.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseEnd)
                range.InsertBreak(Microsoft.Office.Interop.Word.WdBreakType.wdSectionBreakNextPage)
                secNo = secNo + 1
                range = Nothing
                ' creating the next page number format 
                doc.Sections(secNo).Headers(Microsoft.Office.Interop.Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).LinkToPrevious = False
                range = doc.Sections(secNo).Headers(Microsoft.Office.Interop.Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Range
                range.Fields.Add(range, Type:=Microsoft.Office.Interop.Word.WdFieldType.wdFieldPage)
                range.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseStart)
                range.InsertAlignmentTab(2)
                range.Text = "ABS Correlation Tables"
                range = doc.Sections(secNo).Range()
                range.Select()
                copyLongCorrelationTables(SimParamSheet.Application, wrd, ABSPsht, "GlobalBaseABSStart", "EmergingMarketBaseABSEnd", globalData.ValidationData.Instance().GetAbsParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, ABSPsht, "RegionABSStart", "RegionABSEnd", globalData.ValidationData.Instance().GetAbsParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, ABSPsht, "CountryABSStart", "CountryABSEnd", globalData.ValidationData.Instance().GetAbsParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, ABSPsht, "ABSGlobSectorStart", "ABSGlobSectorEnd", globalData.ValidationData.Instance().GetAbsParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, ABSPsht, "ABSGlobSubSectorStart", "ABSGlobSubSectorEnd", globalData.ValidationData.Instance().GetAbsParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, ABSPsht, "ABSLocSectorStart", "ABSLocSectorEnd", globalData.ValidationData.Instance().GetAbsParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, ABSPsht, "ABSLocSubSectorStart", "ABSLocSubSectorEnd", globalData.ValidationData.Instance().GetAbsParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, ABSPsht, "ABSLocSubSectorVintStart", "ABSLocSubSectorVintEnd", globalData.ValidationData.Instance().GetAbsParameterBadCoords())
            End If

            ' Same section, header and paste sequence as the Corp and ABS blocks, for the PF
            ' tables.
            If Not (pfPsht) Is Nothing Then
                range.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseEnd)
                range.InsertBreak(Microsoft.Office.Interop.Word.WdBreakType.wdSectionBreakNextPage)
                secNo = secNo + 1
                range = Nothing
                ' creating the next page number format 
                doc.Sections(secNo).Headers(Microsoft.Office.Interop.Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).LinkToPrevious = False
                range = doc.Sections(secNo).Headers(Microsoft.Office.Interop.Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Range
                range.Fields.Add(range, Type:=Microsoft.Office.Interop.Word.WdFieldType.wdFieldPage)
                range.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseStart)
                range.InsertAlignmentTab(2)
                range.Text = "PF Correlation Tables"
                range = doc.Sections(secNo).Range()
                range.Select()
                copyLongCorrelationTables(SimParamSheet.Application, wrd, pfPsht, "GlobalBasePFStart", "EmergingMarketBasePFEnd", globalData.ValidationData.Instance().GetPfParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, pfPsht, "RegionPFStart", "RegionPFEnd", globalData.ValidationData.Instance().GetPfParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, pfPsht, "CountryPFStart", "CountryPFEnd", globalData.ValidationData.Instance().GetPfParameterBadCoords())
                copyLongCorrelationTables(SimParamSheet.Application, wrd, pfPsht, "PFCorrelationREgionLocalStart", "PFCorrelationREgionLocalEnd", globalData.ValidationData.Instance().GetPfParameterBadCoords())
            End If

        Catch ex As Exception
            Throw
        Finally
            range = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Pictures only the flagged rows of one correlation table: the header row plus each distinct
    ''' row holding a bad cell. These are copied to a hidden scratch sheet, autofitted, and pasted
    ''' as a picture at the Word Selection, followed by a paragraph mark. The table is chosen by the
    ''' validation report whose Message equals tableStart. Without one, the method returns before
    ''' touching the workbook.
    ''' </summary>
    Private Sub copyLongCorrelationTables(ByRef xlapp As Microsoft.Office.Interop.Excel.Application, ByRef wrd As Microsoft.Office.Interop.Word.Application, ByRef paramSheet As Excel.Worksheet,
                                          ByVal tableStart As String, ByVal tableEnd As String,
                                          ByRef validationReports As List(Of pvUtilities.ValidationErrorReport))
        Dim ValidationReport As pvUtilities.ValidationErrorReport = validationReports.FirstOrDefault(Function(errRpt) errRpt.Message = tableStart)
        If ValidationReport Is Nothing Then
            Return
        End If
        Dim theWorkBook = xlapp.ActiveWorkbook
        pvUtilities.ProtectBook(theWorkBook, "<sheet-password>", False)

        Dim targetSheet As Excel.Worksheet = theWorkBook.Sheets.Add()
        targetSheet.Visible = Excel.XlSheetVisibility.xlSheetHidden

        ' Column span of the table. For example, tableStart in column D (4) and tableEnd in column
        ' H (8) give 4, so each copied row covers the five columns D to H.
        Dim HeadOffset = paramSheet.Range(tableEnd).Column - paramSheet.Range(tableStart).Column
        Dim targetRow = 1
        Dim rowsDone = New Generic.List(Of Integer)
        Try
            ' firstCol and lastCol are offsets from FirstCellName, not column numbers. With
            ' FirstCellName in column A, offsets 3 to 7 land on columns D to H in the example
            ' above.
            Dim firstCol = paramSheet.Range(tableStart).Column - 1
            Dim lastCol = firstCol + HeadOffset
            ' The row just above tableStart holds the table's headings and is the starting range
            ' for the union.
            Dim theRange = paramSheet.Range(paramSheet.Range(tableStart).Offset(-1, 0), paramSheet.Range(tableStart).Offset(-1, HeadOffset))
            For Each cell In ValidationReport.BadCells
                ' Several bad cells can share a row; rowsDone keeps each row to one copy.
                ' targetRow ends as 1 plus the number of distinct rows.
                If rowsDone.Contains(cell.Row) Then
                    Continue For
                End If
                ' Each bad row lies cell.Row rows below FirstCellName. Union gathers the rows as
                ' separate areas of one range.
                theRange = xlapp.Union(theRange, paramSheet.Range(paramSheet.Range(ValidationReport.FirstCellName).Offset(cell.Row, firstCol), paramSheet.Range(ValidationReport.FirstCellName).Offset(cell.Row, lastCol)))
                targetRow += 1
                rowsDone.Add(cell.Row)
            Next
            ' Copying a multi-area range with the same columns and pasting it stacks the areas
            ' together, so gaps between flagged rows do not appear in the picture.
            theRange.Copy()
            ' The paste starts in column A of row targetRow on the otherwise empty scratch sheet,
            ' so UsedRange below covers just the pasted block.
            targetSheet.Range("A" & CStr(targetRow)).PasteSpecial()
            targetSheet.UsedRange.Columns.AutoFit()
            ' The picture is taken after AutoFit so the widened columns show their full contents.
            targetSheet.UsedRange.CopyPicture(Excel.XlPictureAppearance.xlPrinter, Excel.XlCopyPictureFormat.xlPicture)
            wrd.Selection.Paste()
            wrd.Selection.TypeParagraph()

        Catch ex As System.Runtime.InteropServices.COMException
            Throw

        Finally
            ' Alerts are turned off only for the delete, which would otherwise show a confirmation
            ' prompt.
            xlapp.DisplayAlerts = False
            xlapp.Sheets(targetSheet.Name).Delete()
            xlapp.DisplayAlerts = True
            pvUtilities.ProtectBook(theWorkBook, "<sheet-password>", True)
        End Try

    End Sub


    ''' <summary>
    ''' One section per stats sheet in wksList, in list order, headed with the sheet's name: the
    ''' tables and charts its get*TableEntries method collects, pictured one under the other. Each
    ''' section is closed with a new-page break and secNo advanced past it, so the caller's next
    ''' section starts empty.
    ''' </summary>
    Private Sub generateOutputTable(ByRef wrd As Microsoft.Office.Interop.Word.Application, ByRef doc As Microsoft.Office.Interop.Word.Document, ByRef wksList As List(Of Excel.Worksheet), ByRef secNo As Integer)
        ' Keyed by exact sheet name, so lookups in the get*TableEntries methods are
        ' case-sensitive. A sheet they read that is absent throws KeyNotFoundException, and a
        ' repeated name keeps the last sheet.
        Dim shts As New Dictionary(Of String, Excel.Worksheet)
        For Each wksl As Excel.Worksheet In wksList
            shts(wksl.Name.ToString) = wksl
        Next
        ' Nothing when no sheet has that name (compared case-insensitively); every entry method
        ' then throws on its first range.
        Dim simSummWks As Excel.Worksheet = wksList.Find(Function(w) String.Compare(w.Name.ToString, "Simulation Summary", True) = 0)

        For Each wksl As Excel.Worksheet In wksList
            Dim tableElements As New List(Of Object)
            If String.Compare(wksl.Name.ToString, "Portfolio Stats", True) = 0 Then
                getPortStatEntries(wksl, simSummWks, tableElements)
            ElseIf String.Compare(wksl.Name.ToString, "Corp Stats", True) = 0 Then
                getCLOTableEntries(shts, simSummWks, tableElements)
            ElseIf String.Compare(wksl.Name.ToString, "Corp SME Stats", True) = 0 Then
                getSMETableEntries(shts, simSummWks, tableElements)
            ElseIf String.Compare(wksl.Name.ToString, "ABS Stats", True) = 0 Then
                getABSTableEntries(shts, simSummWks, tableElements)
            ElseIf String.Compare(wksl.Name.ToString, "PF Stats", True) = 0 Then
                getPFTableEntries(shts, simSummWks, tableElements)
            Else
                ' Sheets other than the five stats sheets get no section.
                Continue For
            End If

            doc.Sections(secNo).Headers(Microsoft.Office.Interop.Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).LinkToPrevious = False
            Dim range As Microsoft.Office.Interop.Word.Range = doc.Sections(secNo).Headers(Microsoft.Office.Interop.Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Range
            range.Fields.Add(range, Type:=Microsoft.Office.Interop.Word.WdFieldType.wdFieldPage)
            range.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseStart)
            range.InsertAlignmentTab(2)
            range.Text = wksl.Name.ToString
            range = doc.Sections(secNo).Range()
            range.Select()
            ' Ranges and chart objects both take CopyPicture(Appearance, Format), late bound.
            For Each tableElement As Object In tableElements
                tableElement.CopyPicture(Excel.XlPictureAppearance.xlPrinter, Excel.XlCopyPictureFormat.xlPicture)
                wrd.Selection.Paste()
                wrd.Selection.TypeParagraph()
            Next
            range.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseEnd)
            range.InsertBreak(Microsoft.Office.Interop.Word.WdBreakType.wdSectionBreakNextPage)
            secNo = secNo + 1
        Next
    End Sub

    ''' <summary>
    ''' Fills the current section, set to landscape with 1 cm side margins, with two pictures. The
    ''' first is the Simulation Summary block from three rows above and one column left of
    ''' CFI_DelinquencyMultiplesStart to SimSummaryLastCell. The second is the Corp SME floating and
    ''' fixed bucket tables at half size. It ends with a section break and advances secNo; if a step
    ''' throws, it returns with no break and secNo unchanged.
    ''' </summary>
    Private Sub generateCashflowReport(ByRef wrd As Microsoft.Office.Interop.Word.Application, ByRef doc As Microsoft.Office.Interop.Word.Document, ByRef wksList As List(Of Excel.Worksheet), ByRef secNo As Integer)
        Dim simSummWks As Excel.Worksheet = Nothing
        Dim CorpSMEStats As Excel.Worksheet = Nothing
        ' Case-insensitive match; the later sheet wins on a repeated name.
        For Each wksl As Excel.Worksheet In wksList
            If String.Compare(wksl.Name.ToString, "Simulation Summary", True) = 0 Then
                simSummWks = wksl
            ElseIf String.Compare(wksl.Name.ToString, "Corp SME Stats", True) = 0 Then
                CorpSMEStats = wksl
            End If
        Next

        Try
            simSummWks.Range(simSummWks.Range("CFI_DelinquencyMultiplesStart").Offset(-3, -1), simSummWks.Range("SimSummaryLastCell").Offset(0, 0)).CopyPicture(Excel.XlPictureAppearance.xlPrinter, Excel.XlCopyPictureFormat.xlPicture)
            Dim range As Microsoft.Office.Interop.Word.Range = doc.Sections(secNo).Range()
            doc.Sections(secNo).PageSetup.Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientLandscape ' set to landscape for new section
            ' CentimetersToPoints converts 1 cm to the points that PageSetup expects.
            doc.Sections(secNo).PageSetup.LeftMargin = wrd.CentimetersToPoints(1.0)
            doc.Sections(secNo).PageSetup.RightMargin = wrd.CentimetersToPoints(1.0)
            range.Select()
            wrd.Selection.Paste()
            wrd.Selection.TypeParagraph()

            'creating selection of the portfolio property and the portfolio by obligor table
            CorpSMEStats.Range(CorpSMEStats.Range("OutStatSMEPtflBucketsFloatingStart").Offset(-2, 0), CorpSMEStats.Range("OutStatSMEPtflBucketsFixedEnd").Offset(0, 0)).CopyPicture(Excel.XlPictureAppearance.xlPrinter, Excel.XlCopyPictureFormat.xlPicture)
            wrd.Selection.Paste()
            ' Item(2) is the second inline shape in the section, which is the bucket picture
            ' pasted after the summary picture. This relies on the section holding no earlier
            ' inline shapes. Both scales are percentages, so 50 halves the picture.
            range.InlineShapes.Item(2).ScaleHeight = 50.0
            range.InlineShapes.Item(2).ScaleWidth = 50.0
            range.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseEnd)
            range.InsertBreak(Microsoft.Office.Interop.Word.WdBreakType.wdSectionBreakNextPage)
            secNo = secNo + 1
        Catch ex As Exception

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Collects, in report order, the Notes and Foreclosed rating blocks from Simulation Summary,
    ''' the all-portfolio properties block from portSht, and then portSht's Country, Base Recovery
    ''' Rate, PD and Amortisation charts. Rating blocks start three rows above their start names,
    ''' the properties block one row above, and all stop one column left of their end names.
    ''' </summary>
    Private Sub getPortStatEntries(ByRef portSht As Excel.Worksheet, ByRef simSumWks As Excel.Worksheet, ByRef tableElements As List(Of Object))
        tableElements.Add(simSumWks.Range(simSumWks.Range("Notes_RatingStart").Offset(-3, 0), simSumWks.Range("Notes_RatingEnd").Offset(0, -1)))
        tableElements.Add(simSumWks.Range(simSumWks.Range("Foreclosed_Ratings_Start").Offset(-3, 0), simSumWks.Range("Foreclosed_Ratings_End").Offset(0, -1)))
        tableElements.Add(portSht.Range(portSht.Range("OutStatALLPtflPropsStart").Offset(-1, 0), portSht.Range("OutStatALLPtflPropsEnd").Offset(0, -1)))
        ' Charts are added in the order the sheet's ChartObjects enumerates them, not in the order
        ' of these tests. Titles are matched case-insensitively, trailing space included.
        For Each chrt As Excel.ChartObject In portSht.ChartObjects()
            If String.Compare(chrt.Chart.ChartTitle.Text, "Country ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Base Recovery Rate ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "PD(%) ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Amortisation ", True) = 0 Then
                tableElements.Add(chrt)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Entries for the Corp Stats section, in this order: the Notes ratings, the Corp properties,
    ''' and the Simulation Parameters load block taken exactly between its names. Then the Corporate
    ''' Parameters block from one row up and one column left of OCURatingStressCorp to
    ''' OCUAggNtlThresholdSME, and finally five Corp Stats charts.
    ''' </summary>
    Private Sub getCLOTableEntries(ByRef shts As Dictionary(Of String, Excel.Worksheet), ByRef simSumWks As Excel.Worksheet, ByRef tableElements As List(Of Object))
        tableElements.Add(simSumWks.Range(simSumWks.Range("Notes_RatingStart").Offset(-3, 0), simSumWks.Range("Notes_RatingEnd").Offset(0, -1)))
        Dim CorpStats = shts("Corp Stats")
        tableElements.Add(CorpStats.Range(CorpStats.Range("OutStatCorpPtflPropsStart").Offset(-1, 0), CorpStats.Range("OutStatCorpPtflPropsEnd").Offset(0, -1)))
        Dim tempwks = shts("Simulation Parameters")
        tableElements.Add(tempwks.Range(tempwks.Range("SimParamLoadSimParamsStart"), tempwks.Range("SimParamLoadSimParamsEnd")))
        tempwks = shts("Corporate Parameters")
        tableElements.Add(tempwks.Range(tempwks.Range("OCURatingStressCorp").Offset(-1, -1), tempwks.Range("OCUAggNtlThresholdSME")))
        tempwks = shts("Corp Stats")
        For Each chrt As Excel.ChartObject In tempwks.ChartObjects
            If String.Compare(chrt.Chart.ChartTitle.Text, "Country ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Industry ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Ratings ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Base Recovery Rate ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Amortisation ", True) = 0 Then
                tableElements.Add(chrt)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same layout as getCLOTableEntries, using the ABS sheets and names. The parameter block runs
    ''' from one row up and one column left of OCURatingStressABS to OCUAggNtlThresholdABS, and the
    ''' same five chart titles are taken from ABS Stats.
    ''' </summary>
    Private Sub getABSTableEntries(ByRef shts As Dictionary(Of String, Excel.Worksheet), ByRef simSumWks As Excel.Worksheet, ByRef tableElements As List(Of Object))
        tableElements.Add(simSumWks.Range(simSumWks.Range("Notes_RatingStart").Offset(-3, 0), simSumWks.Range("Notes_RatingEnd").Offset(0, -1)))
        Dim tempwks = shts("ABS Stats")
        tableElements.Add(tempwks.Range(tempwks.Range("OutStatABSPtflPropsStart").Offset(-1, 0), tempwks.Range("OutStatABSPtflPropsEnd").Offset(0, -1)))

        tempwks = shts("Simulation Parameters")
        tableElements.Add(tempwks.Range(tempwks.Range("SimParamLoadSimParamsStart"), tempwks.Range("SimParamLoadSimParamsEnd")))
        tempwks = shts("ABS Parameters")
        tableElements.Add(tempwks.Range(tempwks.Range("OCURatingStressABS").Offset(-1, -1), tempwks.Range("OCUAggNtlThresholdABS")))
        tempwks = shts("ABS Stats")
        For Each chrt As Excel.ChartObject In tempwks.ChartObjects
            If String.Compare(chrt.Chart.ChartTitle.Text, "Country ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Industry ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Ratings ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Base Recovery Rate ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Amortisation ", True) = 0 Then
                tableElements.Add(chrt)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Entries for the Corp SME Stats section: both rating blocks, the simulation load parameters,
    ''' and the Corporate Parameters block that getCLOTableEntries also uses. Unlike the Corp list,
    ''' the SME properties come after the parameters, followed by the Industry, Base Recovery Rate,
    ''' PD and Amortisation charts.
    ''' </summary>
    Private Sub getSMETableEntries(ByRef shts As Dictionary(Of String, Excel.Worksheet), ByRef simSumWks As Excel.Worksheet, ByRef tableElements As List(Of Object))
        tableElements.Add(simSumWks.Range(simSumWks.Range("Notes_RatingStart").Offset(-3, 0), simSumWks.Range("Notes_RatingEnd").Offset(0, -1)))
        tableElements.Add(simSumWks.Range(simSumWks.Range("Foreclosed_Ratings_Start").Offset(-3, 0), simSumWks.Range("Foreclosed_Ratings_End").Offset(0, -1)))
        Dim tempwks = shts("Simulation Parameters")
        tableElements.Add(tempwks.Range(tempwks.Range("SimParamLoadSimParamsStart"), tempwks.Range("SimParamLoadSimParamsEnd")))
        tempwks = shts("Corporate Parameters")
        tableElements.Add(tempwks.Range(tempwks.Range("OCURatingStressCorp").Offset(-1, -1), tempwks.Range("OCUAggNtlThresholdSME")))
        tempwks = shts("Corp SME Stats")
        tableElements.Add(tempwks.Range(tempwks.Range("OutStatSMEPtflPropsStart").Offset(-1, 0), tempwks.Range("OutStatSMEPtflPropsEnd").Offset(0, -1)))
        For Each chrt As Excel.ChartObject In tempwks.ChartObjects
            If String.Compare(chrt.Chart.ChartTitle.Text, "Industry ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Base Recovery Rate ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "PD(%) ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Amortisation ", True) = 0 Then
                tableElements.Add(chrt)
            End If
        Next


    End Sub


    ''' <summary>
    ''' Entries for the PF Stats section: both rating blocks, the simulation load parameters, and
    ''' the PF Parameters block from one row up and one column left of OCURatingStressPF to
    ''' OCUAggNtlThresholdPF. Then come the PF properties and the Country, Base Recovery Rate,
    ''' Ratings and Amortisation charts.
    ''' </summary>
    Private Sub getPFTableEntries(ByRef shts As Dictionary(Of String, Excel.Worksheet), ByRef simSumWks As Excel.Worksheet, ByRef tableElements As List(Of Object))
        tableElements.Add(simSumWks.Range(simSumWks.Range("Notes_RatingStart").Offset(-3, 0), simSumWks.Range("Notes_RatingEnd").Offset(0, -1)))
        tableElements.Add(simSumWks.Range(simSumWks.Range("Foreclosed_Ratings_Start").Offset(-3, 0), simSumWks.Range("Foreclosed_Ratings_End").Offset(0, -1)))

        Dim tempwks = shts("Simulation Parameters")
        tableElements.Add(tempwks.Range(tempwks.Range("SimParamLoadSimParamsStart"), tempwks.Range("SimParamLoadSimParamsEnd")))
        tempwks = shts("PF Parameters")
        tableElements.Add(tempwks.Range(tempwks.Range("OCURatingStressPF").Offset(-1, -1), tempwks.Range("OCUAggNtlThresholdPF")))
        tempwks = shts("PF Stats")
        tableElements.Add(tempwks.Range(tempwks.Range("OutStatPFPtflPropsStart").Offset(-1, 0), tempwks.Range("OutStatPFPtflPropsEnd").Offset(0, -1)))
        For Each chrt As Excel.ChartObject In tempwks.ChartObjects
            If String.Compare(chrt.Chart.ChartTitle.Text, "Country ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Base Recovery Rate ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Ratings ", True) = 0 Then
                tableElements.Add(chrt)
            ElseIf String.Compare(chrt.Chart.ChartTitle.Text, "Amortisation ", True) = 0 Then
                tableElements.Add(chrt)
            End If
        Next

    End Sub

    ''' <summary>
    ''' The counts and totals set from here on are only read back through the matching getters; no
    ''' other method in this class uses them.
    ''' </summary>
    Public Sub setObligorListCountPortfolio(ByRef oblgCnt As Integer)
        obligorListCountPortfolio = oblgCnt
    End Sub

    Public Sub setNumRowsHeatMapCorp(ByRef oblgCnt As Integer)
        numRowsHeatMapCorp = oblgCnt
    End Sub

    Public Function getNumRowsHeatMapCorp() As Integer
        Return numRowsHeatMapCorp

    End Function

    Public Sub setNumRowsHeatMapABS(ByRef oblgCnt As Integer)
        numRowsHeatMapABs = oblgCnt
    End Sub

    Public Function getNumRowsHeatMapABS() As Integer
        Return numRowsHeatMapABs

    End Function


    ''' <summary>
    ''' Declared without a return type, so the Integer is returned as Object; the same holds for the
    ''' other getters written this way.
    ''' </summary>
    Public Function getObligorListCountPortfolio()
        Return obligorListCountPortfolio

    End Function

    Public Sub setObligorListCountSME(ByRef oblgCnt As Integer)
        obligorListCountSME = oblgCnt

    End Sub
    Public Function getObligorListCountSME()
        Return obligorListCountSME
    End Function

    Public Sub setObligorListCountCorp(ByRef oblgCnt As Integer)
        obligorListCountCorp = oblgCnt
    End Sub

    Public Function getObligorListCountCorp()
        Return obligorListCountCorp
    End Function

    Public Sub setObligorListCountABS(ByRef oblgCnt As Integer)
        obligorListCountABS = oblgCnt
    End Sub
    Public Function getObligorListCountABS()
        Return obligorListCountABS
    End Function

    Public Sub setObligorListCountPF(ByRef oblgCnt As Integer)
        obligorListCountPF = oblgCnt
    End Sub
    Public Function getObligorListCountPF()
        Return obligorListCountPF
    End Function

    ''' <summary>
    ''' The par totals are Protected, so derived classes can read them directly as well as through
    ''' these getters.
    ''' </summary>
    Public Sub setParTotalABS(ByRef totalPar As Double)
        parTotalABS = totalPar
    End Sub
    Public Function getParTotalABS()
        Return parTotalABS
    End Function

    Public Sub setParTotalCORP(ByRef totalPar As Double)
        parTotalCORP = totalPar
    End Sub

    Public Function getParTotalCORP()
        Return parTotalCORP
    End Function

    Public Sub setParTotalSME(ByRef totalPar As Double)
        parTotalSME = totalPar
    End Sub
    Public Function getParTotalSME()
        Return parTotalSME
    End Function

    Public Sub setParTotalPF(ByRef totalPar As Double)
        parTotalPF = totalPar
    End Sub
    Public Function getParTotalPF()
        Return parTotalPF
    End Function
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only records that it has run; disposedValue is set to True whether or not disposing is
        ' True, and repeated calls leave it True.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' GC.SuppressFinalize keeps any finalizer from running for this object after an explicit
        ' Dispose.
        GC.SuppressFinalize(Me)
    End Sub
End Class
