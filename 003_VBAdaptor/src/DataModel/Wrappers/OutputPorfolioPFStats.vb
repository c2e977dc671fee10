' Moves portfolio-level statistics for the Portfolio collateral type between an IOData object and
' a block of cells on an Excel sheet, and rebuilds the sheet's charts from them. MakeWrapper
' builds the wrapper class. Initialise must run first, because it creates the named-coordinate
' map, the statistics generator and the chart generator that the other members use. ReadFromXML
' fills an in-memory grid from the summary properties, the top-obligor rows and five distribution
' tables, writes the grid to the sheet with one refresh, and passes the row counts it recorded to
' the chart generator. WriteToXML reads the same named ranges back into fresh property and
' statistics objects. The obligor count that ReadFromXML stores in the chart generator sets how
' many top-obligor rows WriteToXML reads, so ReadFromXML is expected to run before it.
Imports Microsoft.Office.Interop
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.pvXML

Namespace DataModel.Wrappers

''' <summary>Output statistics and analysis on PD Portfolio
''' </summary>
''' <remarks>Only has access and works with Portfolio type of obligors (Collateral)</remarks>
Public Module OutputPFPortStats
''' <summary>Makes the wrapper
''' </summary>
''' <param name="_wkbk">The _wkbk.</param>
''' <returns>A wrapper class for Output of PortfolioStats pF Block.</returns>
Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
    ' Each call builds a new wrapper on the given workbook. It is not usable until Initialise has
    ' created its coordinates.
    Return New pvWrapperOutputPortPFStats(_wkbk)
End Function

''' <summary>
''' Wrapper for one output block. Reads go through a cached object grid, and writes go back through
''' GetObject* helpers that address cells by coordinate name plus a row and column offset.
''' </summary>
Public Class pvWrapperOutputPortPFStats
    Inherits ExcelWrapperBase

    ''' <summary>
    ''' Created in Initialise. ReadFromXML uses it to turn the top-obligor pairs into full asset
    ''' records.
    ''' </summary>
    Protected statGenerator As PortfolioStatsGenerator
    ''' <summary>
    ''' Obtained from a shared accessor on ChartReportGenerator. Besides drawing charts, it carries
    ''' the portfolio notional and the obligor-list count from ReadFromXML over to WriteToXML.
    ''' </summary>
    Protected chrtRepoGenerator As ChartReportGenerator
    Private chrtRngxMin As Excel.Range
    Private chrtRngxMax As Excel.Range

    Private chrtLeft As Double
    Private chrtTop As Double
    Private chrtWidth As Double = 450
    Private chrtNm As String    ' the chart name
    ''' <summary>
    ''' Row counts of the distribution tables written by the last ReadFromXML, each passed to the
    ''' chart generator as the number of rows to chart. countryRngXCnt and baseRRrngXCnt are set
    ''' only when their source list exists, so otherwise they keep the previous call's value.
    ''' ratingRngXCnt is set only when the portfolio has assets.
    ''' </summary>
    Private WALrngXCnt As Int32
    Private PDrngxCnt As Int32

    Private baseRRrngXCnt As Int32
    Private countryRngXCnt As Int32
    Private industryRngXCnt As Int32
    Private ratingRngXCnt As Int32
    ''' <summary>
    ''' Counts only amortisation rows with a positive value, even though rows with zero are also
    ''' written. It is reset to zero after the charts are drawn.
    ''' </summary>
    Private amoRngXCnt As Int32

    Private chrtRngX As Excel.Range
    Private chrtRngY As Excel.Range

    Private rngEnd As Int32

    ''' <summary> named range the block, mandatory
    ''' </summary>
    Sub New(ByRef _wkbk As Excel.Workbook)
        ' The named range passed here anchors the block. Initialise later builds every coordinate
        ' relative to the resulting topLeft_.
        MyBase.New(_wkbk, "OutStatPFFirstCell")
        ' The block name under which this wrapper is known, which is separate from the anchor
        ' range name.
        Me.blockName_ = "PFPortStatsTop"
    End Sub

    ''' <summary>Must be implemented. Creates coordinates relevant to this block.
    ''' Called when the workbook initializes
    ''' </summary>
    Public Overrides Sub Initialise(ByRef xmlInput As IOData)
        '' create the coordinates of this block 
        Me.coords_ = New pvLocationsOutputPtflPFStats(topLeft_)
        ' The coordinates are built from topLeft_, which the base constructor set, so this cannot
        ' run before construction. Every coords_ lookup in the other members depends on it.
        statGenerator = New PortfolioStatsGenerator
        ' Kept in a field because ReadFromXML sets values on it that WriteToXML reads back later.
        chrtRepoGenerator = ChartReportGenerator.GetChartReportGenerator
    End Sub

    ''' <summary>
    ''' Does nothing unless the wrapper is valid. Otherwise it clears the block's data, publishes
    ''' the emptied block and then clears its colours, in that order.
    ''' </summary>
    Public Overrides Sub Clear()
        If Me.IsValidWrapper Then
            block_.ClearAllData()
            Publish()
            ClearColours()
        End If
    End Sub


    ''' <summary>Writes the output data of the XML object into the EXCEL sheet and redraws the charts
    ''' </summary>
    Public Overrides Sub ReadFromXML(ByRef xmlInput As IOData)
        Dim c As CoordinatePair = Nothing
        ' The grid is a cached copy of the block's cells. Every write below goes into this array,
        ' and the sheet changes only when MyBase.Refresh(grid) runs at the end.
        Dim grid(,) As Object = MyBase.RefreshCacheHelper(Me.coords_, Me.topLeft_)
        Dim AsstList As New List(Of IODataPtflAsst)
        Dim countryDistDict As New Dictionary(Of String, Double)
        Dim countryDistVolDict As New Dictionary(Of Int32, Double)
        Dim idstryDistVolDict As New Dictionary(Of Int32, Double)

        ' Row offset for the top-obligor table. It advances once per asset, even when some of that
        ' asset's fields are missing, so each asset stays on its own row.
        Dim assetCnt As Int32 = 0

        '' copy over the inputs
        c = coords_("OutStatPFPtflPropsStart")
        ' Rows 0 to 15 below the props start cell hold the summary properties in a fixed order.
        ' getPFPtflProperties reads back the same rows in the same order, so the two lists must
        ' change together.
        If Not xmlInput.OutPortfolioProps Is Nothing Then
            If Not xmlInput.OutPortfolioProps.PtflPF Is Nothing Then
                With xmlInput.OutPortfolioProps.PtflPF
                    ' A negative value is taken to mean the property is absent, so that cell keeps
                    ' whatever the cache held. For example, with WAL = -1, row 5 is left
                    ' unchanged, while Notional = 0 is written and also passed to the chart
                    ' generator.
                    If .Notional >= 0 Then
                        grid(c.TopLeft.Row + 0, c.TopLeft.Col + 0) = .Notional
                        chrtRepoGenerator.setParTotalPF(.Notional)
                    End If
                    If .NumOblg >= 0 Then
                        grid(c.TopLeft.Row + 1, c.TopLeft.Col + 0) = .NumOblg
                    End If
                    If .NumAssets >= 0 Then
                        grid(c.TopLeft.Row + 2, c.TopLeft.Col + 0) = .NumAssets
                    End If
                    If .PtflWARalpha IsNot Nothing Then
                        ' The alphabetic rating is stored in upper case.
                        grid(c.TopLeft.Row + 3, c.TopLeft.Col + 0) = UCase(.PtflWARalpha)
                    End If
                    If .PftlWARnum >= 0 Then
                        grid(c.TopLeft.Row + 4, c.TopLeft.Col + 0) = .PftlWARnum
                    End If
                    If .WAL >= 0 Then
                        grid(c.TopLeft.Row + 5, c.TopLeft.Col + 0) = .WAL
                    End If
                    If .MaxLife >= 0 Then
                        grid(c.TopLeft.Row + 6, c.TopLeft.Col + 0) = .MaxLife
                    End If
                    If .PCL >= 0 Then
                        grid(c.TopLeft.Row + 7, c.TopLeft.Col + 0) = .PCL
                    End If
                    If .WAM >= 0 Then
                        grid(c.TopLeft.Row + 8, c.TopLeft.Col + 0) = .WAM
                    End If
                    If .WAOneYrPD >= 0 Then
                        grid(c.TopLeft.Row + 9, c.TopLeft.Col + 0) = .WAOneYrPD
                    End If
                    If .AmortNotional >= 0 Then
                        grid(c.TopLeft.Row + 10, c.TopLeft.Col + 0) = .AmortNotional
                    End If
                    If .LargstOblgNotionalPrct >= 0 Then
                        grid(c.TopLeft.Row + 11, c.TopLeft.Col + 0) = .LargstOblgNotionalPrct
                    End If
                    If .Largst10OblgNotionalPrct >= 0 Then
                        grid(c.TopLeft.Row + 12, c.TopLeft.Col + 0) = .Largst10OblgNotionalPrct
                    End If
                    If .LargstIndustByOblg IsNot Nothing Then
                        grid(c.TopLeft.Row + 13, c.TopLeft.Col + 0) = .LargstIndustByOblg
                    End If
                    If .OcuOblg >= 0 Then
                        grid(c.TopLeft.Row + 14, c.TopLeft.Col + 0) = .OcuOblg
                    End If
                    If .Foreclosed >= 0 Then
                        grid(c.TopLeft.Row + 15, c.TopLeft.Col + 0) = .Foreclosed
                    End If

                End With
                ' The model version goes in row 16. It is written only when the portfolio
                ' properties exist, and getPFPtflProperties does not read this row back.
                If Not xmlInput.Para Is Nothing Then
                    If Not xmlInput.Para.ModelVersion Is Nothing Then
                        grid(c.TopLeft.Row + 16, c.TopLeft.Col + 0) = xmlInput.Para.ModelVersion.v
                    End If
                End If

            End If

        End If

        ' All three objects are checked before the list is walked, so a missing link in the chain
        ' only leaves the dictionary empty. An empty dictionary then sends control to the
        ' grid-only refresh in the Else branch.
        If Not xmlInput.OutPortfolioStats Is Nothing AndAlso
            Not xmlInput.OutPortfolioStats.PtflPF Is Nothing AndAlso
            Not xmlInput.OutPortfolioStats.PtflPF.TopOblgList Is Nothing Then

            For Each kvp As SISPair In xmlInput.OutPortfolioStats.PtflPF.TopOblgList
                If (Not kvp Is Nothing) AndAlso (Not kvp.s Is Nothing) Then
                    ' Despite its name, this dictionary holds the top-obligor pairs, keyed by s
                    ' with value v. Pairs with no name are skipped, and a repeated name makes
                    ' Dictionary.Add throw an ArgumentException, which ends the method before
                    ' anything reaches the sheet.
                    countryDistDict.Add(kvp.s, kvp.v)
                End If
            Next

        End If

        ' The chart redraw happens only inside this block. It runs only when at least one
        ' top-obligor pair with a name was read. With none, only the grid is refreshed to the
        ' sheet.
        If countryDistDict.Count > 0 Then
            ' The generator expands the pairs into asset records using the whole IOData. Each
            ' returned asset fills one row, at offset assetCnt, across the obligor columns.
            AsstList = statGenerator.generateLargeOblgList(xmlInput, countryDistDict)
            If AsstList.Count > 0 Then
                For Each aa As IODataPtflAsst In AsstList
                    If Not aa.Ain.Issuer.IID Is Nothing AndAlso Not aa.Ain.Issuer.IID.v Is Nothing Then
                        c = coords_("OutStatPFIssuerID")
                        ' Each column has its own named coordinate, and all of them share the row
                        ' offset assetCnt. For example, the third asset goes in row TopLeft.Row +
                        ' 2 of every obligor column.
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Ain.Issuer.IID.v
                    End If

                    If Not aa.Ain.AID Is Nothing Then
                        c = coords_("OutStatPFAssetID")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Ain.AID.v
                    End If

                    If Not aa.Ain.ParVal Is Nothing Then
                        c = coords_("OutStatPFNotional")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Ain.ParVal.v
                    End If

                    If Not aa.Ain.Seniority Is Nothing Then
                        c = coords_("OutStatPFSeniority")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Ain.Seniority.v
                    End If

                    If Not aa.Ain.Issuer.PFLocR Is Nothing Then
                        c = coords_("OutStatPFLocRegion")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Ain.Issuer.PFLocR.v
                    End If

                    If Not aa.Ain.MatDate Is Nothing Then
                        c = coords_("OutStatPFMaturity")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Ain.MatDate.v
                    End If

                    If Not aa.AOstr Is Nothing Then
                        ' When a serialised output string is present, it is parsed and replaces
                        ' any Aout already on the asset. Without the string, an existing Aout is
                        ' still used below.
                        aa.Aout = xmlUtils.GetAssetOutputfromString(aa.AOstr)
                    End If

                    If Not aa.Aout Is Nothing Then

                        c = coords_("OutStatPFOneYrPD")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Aout.pd1y

                        c = coords_("OutStatPFWALPD")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Aout.pdwal

                        c = coords_("OutStatPFRatings")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Aout.ra

                        c = coords_("OutStatPFAAARR")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Aout.rr3a

                        c = coords_("OutStatPFBaseRR")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Aout.rrbs

                        c = coords_("OutStatPFEL")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Aout.el

                        c = coords_("OutStatPFWAL")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Aout.wal

                        c = coords_("OutStatPFOCU")
                        grid(c.TopLeft.Row + assetCnt, c.TopLeft.Col + 0) = aa.Aout.ocs

                    End If
                    ' Incremented after the asset's fields are written, so the first asset uses
                    ' offset 0.
                    assetCnt += 1
                Next
                ' The count is stored on the chart generator because WriteToXML later sizes its
                ' top-obligor array from it.
                chrtRepoGenerator.setObligorListCountPF(AsstList.Count)
            End If
            ' read asset based outputs
            ' write output
            If Not xmlInput.OutPortfolioStats Is Nothing Then
                If Not xmlInput.OutPortfolioStats.PtflPF Is Nothing Then
                    Dim offSet As Int32 = 0
                    Dim colshift As Int32 = 0

                    If Not xmlInput.OutPortfolioStats.PtflPF.CountryDistrib Is Nothing Then
                        c = coords_("OutStatPFCountryDistStart")
                        For Each cd As SISPair In xmlInput.OutPortfolioStats.PtflPF.CountryDistrib
                            ' Only countries with a positive value get a row, and offSet advances
                            ' only for those rows, so countryRngXCnt counts charted rows rather
                            ' than input pairs. For example, values 0.4, 0 and 0.6 fill rows 0 and
                            ' 1, and the count is 2.
                            If Not cd Is Nothing AndAlso cd.v > 0 Then
                                grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 0) = cd.s
                                grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 1) = cd.v
                                grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 2) = cd.ss
                                offSet += 1
                            End If
                        Next
                        ' The country count is assigned only when CountryDistrib exists. The WAL
                        ' count below is assigned even when its list is missing, which gives 0.
                        countryRngXCnt = offSet
                    End If

                    offSet = 0
                    c = coords_("OutStatPFWALDistStart")
                    If Not xmlInput.OutPortfolioStats.PtflPF.WALDist Is Nothing Then
                        For Each cd As SISPair In xmlInput.OutPortfolioStats.PtflPF.WALDist
                            If Not cd Is Nothing Then
                                grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 0) = cd.s
                                grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 1) = cd.v
                                offSet += 1
                            End If
                        Next
                    End If
                    ' WAL rows skip only Nothing entries, so zero-valued buckets are still written
                    ' and counted.
                    WALrngXCnt = offSet

                    offSet = 0
                    c = coords_("OutStatPFRRDistStart")
                    If Not xmlInput.OutPortfolioStats.PtflPF.BaseRRDist Is Nothing Then
                        For Each cd As SISPair In xmlInput.OutPortfolioStats.PtflPF.BaseRRDist
                            If Not cd Is Nothing Then
                                grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 0) = cd.s
                                grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 1) = cd.v
                                offSet += 1
                            End If
                        Next
                        ' Set inside the null check, so with no BaseRRDist the chart uses the
                        ' count left from an earlier call.
                        baseRRrngXCnt = offSet
                    End If

                    ' The rating and amortisation tables are written only when the portfolio has
                    ' an asset list, even though their data comes from OutPortfolioStats.
                    If Not xmlInput.Ptfl.Asst Is Nothing Then
                        offSet = 0
                        c = coords_("OutStatPFRatingDistStart")
                        If Not xmlInput.OutPortfolioStats.PtflPF.RatDist Is Nothing Then
                            For Each cd As SISPair In xmlInput.OutPortfolioStats.PtflPF.RatDist
                                If Not cd Is Nothing Then
                                    grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 0) = cd.s
                                    grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 1) = cd.v
                                    offSet += 1
                                End If
                            Next
                        End If
                        ' Set whenever assets exist, which gives 0 if RatDist is missing.
                        ratingRngXCnt = offSet
                    End If

                    If Not xmlInput.Ptfl.Asst Is Nothing Then
                        offSet = 0
                        c = coords_("OutStatPFAmoDistStart")
                        If Not xmlInput.OutPortfolioStats.PtflPF.AmoDist Is Nothing Then
                            For Each cd As SISPair In xmlInput.OutPortfolioStats.PtflPF.AmoDist
                                If Not cd Is Nothing Then
                                    grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 0) = cd.s
                                    grid(c.TopLeft.Row + offSet, c.TopLeft.Col + 1) = cd.v
                                    ' Every non-null bucket gets a row, but only positive ones are
                                    ' counted. For example, values 0.5, 0, 0.3 and 0 write four
                                    ' rows and give an amoRngXCnt of 2, which then limits the
                                    ' amortisation chart to two rows.
                                    If cd.v > 0.0 Then
                                        amoRngXCnt += 1
                                    End If
                                    offSet += 1
                                End If
                            Next
                        End If
                    End If
                End If

            End If

            ' The sheet is unprotected so the chart objects can be deleted. It is protected again
            ' before the grid is refreshed.
            Me.coords_.InitialisedLocation.Worksheet.Unprotect("<sheet-password>")

            ' deleting the existing charts on this sheet
            Dim chartObjs As Excel.ChartObjects = CType(Me.coords_.InitialisedLocation.Worksheet.ChartObjects, Excel.ChartObjects)
            ' Excel collections are indexed from 1. Walking from Count down to 1 keeps the indexes
            ' that remain valid after each Delete.
            For idx As Int32 = chartObjs.Count To 1 Step -1
                Dim tempChart As Excel.ChartObject = CType(chartObjs.Item(idx), Excel.ChartObject)
                If (Not tempChart Is Nothing) Then
                    ' Delete takes each chart off the sheet, so every chart below is built from
                    ' scratch rather than updated.
                    tempChart.Delete()
                End If
            Next

            Me.coords_.InitialisedLocation.Worksheet.Protect("<sheet-password>")

            ' grid is being packaged here.
            MyBase.Refresh(grid)

            ' output charts
            chrtRepoGenerator.CountryDistChart(coords_.InitialisedLocation.Worksheet, "OutStatPFCountryDistStart", countryRngXCnt)

            chrtRepoGenerator.RatingsChart(coords_.InitialisedLocation.Worksheet, "OutStatPFRatingDistStart", ratingRngXCnt)

            chrtRepoGenerator.WALChart(coords_.InitialisedLocation.Worksheet, "OutStatPFWALDistStart", WALrngXCnt)

            chrtRepoGenerator.BaseRRChart(coords_.InitialisedLocation.Worksheet, "OutStatPFRRDistStart", baseRRrngXCnt)

            ' The amortisation chart is drawn only when at least one bucket had a positive value.
            ' The other four charts are always requested, even with a count of 0.
            If amoRngXCnt > 0 Then
                chrtRepoGenerator.AmortisationChart(coords_.InitialisedLocation.Worksheet, "OutStatPFAmoDistStart", amoRngXCnt)
            End If
            ' Reset here because the count is added to rather than assigned. Without the reset,
            ' the next call would chart too many rows.
            amoRngXCnt = 0
        Else
            ' When there are no top-obligor pairs, only the grid is written. No distribution
            ' tables are filled from the input and no charts are deleted or redrawn, so the
            ' existing charts stay on the sheet.
            MyBase.Refresh(grid)
        End If

    End Sub

    ''' <summary>Copies the values from the EXCEL sheet into the XML object.
    ''' This is only relevant for outputs or work that fits in or out of the GAM boundary.
    ''' </summary>
    Public Overrides Sub WriteToXML(ByRef xmlInput As IOData)

        Dim c As CoordinatePair = coords_("OutStatPFPtflPropsStart")
        Dim str As String = ""
        Dim objCnt As Decimal = 0
        Dim xportfolioPF As IODataOutPortfolioProps

        ' property based stats
        If Not xmlInput.OutPortfolioProps Is Nothing Then
            ' Column 0 is the same column that ReadFromXML writes the properties into.
            xmlInput.OutPortfolioProps.PtflPF = getPFPtflProperties(0)
        Else
            xmlInput.OutPortfolioProps = New IODataOutPortfolioProps
            xmlInput.OutPortfolioProps.PtflPF = getPFPtflProperties(0)
        End If

        ' output portfolio stats
        If xmlInput.OutPortfolioStats Is Nothing Then
            xmlInput.OutPortfolioStats = New IODataOutPortfolioStats
        End If
        ' PtflPF is always replaced, so every statistics list is rebuilt from the sheet and
        ' nothing from the incoming object is kept.
        xmlInput.OutPortfolioStats.PtflPF = New IODataOutPortfolioStatsPtflPF

        ' countryDist 
        c = coords_("OutStatPFCountryDistStart")
        ' The number of rows comes from the height of the named range. For example, TopLeft.Row 10
        ' and BottomRight.Row 19 give 10 entries, indexed 0 to 9.
        Dim arrCnt As Int32 = c.BottomRight.Row - c.TopLeft.Row + 1
        Dim countryDistArray(arrCnt - 1) As SISPair

        For i = 0 To arrCnt - 1
            If GetObjectStr("OutStatPFCountryDistStart", str, i, 0) Then
                ' An entry is created only when the name cell reads successfully. Rows that fail
                ' stay Nothing in the array, so the array length always equals the range height.
                countryDistArray(i) = New SISPair
                countryDistArray(i).s = str
                GetObjectDec("OutStatPFCountryDistStart", objCnt, i, 1)
                countryDistArray(i).v = objCnt
                GetObjectStr("OutStatPFCountryDistStart", str, i, 2)
                countryDistArray(i).ss = str
            End If
        Next
        ' The whole array, including any Nothing slots, replaces the country distribution.
        xmlInput.OutPortfolioStats.PtflPF.CountryDistrib = countryDistArray


        c = coords_("OutStatPFRatingDistStart")
        arrCnt = c.BottomRight.Row - c.TopLeft.Row + 1
        Dim ratingDistArray(arrCnt - 1) As SISPair

        For i = 0 To arrCnt - 1
            If GetObjectStr("OutStatPFRatingDistStart", str, i, 0) Then
                ratingDistArray(i) = New SISPair
                ratingDistArray(i).s = str
                GetObjectDec("OutStatPFRatingDistStart", objCnt, i, 1)
                ratingDistArray(i).v = objCnt
            End If
        Next
        xmlInput.OutPortfolioStats.PtflPF.RatDist = ratingDistArray

        ' wal dist
        c = coords_("OutStatPFWALDistStart")
        arrCnt = c.BottomRight.Row - c.TopLeft.Row + 1
        Dim waldistArray(arrCnt - 1) As SISPair

        For i = 0 To arrCnt - 1
            If GetObjectStr("OutStatPFWALDistStart", str, i, 0) Then
                waldistArray(i) = New SISPair
                waldistArray(i).s = str
                GetObjectDec("OutStatPFWALDistStart", objCnt, i, 1)
                waldistArray(i).v = objCnt
            End If
        Next
        xmlInput.OutPortfolioStats.PtflPF.WALDist = waldistArray

        ' basedRR dist
        c = coords_("OutStatPFRRDistStart")
        arrCnt = c.BottomRight.Row - c.TopLeft.Row + 1
        Dim basedistArray(arrCnt - 1) As SISPair

        For i = 0 To arrCnt - 1
            If GetObjectStr("OutStatPFRRDistStart", str, i, 0) Then
                basedistArray(i) = New SISPair
                basedistArray(i).s = str
                GetObjectDec("OutStatPFRRDistStart", objCnt, i, 1)
                basedistArray(i).v = objCnt
            End If
        Next
        xmlInput.OutPortfolioStats.PtflPF.BaseRRDist = basedistArray

        ' amo dist
        c = coords_("OutStatPFAmoDistStart")
        arrCnt = c.BottomRight.Row - c.TopLeft.Row + 1
        Dim amodistArray(arrCnt - 1) As SISPair

        For i = 0 To arrCnt - 1
            If GetObjectStr("OutStatPFAmoDistStart", str, i, 0) Then
                amodistArray(i) = New SISPair
                amodistArray(i).s = str
                GetObjectDec("OutStatPFAmoDistStart", objCnt, i, 1)
                amodistArray(i).v = objCnt
            End If
        Next
        xmlInput.OutPortfolioStats.PtflPF.AmoDist = amodistArray


        ' obligor Outputs
        c = coords_("OutStatPFAssetID")
        ' The count comes from the last ReadFromXML rather than from the sheet. When it is 0, the
        ' declaration below gives an empty array, and the loop does not run.
        arrCnt = chrtRepoGenerator.getObligorListCountPF()
        ' Name and value are read from column offsets 0 and 1 relative to the OutStatPFAssetID
        ' coordinate.
        Dim oblgListArr(arrCnt - 1) As SISPair
        For i = 0 To arrCnt - 1
            If GetObjectStr("OutStatPFAssetID", str, i, 0) Then
                oblgListArr(i) = New SISPair
                oblgListArr(i).s = str
                GetObjectDec("OutStatPFAssetID", objCnt, i, 1)
                oblgListArr(i).v = objCnt

            End If
        Next
        xmlInput.OutPortfolioStats.PtflPF.TopOblgList = oblgListArr


    End Sub

    ''' <summary>retrieves proprties of Portfolio based collateral type
    ''' </summary>
    ''' <remarks>It is probably using a bulk retrieve of values, see OutputAssetPropWrapper</remarks>
    Private Function getPFPtflProperties(ByVal idxCol As Int32) As PtflProps
        ' A fresh PtflProps is returned each time, so fields whose cells cannot be read keep the
        ' type's defaults.
        Dim ptflProps As New PtflProps
        Dim c As CoordinatePair = coords_("OutStatPFPtflPropsStart")
        Dim intVal As Int32 = 0
        Dim str As String = 0.0
        Dim decVal As Decimal = 0.0
        Dim decVal2 As Decimal = 0
        Dim intval2 As Int32 = 0
        ' The string starts as "n/a". It is assigned to a property only when GetObjectStr reports
        ' success.
        str = "n/a"

        ' Each GetObject* call writes the cell value into its ByRef variable and returns whether
        ' it succeeded. Rows 0 to 15 in column idxCol mirror the order ReadFromXML writes.
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 0, idxCol) Then
            ptflProps.Notional = decVal
        End If
        If GetObjectInt("OutStatPFPtflPropsStart", intVal, 1, idxCol) Then
            ptflProps.NumOblg = intVal
        End If
        If GetObjectInt("OutStatPFPtflPropsStart", intVal, 2, idxCol) Then
            ptflProps.NumAssets = intVal
        End If
        If GetObjectStr("OutStatPFPtflPropsStart", str, 3, idxCol) Then
            ptflProps.PtflWARalpha = str
        End If
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 4, idxCol) Then
            ptflProps.PftlWARnum = decVal
        End If
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 5, idxCol) Then
            ptflProps.WAL = decVal
        End If
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 6, idxCol) Then
            ptflProps.MaxLife = decVal
        End If
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 7, idxCol) Then
            ptflProps.PCL = decVal
        End If
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 8, idxCol) Then
            ptflProps.WAM = decVal
        End If
        ' The one-year PD is read into its own Decimal, decVal2. Every other numeric property
        ' shares decVal.
        If GetObjectDec("OutStatPFPtflPropsStart", decVal2, 9, idxCol) Then
            ptflProps.WAOneYrPD = decVal2
        End If
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 10, idxCol) Then
            ptflProps.AmortNotional = decVal
        End If
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 11, idxCol) Then
            ptflProps.LargstOblgNotionalPrct = decVal
        End If
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 12, idxCol) Then
            ptflProps.Largst10OblgNotionalPrct = decVal
        End If
        If GetObjectStr("OutStatPFPtflPropsStart", str, 13, idxCol) Then
            ptflProps.LargstIndustByOblg = str
        End If
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 14, idxCol) Then
            ptflProps.OcuOblg = decVal
        End If
        If GetObjectDec("OutStatPFPtflPropsStart", decVal, 15, idxCol) Then
            ptflProps.Foreclosed = decVal
        End If

        ' The caller assigns this object directly to OutPortfolioProps.PtflPF, replacing whatever
        ' was there.
        Return ptflProps
    End Function

End Class
End Module
End Namespace
