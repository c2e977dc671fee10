' Moves whole-portfolio statistics between the XML data model and a protected Excel sheet, and
' rebuilds that sheet's distribution charts. The module's factory creates the wrapper for a
' workbook, and Initialise must run before any read or write, because it builds the named cell
' locations and the two generators that ReadFromXML and WriteToXML use. ReadFromXML fills an
' in-memory copy of the sheet's cells, flushes it once, and then asks the chart report generator
' to draw charts sized by the row counts it recorded. WriteToXML reads the same named ranges back
' into XML objects. It takes the top-obligor row count from the chart report generator, where
' ReadFromXML stored it.
Imports VBAdaptor.pvXML
Imports VBAdaptor.pvXML.xmlUtils
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.PcmTypes
Imports Excel = Microsoft.Office.Interop.Excel
Namespace DataModel.Wrappers
Public Module OutputPortfolioStats

    ''' <summary>
    ''' Factory entry point: returns the wrapper below, bound to the given workbook, typed as the
    ''' common WrapperBase.
    ''' </summary>
    Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
        Return New OutputPortfolioStats.pvWrapperOutputPortfolioStates(_wkbk)
    End Function

    ''' <summary>
    ''' Wrapper for the whole-portfolio statistics block. Every cell address comes from named
    ''' locations in coords_, resolved relative to the block's top-left anchor.
    ''' </summary>
    Public Class pvWrapperOutputPortfolioStates
        Inherits ExcelWrapperBase
        ''' <summary>
        ''' Picks the full asset records behind the top-obligor list. It is created in Initialise,
        ''' so ReadFromXML fails if it is called before Initialise.
        ''' </summary>
        Protected statGenerator As PortfolioStatsGenerator
        ''' <summary>
        ''' Supplies the per-segment par totals and draws the charts. It also carries the
        ''' top-obligor count from ReadFromXML over to WriteToXML.
        ''' </summary>
        Protected chrtRepoGenerator As ChartReportGenerator

        Private chrtRngxMin As Excel.Range
        Private chrtRngxMax As Excel.Range


        Private chrtLeft As Double
        Private chrtTop As Double
        Private chrtWidth As Double = 450
        Private chrtNm As String

        ''' <summary>
        ''' Number of rows written to each distribution table by the last ReadFromXML. Each count is
        ''' passed to its chart call as the number of rows to plot.
        ''' </summary>
        Private WALrngXCnt As Integer
        Private PDrngxCnt As Integer
        Private baseRRrngXCnt As Integer
        Private countryRngXCnt As Integer
        Private industryRngXCnt As Integer
        ''' <summary>
        ''' Counts only amortisation rows with a positive value. It is added to with += rather than
        ''' assigned, so ReadFromXML sets it back to zero after charting.
        ''' </summary>
        Private amoRngXCnt As Integer

        Private chrtRngX As Excel.Range
        Private chrtRngY As Excel.Range

        Private rngEnd As Integer

        ''' <summary>
        ''' Anchors the block at the named cell "OutStatALLFirstCell" and gives the block its name.
        ''' </summary>
        Public Sub New(ByRef _wkbk As Excel.Workbook)
            MyBase.New(_wkbk, "OutStatALLFirstCell")
            blockName_ = "PortfolioStatsTop"
        End Sub

        ''' <summary>
        ''' The order matters. The location map is built from topLeft_ before Refresh, and the
        ''' generators are created last; the XML argument is not used.
        ''' </summary>
        Public Overrides Sub Initialise(ByRef xmlInput As pvXML.IOData)
            coords_ = New pvLocationsOutputPtflPortfolioStates(topLeft_)
            Refresh()
            statGenerator = New PortfolioStatsGenerator
            chrtRepoGenerator = ChartReportGenerator.GetChartReportGenerator
        End Sub

        ''' <summary>
        ''' Does nothing unless the wrapper is valid. The block's data is emptied before Publish
        ''' runs, and colours are cleared afterwards.
        ''' </summary>
        Public Overrides Sub Clear()
            If Me.IsValidWrapper Then
                block_.ClearAllData()
                Publish()
                ClearColours()
            End If
        End Sub

        ''' <summary>
        ''' Writes every value into a cached 2-D array of the sheet's cells, and the sheet is
        ''' updated once through Refresh(cache). The distribution tables, chart deletion, cache
        ''' flush and chart rebuild all sit inside the check for a non-empty top-obligor list. When
        ''' no top-obligor pairs are read, only the property rows are filled in the cache, and none
        ''' of it reaches the sheet.
        ''' </summary>
        Public Overrides Sub ReadFromXML(ByRef xmlInput As pvXML.IOData)
            Dim loc As CoordinatePair = Nothing
            ' Snapshot of the block's current cell values, indexed by absolute row and column. All
            ' writes below land in this array until the flush near the end.
            Dim cache As Object(,) = RefreshCacheHelper(coords_, topLeft_)

            Dim largeOblgObj As New List(Of pvXML.IODataPtflAsst)
            Dim largeOblgList As New Dictionary(Of String, Double)
            Dim countryDist As New Dictionary(Of Integer, Double)
            Dim WALDist As New Dictionary(Of Integer, Double)

            Dim idxLargeOblgList As Integer = 0

            ' The property column is a fixed stack of 17 rows starting here. getPtflALLProperties
            ' reads the same row offsets back, so the two must change together.
            loc = coords_("OutStatALLPtflPropsStart")

            If Not xmlInput.OutPortfolioProps Is Nothing Then

                If Not xmlInput.OutPortfolioProps.PtflAll Is Nothing Then
                    With xmlInput.OutPortfolioProps.PtflAll
                        cache(loc.TopLeft.Row + 0, loc.TopLeft.Col + 0) = .Notional
                        ' Rows 1 to 4 take par totals from the chart report generator, not from
                        ' the XML. getPtflALLProperties does not read these rows back.
                        cache(loc.TopLeft.Row + 1, loc.TopLeft.Col + 0) = chrtRepoGenerator.getParTotalABS()
                        cache(loc.TopLeft.Row + 2, loc.TopLeft.Col + 0) = chrtRepoGenerator.getParTotalCORP()
                        cache(loc.TopLeft.Row + 3, loc.TopLeft.Col + 0) = chrtRepoGenerator.getParTotalSME()
                        cache(loc.TopLeft.Row + 4, loc.TopLeft.Col + 0) = chrtRepoGenerator.getParTotalPF()
                        cache(loc.TopLeft.Row + 5, loc.TopLeft.Col + 0) = .NumOblg()
                        cache(loc.TopLeft.Row + 6, loc.TopLeft.Col + 0) = .NumAssets()
                        cache(loc.TopLeft.Row + 7, loc.TopLeft.Col + 0) = .MaxLife()
                        cache(loc.TopLeft.Row + 8, loc.TopLeft.Col + 0) = .WAM()
                        cache(loc.TopLeft.Row + 9, loc.TopLeft.Col + 0) = .PCL()
                        cache(loc.TopLeft.Row + 10, loc.TopLeft.Col + 0) = .WAL()
                        cache(loc.TopLeft.Row + 11, loc.TopLeft.Col + 0) = .AmortNotional()
                        cache(loc.TopLeft.Row + 12, loc.TopLeft.Col + 0) = .LargstOblgNotionalPrct()
                        cache(loc.TopLeft.Row + 13, loc.TopLeft.Col + 0) = .Largst10OblgNotionalPrct()
                        cache(loc.TopLeft.Row + 14, loc.TopLeft.Col + 0) = .OcuOblg()
                        cache(loc.TopLeft.Row + 15, loc.TopLeft.Col + 0) = .Foreclosed()
                    End With

                    ' The model version goes in row 16. It is written only when portfolio
                    ' properties are present, and WriteToXML never reads it back.
                    If Not xmlInput.Para Is Nothing Then
                        If Not xmlInput.Para.ModelVersion Is Nothing Then
                            cache(loc.TopLeft.Row + 16, loc.TopLeft.Col + 0) = xmlInput.Para.ModelVersion.v
                        End If
                    End If

                End If
            End If

            If Not xmlInput.OutPortfolioStats Is Nothing Then
                If Not xmlInput.OutPortfolioStats.PtflAll Is Nothing Then
                    If Not xmlInput.OutPortfolioStats.PtflAll.TopOblgList Is Nothing Then
                        ' Collects the top-obligor pairs, keyed by their string, and skips null
                        ' pairs or null keys. Dictionary.Add throws on a repeated key, so
                        ' duplicate obligor strings in the XML stop the read.
                        For Each val As SISPair In xmlInput.OutPortfolioStats.PtflAll.TopOblgList
                            If Not val Is Nothing AndAlso Not val.s Is Nothing Then
                                largeOblgList.Add(val.s, val.v)
                            End If
                        Next
                    End If
                End If
            End If

            If largeOblgList.Count > 0 Then
                ' The stats generator turns the key/value pairs into full asset records. Those
                ' records then drive one sheet row each.
                largeOblgObj = statGenerator.generateLargeOblgList(xmlInput, largeOblgList)
                If largeOblgObj.Count > 0 Then
                    'fill the large obligation ID list.
                    For Each val As pvXML.IODataPtflAsst In largeOblgObj
                        ' Each field is written only when present. The row index still moves on
                        ' for every record, so a missing field leaves a blank cell and keeps every
                        ' column on the same row per obligor.
                        If val.Ain.Issuer.IID IsNot Nothing Then
                            loc = coords_("OutStatALLIssuerID")
                            cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Ain.Issuer.IID.v
                        End If

                        If val.Ain.AID IsNot Nothing Then
                            loc = coords_("OutStatALLAssetID")
                            cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Ain.AID.v
                        End If

                        If val.Ain.ParVal IsNot Nothing Then
                            loc = coords_("OutStatALLNotional")
                            cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Ain.ParVal.v
                        End If

                        If val.Ain.Issuer.Country IsNot Nothing Then
                            loc = coords_("OutStatALLCountry")
                            cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Ain.Issuer.Country.v
                        End If

                        If val.Ain.MatDate IsNot Nothing Then
                            loc = coords_("OutStatALLMaturity")
                            cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Ain.MatDate.v
                        End If

                        ' The asset output is parsed from its stored string and cached back on the
                        ' record. The seven model outputs are written only if parsing yields an
                        ' object.
                        If val.AOstr IsNot Nothing Then
                            val.Aout = getAssetOutputfromString(val.AOstr)
                            If val.Aout IsNot Nothing Then
                                loc = coords_("OutStatALLOneYrPD")
                                cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Aout.pd1y

                                loc = coords_("OutStatALLTenYrPD")
                                cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Aout.pd10y

                                loc = coords_("OutStatALLWALPD")
                                cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Aout.pdwal

                                loc = coords_("OutStatALLAAARR")
                                cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Aout.rr3a

                                loc = coords_("OutStatALLBaseRR")
                                cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Aout.rrbs

                                loc = coords_("OutStatALLEL")
                                cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Aout.el

                                loc = coords_("OutStatALLWAL")
                                cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.Aout.wal

                            End If
                        End If

                        ' The row index advances once per record, whether or not any field was
                        ' written.
                        idxLargeOblgList = idxLargeOblgList + 1
                    Next

                    ' Stores the number of obligor rows so WriteToXML later reads back exactly
                    ' that many rows.
                    chrtRepoGenerator.setObligorListCountPortfolio(largeOblgObj.Count)
                End If

                If Not xmlInput.OutPortfolioStats Is Nothing Then
                    If Not xmlInput.OutPortfolioStats.PtflAll Is Nothing Then
                        ' idxLargeOblgList is reused as the row counter for each distribution
                        ' table that follows. It is reset before each table starts.
                        idxLargeOblgList = 0
                        If Not xmlInput.OutPortfolioStats.PtflAll.CountryDistrib Is Nothing Then
                            loc = coords_("OutStatALLCountryDistStart")
                            For Each val As SISPair In xmlInput.OutPortfolioStats.PtflAll.CountryDistrib
                                ' Country entries with a value of zero or less are skipped, so the
                                ' table stays compact. For example, values 0.4, 0 and 0.6 fill
                                ' rows 0 and 1, and countryRngXCnt becomes 2. The third column
                                ' holds the pair's ss string.
                                If Not val Is Nothing AndAlso val.v > 0 Then
                                    cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.s
                                    cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 1) = val.v
                                    cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 2) = val.ss
                                    idxLargeOblgList = idxLargeOblgList + 1
                                End If
                            Next
                        End If
                        ' The row count is recorded even when the country list is absent. In that
                        ' case it is 0.
                        countryRngXCnt = idxLargeOblgList

                        idxLargeOblgList = 0
                        loc = coords_("OutStatALLWALDistStart")
                        If Not xmlInput.OutPortfolioStats.PtflAll.WALDist Is Nothing Then
                            For Each val As SISPair In xmlInput.OutPortfolioStats.PtflAll.WALDist
                                ' Unlike the country table, the WAL, base recovery and PD tables
                                ' keep zero-valued entries. Only null pairs are skipped.
                                If Not IsNothing(val) Then
                                    cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.s
                                    cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 1) = val.v
                                    idxLargeOblgList = idxLargeOblgList + 1
                                End If
                            Next
                        End If
                        WALrngXCnt = idxLargeOblgList

                        idxLargeOblgList = 0
                        loc = coords_("OutStatALLBaseRRDistStart")
                        If Not xmlInput.OutPortfolioStats.PtflAll.BaseRRDist Is Nothing Then

                            For Each val As SISPair In xmlInput.OutPortfolioStats.PtflAll.BaseRRDist
                                If Not IsNothing(val) Then
                                    cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.s
                                    cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 1) = val.v
                                    idxLargeOblgList = idxLargeOblgList + 1
                                End If
                            Next
                        End If
                        baseRRrngXCnt = idxLargeOblgList

                        idxLargeOblgList = 0
                        loc = coords_("OutStatALLPDDistStart")
                        If Not xmlInput.OutPortfolioStats.PtflAll.PDDist Is Nothing Then
                            For Each val As SISPair In xmlInput.OutPortfolioStats.PtflAll.PDDist
                                If Not IsNothing(val) Then
                                    cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.s
                                    cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 1) = val.v
                                    idxLargeOblgList = idxLargeOblgList + 1
                                End If
                            Next

                        End If
                        PDrngxCnt = idxLargeOblgList

                        ' The amortisation table is filled only when the input portfolio has an
                        ' asset list.
                        If Not xmlInput.Ptfl.Asst Is Nothing Then
                            idxLargeOblgList = 0
                            loc = coords_("OutStatALLAmoDistStart")
                            If Not xmlInput.OutPortfolioStats.PtflAll.AmoDist Is Nothing Then

                                For Each val As SISPair In xmlInput.OutPortfolioStats.PtflAll.AmoDist
                                    If Not IsNothing(val) Then
                                        cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 0) = val.s
                                        cache(loc.TopLeft.Row + idxLargeOblgList, loc.TopLeft.Col + 1) = val.v


                                        ' Every non-null row is written, but only positive values
                                        ' are counted. For example, values 0.5, 0 and 0.3 fill
                                        ' three rows but set amoRngXCnt to 2, and that count is
                                        ' the row count handed to the chart call below.
                                        If val.v > 0.0 Then
                                            amoRngXCnt += 1
                                        End If

                                        idxLargeOblgList = idxLargeOblgList + 1
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' Removes every chart object on the sheet, so the sheet carries only the
                    ' charts built after this step. The sheet is unprotected for the deletion and
                    ' protected again straight afterwards.
                    With coords_.InitialisedLocation.Worksheet
                        .Unprotect("narses_sheets")
                        For Each chtObj As Excel.ChartObject In .ChartObjects()
                            If Not chtObj Is Nothing Then
                                chtObj.Delete()
                            End If
                        Next
                        .Protect("narses_sheets")
                    End With

                    ' The cache is flushed to the sheet before any chart call. Each chart call
                    ' receives only a location name and a row count, so the data must already be
                    ' in the cells.
                    Refresh(cache)

                    ' Each chart is built from its named distribution range, using the number of
                    ' rows just written to it.
                    chrtRepoGenerator.CountryDistChart(coords_.InitialisedLocation.Worksheet, "OutStatALLCountryDistStart", countryRngXCnt)
                    chrtRepoGenerator.WALChart(coords_.InitialisedLocation.Worksheet, "OutStatALLWALDistStart", WALrngXCnt)
                    chrtRepoGenerator.BaseRRChart(coords_.InitialisedLocation.Worksheet, "OutStatALLBaseRRDistStart", baseRRrngXCnt)
                    chrtRepoGenerator.PDChart(coords_.InitialisedLocation.Worksheet, "OutStatALLPDDistStart", PDrngxCnt)

                    ' The amortisation chart is drawn only when at least one positive amortisation
                    ' value was found.
                    If amoRngXCnt > 0 Then
                        chrtRepoGenerator.AmortisationChart(coords_.InitialisedLocation.Worksheet, "OutStatALLAmoDistStart", amoRngXCnt)
                    End If
                    ' Reset here because amoRngXCnt is added to, not assigned. Without the reset,
                    ' the next read would count on top of this one.
                    amoRngXCnt = 0
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the portfolio properties and every statistics list from the sheet's current
        ''' cells. PtflAll is always replaced with a new object, so no earlier XML statistics
        ''' survive.
        ''' </summary>
        Public Overrides Sub WriteToXML(ByRef xmlInput As pvXML.IOData)
            Dim loc As CoordinatePair = coords_("OutStatALLPtflPropsStart")

            Dim str As String = ""
            Dim valStr As String = Nothing

            valStr = 0.0

            ' The properties object is created if it is missing. In both branches its PtflAll is
            ' replaced by values read from column 0.
            If Not xmlInput.OutPortfolioProps Is Nothing Then
                xmlInput.OutPortfolioProps.PtflAll = Me.getPtflALLProperties(0)
            Else
                xmlInput.OutPortfolioProps = New pvXML.IODataOutPortfolioProps()
                xmlInput.OutPortfolioProps.PtflAll = Me.getPtflALLProperties(0)
            End If

            If xmlInput.OutPortfolioStats Is Nothing Then

                xmlInput.OutPortfolioStats = New IODataOutPortfolioStats

            End If

            xmlInput.OutPortfolioStats.PtflAll = New IODataOutPortfolioStatsPtflAll

            ' The array is sized to the whole named range, not to the rows ReadFromXML filled. A
            ' range spanning rows 10 to 29 gives 20 slots. Slots whose label cell cannot be read
            ' as a string stay Nothing.
            loc = coords_("OutStatALLCountryDistStart")
            Dim cntryDistRng As Integer = (loc.BottomRight.Row - loc.TopLeft.Row) + 1
            Dim iCountryDist(cntryDistRng - 1) As SISPair

            For c As Integer = 0 To cntryDistRng - 1
                If GetObjectStr("OutStatALLCountryDistStart", str, c, 0) Then
                    iCountryDist(c) = New pvXML.SISPair
                    iCountryDist(c).s = str
                    ' The value is read from the next column and the ss string from the third,
                    ' matching the three columns ReadFromXML writes. The return values of these
                    ' two reads are not checked.
                    GetObjectDec("OutStatALLCountryDistStart", valStr, c, 1)
                    iCountryDist(c).v = valStr
                    GetObjectStr("OutStatALLCountryDistStart", str, c, 2)
                    iCountryDist(c).ss = str
                End If
            Next

            xmlInput.OutPortfolioStats.PtflAll.CountryDistrib = iCountryDist

            ' The WAL, base recovery, PD and amortisation lists use the same pattern. Each is
            ' sized to its named range, with column 0 as the label and column 1 as the value.
            loc = coords_("OutStatALLWALDistStart")
            Dim WALDistRng As Integer = (loc.BottomRight.Row - loc.TopLeft.Row) + 1
            Dim iWALDist(WALDistRng - 1) As SISPair
            For c As Integer = 0 To WALDistRng - 1
                If GetObjectStr("OutStatALLWALDistStart", str, c, 0) Then
                    iWALDist(c) = New pvXML.SISPair
                    iWALDist(c).s = str
                    GetObjectDec("OutStatALLWALDistStart", valStr, c, 1)
                    iWALDist(c).v = valStr
                End If
            Next

            xmlInput.OutPortfolioStats.PtflAll.WALDist = iWALDist

            loc = coords_("OutStatALLBaseRRDistStart")
            Dim BaseRRDistRng As Integer = (loc.BottomRight.Row - loc.TopLeft.Row) + 1
            Dim iBaseRRDist(BaseRRDistRng - 1) As SISPair
            For c As Integer = 0 To BaseRRDistRng - 1
                If GetObjectStr("OutStatALLBaseRRDistStart", str, c, 0) Then
                    iBaseRRDist(c) = New pvXML.SISPair
                    iBaseRRDist(c).s = str
                    GetObjectDec("OutStatALLBaseRRDistStart", valStr, c, 1)
                    iBaseRRDist(c).v = valStr
                End If
            Next

            xmlInput.OutPortfolioStats.PtflAll.BaseRRDist = iBaseRRDist

            loc = coords_("OutStatALLPDDistStart")
            Dim PDDistRng As Integer = (loc.BottomRight.Row - loc.TopLeft.Row) + 1
            Dim iPDDist(PDDistRng - 1) As SISPair
            For c As Integer = 0 To PDDistRng - 1
                If GetObjectStr("OutStatALLPDDistStart", str, c, 0) Then
                    iPDDist(c) = New pvXML.SISPair
                    iPDDist(c).s = str
                    GetObjectDec("OutStatALLPDDistStart", valStr, c, 1)
                    iPDDist(c).v = valStr
                End If
            Next

            xmlInput.OutPortfolioStats.PtflAll.PDDist = iPDDist

            loc = coords_("OutStatALLAmoDistStart")
            Dim AmoDistRng As Integer = (loc.BottomRight.Row - loc.TopLeft.Row) + 1
            Dim iAmoDist(AmoDistRng - 1) As SISPair
            For c As Integer = 0 To AmoDistRng - 1
                If GetObjectStr("OutStatALLAmoDistStart", str, c, 0) Then
                    iAmoDist(c) = New pvXML.SISPair
                    iAmoDist(c).s = str
                    GetObjectDec("OutStatALLAmoDistStart", valStr, c, 1)
                    iAmoDist(c).v = valStr
                End If
            Next

            xmlInput.OutPortfolioStats.PtflAll.AmoDist = iAmoDist

            loc = coords_("OutStatALLAssetID")
            ' The number of rows comes from the count ReadFromXML stored, not from the range size.
            ' If the count is 0, the array has zero length and the loop does not run.
            Dim largeOblgCnt As Integer = chrtRepoGenerator.getObligorListCountPortfolio()
            Dim iAssets(largeOblgCnt - 1) As SISPair
            For c As Integer = 0 To largeOblgCnt - 1
                ' Column 0 is read from the asset ID location, and the value comes from the column
                ' beside it.
                If GetObjectStr("OutStatALLAssetID", str, c, 0) Then
                    iAssets(c) = New pvXML.SISPair
                    iAssets(c).s = str
                    GetObjectDec("OutStatALLAssetID", valStr, c, 1)
                    iAssets(c).v = valStr
                End If
            Next

            xmlInput.OutPortfolioStats.PtflAll.TopOblgList = iAssets

        End Sub

        ''' <summary>
        ''' Reads the property rows from the given column, using the same row offsets as
        ''' ReadFromXML. Each property is set only when its cell read succeeds; otherwise it keeps
        ''' the new object's default. Rows 1 to 4 and row 16 are not read.
        ''' </summary>
        Private Function getPtflALLProperties(ByVal idxCol As Integer) As pvXML.PtflProps
            Dim loc As CoordinatePair = coords_("OutStatALLPtflPropsStart")
            Dim props As New pvXML.PtflProps

            Dim valStr As String = 0.0
            Dim intStr As String = 0.0

            If GetObjectDec("OutStatALLPtflPropsStart", valStr, 0, idxCol) Then
                props.Notional = valStr
            End If

            ' Rows 5 and 6 are read as integers; every other property is read as a decimal.
            If GetObjectInt("OutStatALLPtflPropsStart", intStr, 5, idxCol) Then
                props.NumOblg = intStr
            End If

            If GetObjectInt("OutStatALLPtflPropsStart", intStr, 6, idxCol) Then
                props.NumAssets = intStr
            End If

            ' Row 8 is WAM and row 7 is MaxLife, as in ReadFromXML, even though they are read here
            ' in the reverse order.
            If GetObjectDec("OutStatALLPtflPropsStart", valStr, 8, idxCol) Then
                props.WAM = valStr
            End If

            If GetObjectDec("OutStatALLPtflPropsStart", valStr, 7, idxCol) Then
                props.MaxLife = valStr
            End If

            If GetObjectDec("OutStatALLPtflPropsStart", valStr, 9, idxCol) Then
                props.PCL = valStr
            End If

            If GetObjectDec("OutStatALLPtflPropsStart", valStr, 10, idxCol) Then
                props.WAL = valStr
            End If

            If GetObjectDec("OutStatALLPtflPropsStart", valStr, 11, idxCol) Then
                props.AmortNotional = valStr
            End If

            If GetObjectDec("OutStatALLPtflPropsStart", valStr, 12, idxCol) Then
                props.LargstOblgNotionalPrct = valStr
            End If

            If GetObjectDec("OutStatALLPtflPropsStart", valStr, 13, idxCol) Then
                props.Largst10OblgNotionalPrct = valStr
            End If

            If GetObjectDec("OutStatALLPtflPropsStart", valStr, 14, idxCol) Then
                props.OcuOblg = valStr
            End If

            If GetObjectDec("OutStatALLPtflPropsStart", valStr, 15, idxCol) Then
                props.Foreclosed = valStr
            End If

            Return props
        End Function

    End Class

End Module
End Namespace
