' Maps the asset-backed portfolio section of the workbook's output statistics sheet to and from
' the IOData model. ReadFromXML writes its values into a cached cell grid through named coordinate
' blocks: summary properties, a ranked list of the largest obligors, several distribution tables
' and a country/sub-sector by rating heat map. It then pushes the grid to the sheet and rebuilds
' the sheet's charts through the ChartReportGenerator. WriteToXML walks the same blocks in reverse
' to rebuild the IOData statistics, with getABSPtflProperties reading the summary column.
' Initialise must run first because it creates coords_ and both generators, and WriteToXML takes
' the top-obligor row count from what ReadFromXML last gave the chart generator.
#Region "Imports"

Imports VBAdaptor.PcmTypes
Imports VBAdaptor.DataModel
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.pvXML
Imports XL = Microsoft.Office.Interop.Excel
#End Region

Namespace DataModel.Wrappers
    ''' <summary>
    ''' Holds a factory so callers can obtain this wrapper through the shared WrapperBase type
    ''' without naming the concrete class.
    ''' </summary>
    Public Module OutputABSPortStats
        ''' <summary>
        ''' Builds a new wrapper bound to the given workbook; nothing is read or written until
        ''' Initialise runs.
        ''' </summary>
        Public Function makeWrapper(ByRef _wkbk As XL.Workbook) As WrapperBase
            Return New pvWrapperOutputPortABSStates(_wkbk)
        End Function

        ''' <summary>
        ''' Wrapper for the asset-backed portfolio statistics block. It keeps per-table row counts
        ''' between filling the grid and drawing the charts.
        ''' </summary>
        Public Class pvWrapperOutputPortABSStates : Inherits ExcelWrapperBase
#Region "Variables"

            ''' <summary>
            ''' Created in Initialise; it ranks the largest obligors and maps a rating code to a
            ''' heat-map column index.
            ''' </summary>
            Protected statGenerator As PortfolioStatsGenerator
            ''' <summary>
            ''' Obtained in Initialise from GetChartReportGenerator. It also carries state between
            ''' calls: the par total, the top-obligor count that WriteToXML reads back, and the
            ''' heat-map row count.
            ''' </summary>
            Protected chrtRepoGenerator As ChartReportGenerator
            Private chrtRngxMin As XL.Range
            Private chrtRngxMax As XL.Range
            Private chrtLeft As Double
            Private chrtTop As Double
            Private chrtWidth As Double = 450
            Private chrtNm As String
            ''' <summary>
            ''' Row counts of the tables written in ReadFromXML. Each is passed to the matching
            ''' chart call as the number of category rows to plot.
            ''' </summary>
            Private WALrngXCnt As Integer
            Private PDrngxCnt As Integer
            Private baseRRrngXCnt As Integer
            Private countryRngXCnt As Integer
            Private industryRngXCnt As Integer
            Private ratingRngXCnt As Integer
            ''' <summary>
            ''' Unlike the other counts, this counts amortisation rows with a positive value rather
            ''' than rows written. It is added to rather than assigned, so ReadFromXML resets it to
            ''' zero after charting.
            ''' </summary>
            Private amoRngXCnt As Integer
            Private chrtRngX As XL.Range
            Private chrtRngY As XL.Range
            Private rngEnd As Integer

#End Region

            ''' <summary>
            ''' Anchors the wrapper at the named cell "OutStatABSFirstCell" through the base class
            ''' and records its block name.
            ''' </summary>
            Public Sub New(ByRef _wkbk As XL.Workbook)
                MyBase.New(_wkbk, "OutStatABSFirstCell")
                blockName_ = "ABSPortStatsTop"
            End Sub

            ''' <summary>
            ''' Order matters here: coords_ must exist before Refresh and before any read or write
            ''' uses the named locations. Both generators are also needed by ReadFromXML and
            ''' WriteToXML.
            ''' </summary>
            Public Overrides Sub Initialise(ByRef xmlInput As IOData)
                coords_ = New pvLocationsOutptPtflABSStats(topLeft_)
                statGenerator = New PortfolioStatsGenerator
                ' The chart generator comes from GetChartReportGenerator rather than being
                ' constructed here.
                chrtRepoGenerator = ChartReportGenerator.GetChartReportGenerator()
                ' The first Refresh runs with no output grid, after the coordinates and generators
                ' are in place.
                Me.Refresh()
            End Sub

            ''' <summary>
            ''' Does nothing unless the wrapper is valid. Otherwise it clears the block's data,
            ''' publishes the empty block, and only then clears cell colours.
            ''' </summary>
            Public Overrides Sub Clear()
                If IsValidWrapper Then
                    block_.ClearAllData()
                    Publish()
                    ClearColours()
                End If
            End Sub

            ''' <summary>
            ''' Fills a grid of cell values from xmlInput and then pushes it to the sheet in one
            ''' Refresh(output) call. Cells are addressed as a named block's top-left corner plus a
            ''' row offset (one row per item) and a column offset. obligCnt is reused as the row
            ''' cursor for every table and reset before each one.
            ''' </summary>
            Public Overrides Sub ReadFromXML(ByRef xmlInput As IOData)
                Dim coordinateSpace As CoordinatePair = Nothing
                ' The grid starts from RefreshCacheHelper's result. Only the cells assigned below
                ' change before Refresh(output) pushes it back.
                Dim output(,) As Object = RefreshCacheHelper(coords_, topLeft_)
                Dim obligCnt As Integer = 0
                coordinateSpace = CType(coords_.Item("OutStatABSPtflPropsStart"), CoordinatePair)
                ' Maps obligor name to its amount from TopOblgList. The keys must be unique,
                ' because Dictionary.Add throws on a repeated name.
                Dim obligAmountRank As New Dictionary(Of String, Double)

                Dim Ptfl As New List(Of IODataPtflAsst)
                If Not xmlInput.OutPortfolioProps Is Nothing Then
                    If Not xmlInput.OutPortfolioProps.PtflABS Is Nothing Then
                        Dim ptflABSProps As PtflProps = xmlInput.OutPortfolioProps.PtflABS
                        ' Summary properties occupy fixed row offsets in one column: 0 notional, 1
                        ' obligor count, 2 asset count, 3 rating text, 4 numeric rating, and so on
                        ' to 15 foreclosed. A negative number (or Nothing for text) means
                        ' "absent", and the existing cell is left as it was.
                        If ptflABSProps.Notional >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 0, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.Notional
                            ' The notional also becomes the ABS par total held by the chart
                            ' generator.
                            chrtRepoGenerator.setParTotalABS(ptflABSProps.Notional)
                        End If

                        If ptflABSProps.NumOblg >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 1, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.NumOblg
                        End If
                        If ptflABSProps.NumAssets >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 2, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.NumAssets
                        End If
                        If Not ptflABSProps.PtflWARalpha Is Nothing Then
                            ' The alphabetic weighted rating is stored upper-cased.
                            output(coordinateSpace.TopLeft.Row + 3, coordinateSpace.TopLeft.Col + 0) = UCase(ptflABSProps.PtflWARalpha)
                        End If
                        If ptflABSProps.PftlWARnum >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 4, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.PftlWARnum
                        End If
                        If ptflABSProps.WAL >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 5, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.WAL
                        End If
                        If ptflABSProps.MaxLife >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 6, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.MaxLife
                        End If
                        If ptflABSProps.PCL >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 7, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.PCL
                        End If
                        If ptflABSProps.WAM >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 8, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.WAM
                        End If
                        If ptflABSProps.WAOneYrPD >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 9, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.WAOneYrPD
                        End If
                        If ptflABSProps.AmortNotional >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 10, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.AmortNotional
                        End If
                        If ptflABSProps.LargstOblgNotionalPrct >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 11, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.LargstOblgNotionalPrct
                        End If
                        If ptflABSProps.Largst10OblgNotionalPrct >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 12, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.Largst10OblgNotionalPrct
                        End If
                        If Not ptflABSProps.LargstIndustByOblg Is Nothing Then
                            output(coordinateSpace.TopLeft.Row + 13, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.LargstIndustByOblg
                        End If
                        If ptflABSProps.Foreclosed >= 0 Then
                            output(coordinateSpace.TopLeft.Row + 15, coordinateSpace.TopLeft.Col + 0) = ptflABSProps.Foreclosed
                        End If
                        ptflABSProps = Nothing

                        ' The model version goes one row below the summary properties, at offset
                        ' 16. It is written only when portfolio properties are present.
                        ' getABSPtflProperties does not read this row back.
                        If Not xmlInput.Para Is Nothing AndAlso Not xmlInput.Para.ModelVersion Is Nothing Then
                            output(coordinateSpace.TopLeft.Row + 16, coordinateSpace.TopLeft.Col + 0) = xmlInput.Para.ModelVersion.v
                        End If

                    End If
                End If
                If Not xmlInput.OutPortfolioStats Is Nothing Then
                    If Not xmlInput.OutPortfolioStats.PtflABS Is Nothing Then
                        ' Entries that are Nothing or have no name are skipped. Amounts are
                        ' converted with CDbl for the ranking dictionary.
                        If Not xmlInput.OutPortfolioStats.PtflABS.TopOblgList Is Nothing Then
                            'get largest obligors by obligor notional
                            For Each i As SISPair In xmlInput.OutPortfolioStats.PtflABS.TopOblgList
                                If Not i Is Nothing AndAlso Not i.s Is Nothing Then
                                    obligAmountRank.Add(i.s, CDbl(i.v))
                                End If
                            Next
                        End If

                    End If
                End If

                ' Everything after this point depends on at least one ranked obligor: the
                ' top-obligor table, the distribution tables, chart deletion, Refresh(output) and
                ' chart rebuilding. With an empty ranking, none of the values set above reach the
                ' sheet in this call.
                If obligAmountRank.Count > 0 Then
                    ' generateLargeOblgList turns the ranking into the assets to list. Each
                    ' returned asset becomes one row, and the list count later sizes the table in
                    ' WriteToXML.
                    Ptfl = statGenerator.generateLargeOblgList(xmlInput, obligAmountRank)
                    If Ptfl.Count > 0 Then
                        ' Ain and Ain.Issuer are dereferenced without checks, so every returned
                        ' asset must carry both. Each field below has its own named column block
                        ' and shares the row offset obligCnt. A missing field leaves its cell
                        ' unchanged.
                        For Each asst As IODataPtflAsst In Ptfl
                            'issuer ID
                            If Not asst.Ain.Issuer.IID Is Nothing Then
                                coordinateSpace = CType(coords_.Item("OutStatABSIssuerID"), CoordinatePair)
                                output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Ain.Issuer.IID.v
                            End If
                            'asset id
                            If Not asst.Ain.AID Is Nothing Then
                                coordinateSpace = CType(coords_.Item("OutStatABSAssetID"), CoordinatePair)
                                output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Ain.AID.v
                            End If
                            'parval
                            If Not asst.Ain.ParVal Is Nothing Then
                                coordinateSpace = CType(coords_.Item("OutStatABSNotional"), CoordinatePair)
                                output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Ain.ParVal.v               'assumes all inputs same currency
                            End If
                            'seniority
                            If Not asst.Ain.Seniority Is Nothing Then
                                coordinateSpace = CType(coords_.Item("OutStatABSSeniority"), CoordinatePair)
                                output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Ain.Seniority.v
                            End If
                            'country
                            If Not asst.Ain.Issuer.Country Is Nothing Then
                                coordinateSpace = CType(coords_.Item("OutStatABSCountry"), CoordinatePair)
                                output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Ain.Issuer.Country.v
                            End If
                            'Industry
                            If Not asst.Ain.Issuer.ABSSubsector Is Nothing Then
                                coordinateSpace = CType(coords_.Item("OutStatABSSector"), CoordinatePair)
                                output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Ain.Issuer.ABSSubsector.v
                            End If

                            'maturity
                            If Not asst.Ain.MatDate Is Nothing Then
                                coordinateSpace = CType(coords_.Item("OutStatABSMaturity"), CoordinatePair)
                                output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Ain.MatDate.v
                            End If

                            ' The asset's model output arrives as a string. It is deserialised
                            ' into asst.Aout, and only when that succeeds are the PD, rating,
                            ' recovery, expected loss and WAL columns filled.
                            If Not asst.AOstr Is Nothing Then
                                'deserialise output string
                                asst.Aout = xmlUtils.GetAssetOutputfromString(asst.AOstr)
                                'set outputs
                                If Not asst.Aout Is Nothing Then
                                    coordinateSpace = CType(coords_.Item("OutStatABSOneYrPD"), CoordinatePair)
                                    output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Aout.pd1y

                                    coordinateSpace = CType(coords_.Item("OutStatABSTenYrPD"), CoordinatePair)
                                    output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Aout.pd10y

                                    coordinateSpace = CType(coords_.Item("OutStatABSWALPD"), CoordinatePair)
                                    output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Aout.pdwal

                                    'rating string
                                    coordinateSpace = CType(coords_.Item("OutStatABSRatings"), CoordinatePair)
                                    output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Aout.ra

                                    coordinateSpace = CType(coords_.Item("OutStatABSAAARR"), CoordinatePair)
                                    output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Aout.rr3a

                                    coordinateSpace = CType(coords_.Item("OutStatABSBaseRR"), CoordinatePair)
                                    output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Aout.rrbs

                                    coordinateSpace = CType(coords_.Item("OutStatABSEL"), CoordinatePair)
                                    output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Aout.el

                                    coordinateSpace = CType(coords_.Item("OutStatABSWAL"), CoordinatePair)
                                    output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = asst.Aout.wal

                                End If
                            End If
                            ' The row advances once per asset even if every field was missing, so
                            ' rows stay aligned with list positions.
                            obligCnt += 1
                        Next
                        ' The chart generator keeps this count, and WriteToXML uses it to size the
                        ' top-obligor list.
                        chrtRepoGenerator.setObligorListCountABS(Ptfl.Count)
                    End If
                    If Not xmlInput.OutPortfolioStats Is Nothing Then
                        If Not xmlInput.OutPortfolioStats.PtflABS Is Nothing Then
                            obligCnt = 0
                            If Not xmlInput.OutPortfolioStats.PtflABS.CountryDistrib Is Nothing Then
                                coordinateSpace = CType(coords_.Item("OutStatABSCountryDistStart"), CoordinatePair)
                                For Each i As SISPair In xmlInput.OutPortfolioStats.PtflABS.CountryDistrib
                                    ' Country rows are written only for positive weights, so zero
                                    ' entries leave no gap. Example: weights 4, 0 and 2 fill rows
                                    ' 0 and 1, and the count becomes 2. Columns 0–2 hold the name,
                                    ' weight and the ss text.
                                    If Not i Is Nothing AndAlso i.v > 0 Then
                                        output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = i.s
                                        output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 1) = i.v
                                        output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 2) = i.ss
                                        obligCnt += 1
                                    End If
                                Next
                                ' Recorded only when the country list exists; otherwise the count
                                ' from the previous call stays in place.
                                countryRngXCnt = obligCnt
                            End If
                            obligCnt = 0
                            coordinateSpace = CType(coords_.Item("OutStatABSSectorDistStart"), CoordinatePair)
                            If Not xmlInput.OutPortfolioStats.PtflABS.SubSectorDist Is Nothing Then
                                For Each i As SISPair In xmlInput.OutPortfolioStats.PtflABS.SubSectorDist
                                    ' Same rule as the country table: non-positive weights are
                                    ' dropped and the rows stay contiguous.
                                    If Not i Is Nothing AndAlso i.v > 0 Then
                                        output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = i.s
                                        output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 1) = i.v
                                        output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 2) = i.ss
                                        obligCnt += 1
                                    End If
                                Next
                                industryRngXCnt = obligCnt
                            End If
                            obligCnt = 0
                            coordinateSpace = CType(coords_.Item("OutStatABSWALDistStart"), CoordinatePair)
                            ' The WAL buckets keep zero values: every non-Nothing entry takes a
                            ' row, with name and value only.
                            If Not xmlInput.OutPortfolioStats.PtflABS.WALDist Is Nothing Then
                                For Each i As SISPair In xmlInput.OutPortfolioStats.PtflABS.WALDist
                                    If Not i Is Nothing Then
                                        output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = i.s
                                        output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 1) = i.v
                                        obligCnt += 1
                                    End If
                                Next
                            End If
                            ' Set even when the list is absent, giving 0 in that case.
                            WALrngXCnt = obligCnt

                            obligCnt = 0
                            coordinateSpace = CType(coords_.Item("OutStatABSRRDistStart"), CoordinatePair)
                            ' Recovery-rate buckets follow the WAL rule, but the count is updated
                            ' only when the list exists.
                            If Not xmlInput.OutPortfolioStats.PtflABS.BaseRRDist Is Nothing Then
                                For Each i As SISPair In xmlInput.OutPortfolioStats.PtflABS.BaseRRDist
                                    If Not i Is Nothing Then
                                        output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = i.s
                                        output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 1) = i.v
                                        obligCnt += 1
                                    End If
                                Next
                                baseRRrngXCnt = obligCnt
                            End If

                            ' The rating distribution is written only when the input portfolio has
                            ' assets. xmlInput.Ptfl itself is dereferenced here, so it must not be
                            ' Nothing.
                            If Not xmlInput.Ptfl.Asst Is Nothing Then
                                obligCnt = 0
                                coordinateSpace = CType(coords_.Item("OutStatABSRatingDistStart"), CoordinatePair)
                                If Not xmlInput.OutPortfolioStats.PtflABS.RatDist Is Nothing Then
                                    For Each i As SISPair In xmlInput.OutPortfolioStats.PtflABS.RatDist
                                        If Not i Is Nothing Then
                                            output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = i.s
                                            output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 1) = i.v
                                            obligCnt += 1
                                        End If
                                    Next
                                End If
                                ratingRngXCnt = obligCnt
                            End If

                            obligCnt = 0
                            ' Maps each "country,sub-sector" key to its heat-map row. Several
                            ' rating entries for the same key then land on one row, in different
                            ' columns.
                            Dim ptflSectorRatingDictPair As New Dictionary(Of String, Long)
                            If Not xmlInput.OutPortfolioStats.PtflABS.RatingyContrySectorDist Is Nothing Then
                                coordinateSpace = CType(coords_.Item("OutStatABSSectorCountryRatingDistStart"), CoordinatePair)
                                For Each i As SISPair In xmlInput.OutPortfolioStats.PtflABS.RatingyContrySectorDist
                                    ' At most 500 distinct keys get rows. Once obligCnt reaches
                                    ' 500, later entries are ignored, including new ratings for
                                    ' rows that already exist.
                                    If obligCnt < 500 Then
                                        If Not i Is Nothing AndAlso i.v > 0 Then
                                            Dim pos As Long = 0
                                            ' For a new key, pos takes the next free row and both
                                            ' halves of the key are written. For a known key,
                                            ' TryGetValue returns its stored row. Example:
                                            ' ("GB,Auto", AA, 3) creates row 0, then ("GB,Auto",
                                            ' BBB, 2) reuses row 0 and fills only its rating
                                            ' column.
                                            If Not ptflSectorRatingDictPair.TryGetValue(i.s, pos) Then
                                                'New
                                                pos = obligCnt
                                                ' The key must contain a comma; without one,
                                                ' ElementAt(1) throws. The split text is the country
                                                ' (column 0) and the sub-sector (column 1), which
                                                ' WriteToXML joins again with a comma.
                                                output(coordinateSpace.TopLeft.Row + pos, coordinateSpace.TopLeft.Col + 0) = i.s.Split(","c).ElementAt(0)
                                                output(coordinateSpace.TopLeft.Row + pos, coordinateSpace.TopLeft.Col + 1) = i.s.Split(","c).ElementAt(1)
                                                ptflSectorRatingDictPair.Add(i.s, obligCnt)
                                                obligCnt += 1
                                            End If
                                            'update cell if rating match
                                            Dim ratIdx As Integer = 0
                                            If Not i.ss Is Nothing Then
                                                ' The rating text is upper-cased before lookup. Only
                                                ' a positive index from getRatingIdx writes the
                                                ' weight, at that column offset; other ratings are
                                                ' dropped for this row.
                                                ratIdx = statGenerator.getRatingIdx(i.ss.ToUpper)
                                                If ratIdx > 0 Then
                                                    output(coordinateSpace.TopLeft.Row + pos, coordinateSpace.TopLeft.Col + ratIdx) = i.v
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Called on every iteration with the current row count, so the
                                    ' generator ends up holding the final number of heat-map rows.
                                    chrtRepoGenerator.setNumRowsHeatMapABS(obligCnt)
                                Next
                            End If
                            ' Amortisation rows are written for every non-Nothing entry, but only
                            ' positive values are counted toward the chart. Example: values 5, 0
                            ' and 3 write three rows and leave amoRngXCnt at 2.
                            If Not xmlInput.Ptfl.Asst Is Nothing Then
                                obligCnt = 0
                                coordinateSpace = CType(coords_.Item("OutStatABSAmoDistStart"), CoordinatePair)
                                If Not xmlInput.OutPortfolioStats.PtflABS.AmoDist Is Nothing Then
                                    For Each i As SISPair In xmlInput.OutPortfolioStats.PtflABS.AmoDist
                                        If Not i Is Nothing Then
                                            output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 0) = i.s
                                            output(coordinateSpace.TopLeft.Row + obligCnt, coordinateSpace.TopLeft.Col + 1) = i.v
                                            If i.v > 0.0 Then
                                                amoRngXCnt += 1
                                            End If
                                            obligCnt += 1
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        ' Excel refuses to delete chart objects while the sheet is protected. The
                        ' sheet is unprotected for the deletion and protected again straight
                        ' after.
                        coords_.InitialisedLocation.Worksheet.Unprotect("<sheet-protection-password>")
                        Dim chtObj As XL.ChartObject

                        ' Every chart on the sheet is removed, so each read rebuilds the charts
                        ' instead of stacking new ones on old ones.
                        For Each chtObj In coords_.InitialisedLocation.Worksheet.ChartObjects
                            If Not chtObj Is Nothing Then
                                chtObj.Delete()
                            End If
                        Next
                        coords_.InitialisedLocation.Worksheet.Protect("<sheet-protection-password>")
                        ' The grid must reach the sheet before the charts are built, because each
                        ' chart call is given a named block and a row count to plot from the
                        ' cells.
                        Me.Refresh(output)
                        chrtRepoGenerator.CountryDistChart(coords_.InitialisedLocation.Worksheet, "OutStatABSCountryDistStart", countryRngXCnt)
                        chrtRepoGenerator.IndustryDistChart(coords_.InitialisedLocation.Worksheet, "OutStatABSSectorDistStart", industryRngXCnt)
                        chrtRepoGenerator.RatingsChart(coords_.InitialisedLocation.Worksheet, "OutStatABSRatingDistStart", ratingRngXCnt)
                        chrtRepoGenerator.WALChart(coords_.InitialisedLocation.Worksheet, "OutStatABSWALDistStart", WALrngXCnt)
                        chrtRepoGenerator.BaseRRChart(coords_.InitialisedLocation.Worksheet, "OutStatABSRRDistStart", baseRRrngXCnt)
                        ' The amortisation chart is drawn only when at least one bucket has a
                        ' positive value.
                        If amoRngXCnt > 0 Then
                            chrtRepoGenerator.AmortisationChart(coords_.InitialisedLocation.Worksheet, "OutStatABSAmoDistStart", amoRngXCnt)
                        End If
                        ' Reset because the count above is incremented rather than assigned.
                        amoRngXCnt = 0
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Rebuilds the ABS portfolio properties and statistics in xmlInput from the sheet.
            ''' Missing containers are created, and the whole PtflABS statistics object is replaced.
            ''' Each distribution table is read across its full configured height, BottomRight.Row −
            ''' TopLeft.Row + 1. Example: a block spanning rows 10 to 29 gives a 20-slot array.
            ''' </summary>
            Public Overrides Sub WriteToXML(ByRef xmlInput As IOData)
                Dim coordinateSpace As CoordinatePair = coords_.Item("OutStatABSPtflPropsStart")
                Dim outputStr As String = ""
                Dim outputDbl As String = CStr(0.0)

                'PortfolioStats
                If Not xmlInput.OutPortfolioProps Is Nothing Then
                    ' The summary is read from column 0 of the properties block.
                    xmlInput.OutPortfolioProps.PtflABS = getABSPtflProperties(0)
                Else
                    xmlInput.OutPortfolioProps = New IODataOutPortfolioProps
                    xmlInput.OutPortfolioProps.PtflABS = Me.getABSPtflProperties(0)
                End If

                If xmlInput.OutPortfolioStats Is Nothing Then
                    xmlInput.OutPortfolioStats = New IODataOutPortfolioStats
                End If
                ' A fresh statistics object discards any lists the input already held, so only
                ' what the sheet shows survives.
                xmlInput.OutPortfolioStats.PtflABS = New IODataOutPortfolioStatsPtflABS
                'Country Distribution
                coordinateSpace = CType(coords_.Item("OutStatABSCountryDistStart"), CoordinatePair)
                Dim countryRange As Integer = (coordinateSpace.BottomRight.Row - coordinateSpace.TopLeft.Row + 1)                                  'maximum range
                ' Slots for rows whose name cell GetObjectStr does not report as read stay
                ' Nothing. The array therefore keeps the sheet's row positions, gaps included.
                Dim countryDist(countryRange - 1) As SISPair
                For countryCounter As Integer = 0 To countryRange - 1
                    If GetObjectStr("OutStatABSCountryDistStart", outputStr, countryCounter, 0) Then
                        countryDist(countryCounter) = New SISPair
                        countryDist(countryCounter).s = outputStr
                        ' The weight comes back as text through outputDbl and is converted with
                        ' CDec.
                        GetObjectDec("OutStatABSCountryDistStart", outputDbl, countryCounter, 1)
                        countryDist(countryCounter).v = CDec(outputDbl)
                        GetObjectStr("OutStatABSCountryDistStart", outputStr, countryCounter, 2)
                        countryDist(countryCounter).ss = outputStr
                    End If
                Next
                xmlInput.OutPortfolioStats.PtflABS.CountryDistrib = countryDist

                'SectorDistribition
                coordinateSpace = CType(coords_.Item("OutStatABSSectorDistStart"), CoordinatePair)
                Dim industryRange As Integer = (coordinateSpace.BottomRight.Row - coordinateSpace.TopLeft.Row + 1)                                  'maximum range
                Dim subSectorDist(industryRange - 1) As SISPair
                For subSectorCounter As Integer = 0 To industryRange - 1
                    If GetObjectStr("OutStatABSSectorDistStart", outputStr, subSectorCounter, 0) Then
                        subSectorDist(subSectorCounter) = New SISPair
                        subSectorDist(subSectorCounter).s = outputStr
                        GetObjectDec("OutStatABSSectorDistStart", outputDbl, subSectorCounter, 1)
                        subSectorDist(subSectorCounter).v = CDec(outputDbl)
                        GetObjectStr("OutStatABSSectorDistStart", outputStr, subSectorCounter, 2)
                        subSectorDist(subSectorCounter).ss = outputStr
                    End If
                Next
                xmlInput.OutPortfolioStats.PtflABS.SubSectorDist = subSectorDist

                'Rating Distribution
                coordinateSpace = CType(coords_.Item("OutStatABSRatingDistStart"), CoordinatePair)

                Dim ratingRange As Integer = (coordinateSpace.BottomRight.Row - coordinateSpace.TopLeft.Row + 1)
                Dim ratDist(ratingRange - 1) As SISPair
                For ratingCounter As Integer = 0 To ratingRange - 1
                    If GetObjectStr("OutStatABSRatingDistStart", outputStr, ratingCounter, 0) Then
                        ratDist(ratingCounter) = New SISPair
                        ratDist(ratingCounter).s = outputStr
                        GetObjectDec("OutStatABSRatingDistStart", outputDbl, ratingCounter, 1)
                        ratDist(ratingCounter).v = CDec(outputDbl)
                    End If
                Next
                xmlInput.OutPortfolioStats.PtflABS.RatDist = ratDist

                'weighted average life
                coordinateSpace = CType(coords_.Item("OutStatABSWALDistStart"), CoordinatePair)
                Dim walRange As Integer = (coordinateSpace.BottomRight.Row - coordinateSpace.TopLeft.Row + 1)
                Dim walDist(walRange - 1) As SISPair
                For walCounter As Integer = 0 To walRange - 1
                    If GetObjectStr("OutStatABSWALDistStart", outputStr, walCounter, 0) Then
                        walDist(walCounter) = New SISPair
                        walDist(walCounter).s = outputStr
                        GetObjectDec("OutStatABSWALDistStart", outputDbl, walCounter, 1)
                        walDist(walCounter).v = CDec(outputDbl)
                    End If
                Next
                xmlInput.OutPortfolioStats.PtflABS.WALDist = walDist

                'recovery rate distribution
                coordinateSpace = CType(coords_.Item("OutStatABSRRDistStart"), CoordinatePair)
                Dim BaseRRRange As Integer = (coordinateSpace.BottomRight.Row - coordinateSpace.TopLeft.Row + 1)
                Dim baseRRDist(BaseRRRange - 1) As SISPair
                For BaseRRCounter As Integer = 0 To BaseRRRange - 1
                    If GetObjectStr("OutStatABSRRDistStart", outputStr, BaseRRCounter, 0) Then
                        baseRRDist(BaseRRCounter) = New SISPair
                        baseRRDist(BaseRRCounter).s = outputStr
                        GetObjectDec("OutStatABSRRDistStart", outputDbl, BaseRRCounter, 1)
                        baseRRDist(BaseRRCounter).v = CDec(outputDbl)
                    End If
                Next
                xmlInput.OutPortfolioStats.PtflABS.BaseRRDist = baseRRDist
                'amortization by year
                coordinateSpace = CType(coords_.Item("OutStatABSAmoDistStart"), CoordinatePair)
                Dim amoRange As Integer = (coordinateSpace.BottomRight.Row - coordinateSpace.TopLeft.Row + 1)
                Dim amoDist(amoRange - 1) As SISPair
                For amoCounter As Integer = 0 To amoRange - 1
                    If GetObjectStr("OutStatABSAmoDistStart", outputStr, amoCounter, 0) Then
                        amoDist(amoCounter) = New SISPair
                        amoDist(amoCounter).s = outputStr
                        GetObjectDec("OutStatABSAmoDistStart", outputDbl, amoCounter, 1)
                        amoDist(amoCounter).v = CDec(outputDbl)
                    End If
                Next
                xmlInput.OutPortfolioStats.PtflABS.AmoDist = amoDist
                coordinateSpace = CType(coords_.Item("OutStatABSAssetID"), CoordinatePair)
                ' Unlike the other tables, the size comes from the count ReadFromXML gave the
                ' chart generator, not from the block height. A count of 0 gives an empty array.
                Dim topOblgRange As Integer = CInt(chrtRepoGenerator.getObligorListCountABS)
                Dim topOblgList(topOblgRange - 1) As SISPair
                For topOblg As Integer = 0 To topOblgRange - 1
                    ' Column 0 of the asset ID block supplies the name, and the column beside it
                    ' supplies the value.
                    If GetObjectStr("OutStatABSAssetID", outputStr, topOblg, 0) Then
                        topOblgList(topOblg) = New SISPair
                        topOblgList(topOblg).s = outputStr
                        GetObjectDec("OutStatABSAssetID", outputDbl, topOblg, 1)
                        topOblgList(topOblg).v = CDec(outputDbl)
                    End If
                Next
                xmlInput.OutPortfolioStats.PtflABS.TopOblgList = topOblgList
                coordinateSpace = CType(coords_.Item("OutStatABSSectorCountryRatingDistStart"), CoordinatePair)
                ' The heat map is read row by row. A row counts only if both its country (column
                ' 0) and sub-sector (column 1) cells can be read.
                Dim RatingRowCount As Integer = (coordinateSpace.BottomRight.Row - coordinateSpace.TopLeft.Row) + 1
                Dim CountryCode, SubSectorCode, RatingCode As String
                CountryCode = ""
                SubSectorCode = ""
                RatingCode = ""
                Dim RatingyContrySectorDist As New List(Of SISPair)
                For rowIdx As Integer = 0 To RatingRowCount - 1
                    If GetObjectStr("OutStatABSSectorCountryRatingDistStart", CountryCode, rowIdx, 0) = True Then
                        If GetObjectStr("OutStatABSSectorCountryRatingDistStart", SubSectorCode, rowIdx, 1) = True Then
                            ' Rating columns sit at offsets 2 to 28. Each readable numeric cell
                            ' becomes one pair, so empty columns produce no entries.
                            For colIdx As Integer = 0 To 26
                                If GetObjectDec("OutStatABSSectorCountryRatingDistStart", outputDbl, rowIdx, colIdx + 2) = True Then
                                    ' Row offset −1 is the header row above the block, which holds
                                    ' the rating code for that column.
                                    GetObjectStr("OutStatABSSectorCountryRatingDistStart", RatingCode, -1, colIdx + 2)
                                    Dim ptflSectorRationgPair As New SISPair
                                    ' The key is rebuilt in the same "country,sub-sector" form
                                    ' that ReadFromXML splits on the comma.
                                    ptflSectorRationgPair.s = CountryCode & "," & SubSectorCode
                                    ptflSectorRationgPair.ss = RatingCode
                                    ptflSectorRationgPair.v = CDec(outputDbl)
                                    RatingyContrySectorDist.Add(ptflSectorRationgPair)
                                End If
                            Next
                        End If
                    End If
                Next
                ' Copies the list into an array in reading order. With no entries the bound is −1,
                ' which gives an empty array.
                Dim ratingCountrySectorArr(RatingyContrySectorDist.Count - 1) As SISPair
                Dim ptflSectorRatingPairCount As Integer = 0
                For Each ptflSectorRatingPair As SISPair In RatingyContrySectorDist
                    ratingCountrySectorArr(ptflSectorRatingPairCount) = ptflSectorRatingPair
                    ptflSectorRatingPairCount += 1
                Next
                xmlInput.OutPortfolioStats.PtflABS.RatingyContrySectorDist = ratingCountrySectorArr
            End Sub

            ''' <summary>
            ''' Reads the summary properties from column idxCol of the properties block, using the
            ''' same row offsets ReadFromXML writes: 0 to 13 and 15, plus offset 14 for OcuOblg. A
            ''' field changes only when its getter reports success; otherwise PtflProps keeps its
            ''' default value.
            ''' </summary>
            Private Function getABSPtflProperties(ByVal idxCol As Integer) As PtflProps

                Dim coordinateSpace As CoordinatePair = coords_.Item("OutStatABSPtflPropsStart")
                Dim ptfl As New PtflProps
                Dim propDbl As String = CStr(0.0)
                Dim propStr As String = CStr(0.0)
                ' Text properties default to "n/a" for this call. Because the same variable is
                ' reused, a later text read sees whatever the earlier one left in it.
                Dim propNS As String = "n/a"
                'read from output spreadsheet
                'Notional
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 0, idxCol) Then
                    ptfl.Notional = CDec(propDbl)
                End If
                'numobligor
                If GetObjectInt("OutStatABSPtflPropsStart", propStr, 1, idxCol) Then
                    ' Counts go through GetObjectInt and are converted with CInt; the decimal
                    ' fields use GetObjectDec and CDec.
                    ptfl.NumOblg = CInt(propStr)
                End If
                'numassets
                If GetObjectInt("OutStatABSPtflPropsStart", propStr, 2, idxCol) Then
                    ptfl.NumAssets = CInt(propStr)
                End If
                'PtflWARalpha
                If GetObjectStr("OutStatABSPtflPropsStart", propNS, 3, idxCol) Then
                    ' The rating text is stored as read, without the upper-casing ReadFromXML
                    ' applies.
                    ptfl.PtflWARalpha = propNS
                End If
                'PftlWARnum
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 4, idxCol) Then
                    ptfl.PftlWARnum = CDec(propDbl)
                End If
                'WAL
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 5, idxCol) Then
                    ptfl.WAL = CDec(propDbl)
                End If
                'MaxLife
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 6, idxCol) Then
                    ptfl.MaxLife = CDec(propDbl)
                End If
                'PCL
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 7, idxCol) Then
                    ptfl.PCL = CDec(propDbl)
                End If
                'WAM
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 8, idxCol) Then
                    ptfl.WAM = CDec(propDbl)
                End If
                'WAOneYrPD
                If GetObjectDec("OutStatABSPtflPropsStart", propStr, 9, idxCol) Then
                    ptfl.WAOneYrPD = CDec(propStr)
                End If
                'AmortNotional
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 10, idxCol) Then
                    ptfl.AmortNotional = CDec(propDbl)
                End If
                'LargstOblgNotionalPrct
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 11, idxCol) Then
                    ptfl.LargstOblgNotionalPrct = CDec(propDbl)
                End If
                'Largst10OblgNotionalPrct
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 12, idxCol) Then
                    ptfl.Largst10OblgNotionalPrct = CDec(propDbl)
                End If
                'LargstIndustByOblg
                If GetObjectStr("OutStatABSPtflPropsStart", propNS, 13, idxCol) Then
                    ptfl.LargstIndustByOblg = propNS
                End If
                'OcuOblg
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 14, idxCol) Then
                    ptfl.OcuOblg = CDec(propDbl)
                End If
                'Foreclosed
                If GetObjectDec("OutStatABSPtflPropsStart", propDbl, 15, idxCol) Then
                    ptfl.Foreclosed = CDec(propDbl)
                End If

                ' The returned object replaces OutPortfolioProps.PtflABS as a whole in WriteToXML.
                Return ptfl
            End Function

        End Class
    End Module
End Namespace
