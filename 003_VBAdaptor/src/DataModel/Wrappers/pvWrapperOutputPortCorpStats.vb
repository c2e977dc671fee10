' Moves corporate-portfolio output statistics between the engine's XML data and a worksheet block,
' and rebuilds the charts drawn over that block. A module-level factory creates the wrapper for a
' workbook, and Initialise must run before anything else because it builds the named-range
' coordinates and the stats and chart helpers. ReadFromXML fills an in-memory cache array from the
' XML, deletes the sheet's charts, publishes the cache through the base class, and then draws new
' charts sized by row counts kept in fields. WriteToXML goes the other way, reading the published
' cells back into new XML structures; its top-obligor row count comes from the chart generator,
' which ReadFromXML sets.
#Region "Imports"

Imports Microsoft.Office.Interop
Imports VBAdaptor.PcmTypes

#End Region ' Imports

Namespace DataModel.Wrappers

''' <summary>
''' Outputs portfolio level stats from the engine to the excel template.
''' Stats by country, industry, rating, profile, bespoke and bespoke ovearrides
''' are output by this class
''' </summary>
''' <remarks></remarks>
Public Module OutputCorpPortStats


    '''' <summary>
    '''' Factory build a corporate output wrapper
    '''' </summary>
    '''' <param name="_wkbk"></param>
    '''' <returns></returns>
    '''' <remarks></remarks>
    Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
        ' Returned as WrapperBase so callers can treat it like any other wrapper. The workbook
        ' passed here is handed straight to the constructor.
        Return New VBAdaptor.DataModel.Wrappers.OutputCorpPortStats.pvWrapperOutputPortCorpStats(_wkbk)
    End Function

    ''' <summary>
    ''' Wrapper class concrete impl.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class pvWrapperOutputPortCorpStats
        Inherits ExcelWrapperBase


#Region "Constructor and base class overrides"

        ''' <summary>
        ''' Created in Initialise. It builds the top-obligor asset list and maps a rating string to
        ''' a column index; both the heat map and the recovery-timing table rely on that index.
        ''' </summary>
        Protected statGenerator As PortfolioStatsGenerator
        ''' <summary>
        ''' Obtained in Initialise from ChartReportGenerator.GetChartReportGenerator. It receives
        ''' totals and counts during ReadFromXML and draws the charts afterwards. WriteToXML reads
        ''' the obligor count back from it, so the two methods share state through this object.
        ''' </summary>
        Protected chrtRepoGenerator As ChartReportGenerator
        Dim chrtRngxMin As Excel.Range
        Dim chrtRngxMax As Excel.Range
        Dim chrtLeft As Double
        Dim chrtTop As Double
        Dim chrtWidth As Double = 450
        Dim chrtNm As String
        ''' <summary>
        ''' The xRngXCnt fields keep the number of rows written for each distribution, so the chart
        ''' calls after the publish know how many rows to plot. Country, industry, base-RR and
        ''' rating counts change only when their distribution is present, so otherwise they keep the
        ''' value from an earlier call. WALrngXCnt is set on every pass through that block.
        ''' amoRngXCnt is reset to zero at the end of each read.
        ''' </summary>
        Dim WALrngXCnt As Integer
        Dim PDrngxCnt As Integer
        Dim baseRRrngXCnt As Integer
        Dim countryRngXCnt As Integer
        Dim industryRngXCnt As Integer
        Dim ratingRngXCnt As Integer
        Dim amoRngXCnt As Integer
        Dim chrtRngX As Excel.Range
        Dim chrtRngY As Excel.Range
        Dim rngEnd As Integer

        ''' <summary>
        ''' Initialise the wrapper to match the formatting of a corporate portfolio
        ''' </summary>
        ''' <param name="_wkbk"></param>
        ''' <remarks></remarks>
        Public Sub New(ByRef _wkbk As Excel.Workbook)
            ' The base class locates the block from the named first cell "OutStatCorpFirstCell".
            ' The cell coordinates are built later, in Initialise, from the top-left cell this
            ' gives.
            MyBase.New(_wkbk, "OutStatCorpFirstCell")
            blockName_ = "CorpPortStatsTop"
        End Sub

        ''' <summary>
        ''' Initialise the wrapper to match the formatting of a corporate portfolio, no XML input
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Initialise(ByRef xmlInput As pvXML.IOData)
            ' coords_ must exist before Refresh below and before any read or write, because every
            ' named offset such as "OutStatCorpPtflPropsStart" is looked up through it. The
            ' xmlInput argument is not used here.
            coords_ = New DataModel.Locations.pvLocationsOutputPtflCorporateStats(topLeft_)
            'initialise the various classes that deal with stats
            statGenerator = New PortfolioStatsGenerator
            ' Refresh runs last, so the coordinates and both helpers are ready before the base
            ' class loads the block.
            chrtRepoGenerator = ChartReportGenerator.GetChartReportGenerator()
            Refresh()
        End Sub

        ''' <summary>
        ''' Clear all the data big block for corporate portfolio outputs
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Clear()
            ' Does nothing when the wrapper did not bind to a valid block. Otherwise it empties
            ' the data, publishes the empty block to the sheet, and then removes cell colouring,
            ' in that order.
            If IsValidWrapper Then
                block_.ClearAllData()

                Publish()
                ClearColours()
            End If
        End Sub

        ''' <summary>
        ''' Read corporate portfolio outputs from XML data readied by a model run
        ''' </summary>
        ''' <param name="xmlInput"></param>
        ''' <remarks></remarks>
        Public Overrides Sub ReadFromXML(ByRef xmlInput As pvXML.IOData)

            Dim coordLast As CoordinatePair = Nothing
            Dim cache As Object(,)
            ' Every write below goes into this 2D array at absolute row and column positions taken
            ' from coords_. Nothing reaches the sheet until MyBase.Refresh(cache) near the end, so
            ' all cell writes are applied in one publish.
            cache = RefreshCacheHelper(coords_, topLeft_)
            ' Starts as an empty list, so if no top obligors arrive, the obligor loop further down
            ' is skipped and the obligor count on the chart generator is not updated.
            Dim TopOblgList As List(Of pvXML.IODataPtflAsst) = New List(Of pvXML.IODataPtflAsst)
            ' Maps obligor name to notional from TopOblgList. Dictionary.Add throws on a repeated
            ' key, so each name must appear only once in that list.
            Dim LrgOblgByNotnl As Dictionary(Of String, Double) = New Dictionary(Of String, Double)
            Dim SectorDistNotn As Dictionary(Of Integer, Double) = New Dictionary(Of Integer, Double)
            Dim SectorDistNum As Dictionary(Of Integer, Double) = New Dictionary(Of Integer, Double)

            Dim rngStart As Integer = 0
            Dim rowCntr As Integer = 0
            Dim colCntr As Integer = 0
            Dim iter As IEnumerator


            Dim val As Object = 0
            '*******************************************************read from xml entire portfolio props*************************************************************

            coordLast = coords_("OutStatCorpPtflPropsStart")
            If xmlInput.OutPortfolioProps IsNot Nothing Then
                If xmlInput.OutPortfolioProps.PtflCorp IsNot Nothing Then
                    With xmlInput.OutPortfolioProps.PtflCorp
                        ' A negative number is taken to mean "not supplied", and its cell keeps
                        ' its cached value. For example, a Notional of -1 writes nothing and does
                        ' not update the chart generator's par total.
                        If .Notional >= 0 Then
                            cache(coordLast.TopLeft.Row + 0, coordLast.TopLeft.Col + 0) = .Notional

                            ' Keeps the portfolio notional on the chart generator for its later
                            ' chart building.
                            chrtRepoGenerator.setParTotalCORP(.Notional)

                        End If

                        If .NumOblg >= 0 Then
                            cache(coordLast.TopLeft.Row + 1, coordLast.TopLeft.Col + 0) = .NumOblg
                        End If

                        If .NumAssets >= 0 Then
                            cache(coordLast.TopLeft.Row + 2, coordLast.TopLeft.Col + 0) = .NumAssets
                        End If

                        If .PtflWARalpha IsNot Nothing Then
                            ' The alphanumeric weighted-average rating is forced to upper case
                            ' before it is written to the sheet.
                            cache(coordLast.TopLeft.Row + 3, coordLast.TopLeft.Col + 0) = UCase(.PtflWARalpha)
                        End If
                        If .PftlWARnum >= 0 Then
                            cache(coordLast.TopLeft.Row + 4, coordLast.TopLeft.Col + 0) = .PftlWARnum
                        End If

                        If .CLOWARR >= 0 Then
                            cache(coordLast.TopLeft.Row + 5, coordLast.TopLeft.Col + 0) = .CLOWARR
                        End If

                        If .CLOWARR_OLD >= 0 Then
                            cache(coordLast.TopLeft.Row + 6, coordLast.TopLeft.Col + 0) = .CLOWARR_OLD
                        End If

                        If .WAL >= 0 Then
                            cache(coordLast.TopLeft.Row + 7, coordLast.TopLeft.Col + 0) = .WAL
                        End If

                        If .MaxLife >= 0 Then
                            cache(coordLast.TopLeft.Row + 8, coordLast.TopLeft.Col + 0) = .MaxLife
                        End If

                        If .PCL >= 0 Then
                            cache(coordLast.TopLeft.Row + 9, coordLast.TopLeft.Col + 0) = .PCL
                        End If

                        If .WAM >= 0 Then
                            cache(coordLast.TopLeft.Row + 10, coordLast.TopLeft.Col + 0) = .WAM
                        End If

                        If .WAOneYrPD >= 0 Then
                            cache(coordLast.TopLeft.Row + 11, coordLast.TopLeft.Col + 0) = .WAOneYrPD
                        End If

                        If .AmortNotional >= 0 Then
                            cache(coordLast.TopLeft.Row + 12, coordLast.TopLeft.Col + 0) = .AmortNotional
                        End If

                        If .LargstOblgNotionalPrct >= 0 Then
                            cache(coordLast.TopLeft.Row + 13, coordLast.TopLeft.Col + 0) = .LargstOblgNotionalPrct
                        End If

                        If .Largst10OblgNotionalPrct >= 0 Then
                            cache(coordLast.TopLeft.Row + 14, coordLast.TopLeft.Col + 0) = .Largst10OblgNotionalPrct
                        End If

                        If .LargstIndustByOblg IsNot Nothing Then
                            cache(coordLast.TopLeft.Row + 15, coordLast.TopLeft.Col + 0) = .LargstIndustByOblg
                        End If

                        If .OcuOblg >= 0 Then
                            cache(coordLast.TopLeft.Row + 16, coordLast.TopLeft.Col + 0) = .OcuOblg
                        End If

                        If .FloatRatePrct >= 0 Then
                            cache(coordLast.TopLeft.Row + 17, coordLast.TopLeft.Col + 0) = .FloatRatePrct
                        End If

                        If .Foreclosed >= 0 Then
                            cache(coordLast.TopLeft.Row + 18, coordLast.TopLeft.Col + 0) = .Foreclosed
                        End If

                    End With
                    'Add the model version here
                    If xmlInput.Para IsNot Nothing AndAlso xmlInput.Para.ModelVersion IsNot Nothing Then
                        ' Row 19 is filled only when both Para and ModelVersion exist. It is not
                        ' read back by WriteToXML.
                        cache(coordLast.TopLeft.Row + 19, coordLast.TopLeft.Col + 0) = xmlInput.Para.ModelVersion.v
                    End If

                End If
            End If

            '*********************************************************************************************************************************************************************************
            '{ Read from xml FROM PORTFOLIO STATS ........**********************************************************************************************************************************
            '*******************************************************read from xml entire portfolio stats**************************************************************************

            If xmlInput.OutPortfolioStats IsNot Nothing Then
                If xmlInput.OutPortfolioStats.PtflCorp IsNot Nothing Then
                    If xmlInput.OutPortfolioStats.PtflCorp.TopOblgList IsNot Nothing Then
                        Dim largestObligor As Double
                        ' Each pair's s is the obligor name and v its notional. Pairs with no name
                        ' are skipped, and v is converted to Double before it is stored.
                        For Each sisPair In xmlInput.OutPortfolioStats.PtflCorp.TopOblgList
                            If sisPair IsNot Nothing AndAlso sisPair.s IsNot Nothing Then
                                largestObligor = Convert.ToDouble(sisPair.v)
                                LrgOblgByNotnl.Add(sisPair.s, largestObligor)
                            End If
                        Next
                    End If

                End If

            End If

            Dim pair As pvXML.IODataPtflAsst

            Dim NotionalPair As pvXML.SISPair
            Dim pdPair As pvXML.SISPair
            Dim walPair As pvXML.SISPair
            Dim oneTimePair As pvXML.SISPair
            Dim subSectorPair As pvXML.SISPair
            Dim countryPair As pvXML.SISPair
            Dim sectorNumPair As pvXML.SISPair
            Dim removeStPunkt As pvXML.SISPair
            Dim bucketPair As pvXML.SISPair
            Dim ratingIdx As Integer

            'Add the contents from the OutPortfolioStats retreived from the PCM (contains the %PD numbers by asset)

            'Save the top obligors by notional for eventually writing to xlm file.

            If LrgOblgByNotnl.Count > 0 Then

                ' The obligor dictionary is turned into a list of portfolio assets. When the
                ' dictionary is empty, TopOblgList stays the empty list created above.
                TopOblgList = statGenerator.generateLargeOblgList(xmlInput, LrgOblgByNotnl)
            End If

                If TopOblgList.Count > 0 Then
                    ' One sheet row per listed asset. rowCntr advances even when some fields are
                    ' missing, so all columns of a given asset stay on the same row. For example,
                    ' an asset with no seniority leaves that cell blank but does not shift the
                    ' rows below it.
                    For Each pair In TopOblgList
                        If pair.Ain.Issuer.IID IsNot Nothing Then
                            ' The column anchors (issuer, asset, notional and so on) are separate
                            ' named locations. Each one is looked up and offset by rowCntr, so the
                            ' columns can sit anywhere in the block.
                            coordLast = coords_("OutStatCorpIssuerID")
                            cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Ain.Issuer.IID.v
                        End If

                        If pair.Ain.AID IsNot Nothing Then
                            coordLast = coords_("OutStatCorpAssetID")
                            cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Ain.AID.v
                        End If


                        If pair.Ain.ParVal IsNot Nothing Then
                            coordLast = coords_("OutStatCorpNotional")
                            cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Ain.ParVal.v
                        End If

                        If pair.Ain.Seniority IsNot Nothing Then
                            coordLast = coords_("OutStatCorpSeniority")
                            cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Ain.Seniority.v
                        End If

                        If pair.Ain.Issuer.Country IsNot Nothing Then
                            coordLast = coords_("OutStatCorpCountry")
                            cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Ain.Issuer.Country.v
                        End If

                        If pair.Ain.MatDate IsNot Nothing Then
                            coordLast = coords_("OutStatCorpMaturity")
                            cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Ain.MatDate.v
                        End If

                        If pair.AOstr IsNot Nothing Then
                            ' The asset's output string is parsed into an output object and stored
                            ' on the pair. Only if parsing yields an object are the industry, PD,
                            ' recovery, EL, WAL and OCU columns written.
                            pair.Aout = pvXML.xmlUtils.GetAssetOutputfromString(pair.AOstr)
                            If pair.Aout IsNot Nothing Then
                                coordLast = coords_("OutStatCorpIndustry")
                                cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Aout.ind

                                coordLast = coords_("OutStatCorpOneYrPD")
                                cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Aout.pd1y

                                coordLast = coords_("OutStatCorpTenYrPD")
                                cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Aout.pd10y

                                coordLast = coords_("OutStatCorpWALPD")
                                cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Aout.pdwal

                                coordLast = coords_("OutStatCorpFDR")
                                cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Aout.ra

                                coordLast = coords_("OutStatCorpAAARR")
                                cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Aout.rr3a

                                coordLast = coords_("OutStatCorpBaseRR")
                                cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Aout.rrbs

                                coordLast = coords_("OutStatCorpEL")
                                cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Aout.el

                                coordLast = coords_("OutStatCorpWAL")
                                cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Aout.wal

                                coordLast = coords_("OutStatCorpOCU")
                                cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = pair.Aout.ocs
                            End If
                        End If

                        rowCntr += 1
                    Next
                    ' This count is what WriteToXML later uses to decide how many top-obligor rows
                    ' to read back.
                    chrtRepoGenerator.setObligorListCountCorp(TopOblgList.Count)
                End If
                'Read from list of obligor by obligor name
                If xmlInput.OutPortfolioStats IsNot Nothing Then
                    'Beginning of Distributions for charting-COUNTRY, ......
                    If xmlInput.OutPortfolioStats.PtflCorp IsNot Nothing Then
                        rowCntr = 0
                        If xmlInput.OutPortfolioStats.PtflCorp.CountryDistrib IsNot Nothing Then
                            coordLast = coords_("OutStatCorpCountryDistStart")
                            For Each countryPair In xmlInput.OutPortfolioStats.PtflCorp.CountryDistrib
                                ' Only entries with a positive value are written, and rowCntr
                                ' advances only for written rows, so the table has no gaps. For
                                ' example, values 5, 0, 3 fill two rows and give countryRngXCnt =
                                ' 2. Columns 0, 1 and 2 hold s, v and ss.
                                If countryPair IsNot Nothing AndAlso countryPair.v > 0 Then
                                    cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = countryPair.s
                                    cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 1) = countryPair.v
                                    cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 2) = countryPair.ss
                                    rowCntr += 1
                                End If
                            Next
                            countryRngXCnt = rowCntr
                        End If
                        '...._SECTOR, ......
                        rowCntr = 0
                        coordLast = coords_("OutStatCorpSectorDistStart")
                        If xmlInput.OutPortfolioStats.PtflCorp.SubSectorDist IsNot Nothing Then
                            For Each subSectorPair In xmlInput.OutPortfolioStats.PtflCorp.SubSectorDist
                                ' Same packing rule as the country table: zero or negative entries
                                ' are dropped, and industryRngXCnt counts only the rows written.
                                If subSectorPair IsNot Nothing AndAlso subSectorPair.v > 0 Then
                                    cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = subSectorPair.s
                                    cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 1) = subSectorPair.v
                                    cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 2) = subSectorPair.ss
                                    rowCntr += 1
                                End If
                            Next
                            industryRngXCnt = rowCntr
                        End If
                        '...._WAL, ......
                        rowCntr = 0
                        coordLast = coords_("OutStatCorpWALDistStart")
                        If xmlInput.OutPortfolioStats.PtflCorp.WALDist IsNot Nothing Then
                            For Each sectorNumPair In xmlInput.OutPortfolioStats.PtflCorp.WALDist
                                ' Unlike the country and sector tables, WAL entries with zero
                                ' values are kept. Only null entries are skipped, so every bucket
                                ' gets a row.
                                If sectorNumPair IsNot Nothing Then
                                    cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = sectorNumPair.s
                                    cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 1) = sectorNumPair.v
                                    rowCntr += 1
                                End If
                            Next
                        End If
                        ' Set outside the If, so a missing WALDist gives a chart row count of 0
                        ' instead of keeping the previous count.
                        WALrngXCnt = rowCntr
                        '...._BaseRR, ......
                        rowCntr = 0
                        coordLast = coords_("OutStatCorpRRDistStart")
                        If xmlInput.OutPortfolioStats.PtflCorp.BaseRRDist IsNot Nothing Then
                            For Each sectorNumPair In xmlInput.OutPortfolioStats.PtflCorp.BaseRRDist
                                ' Base recovery-rate buckets keep zero values as well. The count
                                ' is updated only when the distribution is present.
                                If sectorNumPair IsNot Nothing Then
                                    cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = sectorNumPair.s
                                    cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 1) = sectorNumPair.v
                                    rowCntr += 1
                                End If
                            Next
                            baseRRrngXCnt = rowCntr
                        End If
                        '...._RATING, ......
                        'MULTI SERIES
                        If xmlInput.Ptfl.Asst IsNot Nothing Then
                            rowCntr = 0
                            coordLast = coords_("OutStatCorpRatingDistStart")

                            If xmlInput.OutPortfolioStats.PtflCorp.RatDist IsNot Nothing Then
                                For Each sectorNumPair In xmlInput.OutPortfolioStats.PtflCorp.RatDist
                                    If sectorNumPair IsNot Nothing Then
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = sectorNumPair.s
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 1) = sectorNumPair.v
                                        rowCntr += 1
                                    End If
                                Next
                            End If
                            ratingRngXCnt = rowCntr
                        End If


                        'SECTOR - RATING DIST 2D
                        rowCntr = 0
                        ' Maps each "first,second" key to the row it was given, so several ratings
                        ' for the same key land on one row in different columns.
                        Dim countrySectorKeys = New Dictionary(Of String, Long)
                        If xmlInput.OutPortfolioStats.PtflCorp.RatingyContrySectorDist IsNot Nothing Then
                            coordLast = coords_("OutStatCorpSectorCountryRatingDistStart")
                            For Each sectorNumPair In xmlInput.OutPortfolioStats.PtflCorp.RatingyContrySectorDist

                                ' At most 500 distinct keys get rows. Once rowCntr reaches 500,
                                ' every later entry is skipped, including extra ratings for keys
                                ' that already have a row.
                                If rowCntr < 500 Then  'only take 500 countrysector combinations for heatMap in excel chart, for padding with repeat
                                    If sectorNumPair IsNot Nothing AndAlso sectorNumPair.v > 0 Then
                                        Dim coordRow As Long = 0

                                        ' A new key gets the next free row, and its two
                                        ' comma-separated parts go into columns 0 and 1. For
                                        ' example, s = "A,B" writes "A" and "B". A key already
                                        ' seen reuses its stored row instead. The key must contain
                                        ' a comma, or ElementAt(1) will fail.
                                        If Not countrySectorKeys.TryGetValue(sectorNumPair.s, coordRow) Then
                                            coordRow = rowCntr
                                            cache(coordLast.TopLeft.Row + coordRow, coordLast.TopLeft.Col + 0) = sectorNumPair.s.Split(",").ElementAt(0)
                                            cache(coordLast.TopLeft.Row + coordRow, coordLast.TopLeft.Col + 1) = sectorNumPair.s.Split(",").ElementAt(1)
                                            countrySectorKeys.Add(sectorNumPair.s, rowCntr)
                                            rowCntr += 1
                                        End If

                                        Dim ratingColoffset As Integer = 0
                                        If sectorNumPair.ss IsNot Nothing Then
                                            ' The rating is upper-cased and mapped to a column
                                            ' offset from the table's first column. The value is
                                            ' written only for a positive offset. WriteToXML reads
                                            ' rating values back from offsets 2 to 28 and takes
                                            ' each rating's name from the header above.
                                            ratingColoffset = statGenerator.getRatingIdx(sectorNumPair.ss.ToUpper())
                                            If ratingColoffset > 0 Then
                                                cache(coordLast.TopLeft.Row + coordRow, coordLast.TopLeft.Col + ratingColoffset) = sectorNumPair.v
                                            End If
                                        End If


                                    End If
                                End If
                                ' Called on every iteration with the running row count, so the
                                ' generator ends up with the final number of heat-map rows.
                                chrtRepoGenerator.setNumRowsHeatMapCorp(rowCntr)
                                'Exclude zeroes for charting
                            Next
                        End If

                        'AMO DIST PROFILE, only produce chart if assets present ie IDDList ref not nothing
                        If xmlInput.Ptfl.Asst IsNot Nothing Then  'Amortisation chart, only give results if assets are present!!! ------------------
                            rowCntr = 0
                            coordLast = coords_("OutStatCorpAmoDistStart")
                            If xmlInput.OutPortfolioStats.PtflCorp.AmoDist IsNot Nothing Then
                                For Each sectorNumPair In xmlInput.OutPortfolioStats.PtflCorp.AmoDist
                                    If sectorNumPair IsNot Nothing Then
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = sectorNumPair.s
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 1) = sectorNumPair.v
                                        ' amoRngXCnt counts only strictly positive amounts, while
                                        ' every non-null entry still gets a row. For example,
                                        ' values 0, 10, 0 write three rows but give a count of 1.
                                        ' A count of 0 suppresses the amortisation chart below.
                                        If Convert.ToDouble(sectorNumPair.v) > 0 Then amoRngXCnt += 1
                                        rowCntr += 1
                                    End If
                                Next
                            End If

                            'Fix for ROC
                            'WeightedAverage's
                            rowCntr = 0
                            ' The interest-rate block uses fixed columns: 0 label, 1 fixed-rate
                            ' amount %, 2 floating-rate amount %, 3 fixed-rate margin, 4
                            ' floating-rate margin, 5 and 6 the two floor values. WriteToXML reads
                            ' the same offsets back.
                            coordLast = coords_("OutStatCORPWAIRStart")
                            With xmlInput.OutPortfolioStats.PtflCorp
                                'Write out the FIXED RATE WA'fs
                                If Not .WAFixedRateMarginDist Is Nothing Then
                                    ' The fixed-rate amount-percent array is read with the same
                                    ' index as the margin array, so the two are expected to have
                                    ' matching lengths and order.
                                    For rowCntr = 0 To .WAFixedRateMarginDist.Length - 1
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = .WAFixedRateMarginDist(rowCntr).s
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 3) = .WAFixedRateMarginDist(rowCntr).v
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 1) = .WAFixedRateAmntPrctDist(rowCntr).v
                                    Next
                                End If

                                'Write out the FLOATING RATE WA'fs
                                If Not .WAFloatingRateMarginDist Is Nothing Then
                                    For rowCntr = 0 To .WAFloatingRateMarginDist.Length - 1
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = .WAFloatingRateMarginDist(rowCntr).s
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 4) = .WAFloatingRateMarginDist(rowCntr).v
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 2) = .WAFloatingRateAmntPrctDist(rowCntr).v
                                    Next
                                End If

                                'Write out the WAFloor values
                                If Not .WAAssetFloorDist Is Nothing Then
                                    For rowCntr = 0 To .WAAssetFloorDist.Length - 1
                                        ' The row label is rewritten from the floating-rate list
                                        ' only where that list has an entry at this index. Floor
                                        ' rows beyond its length keep whatever label the
                                        ' fixed-rate loop wrote.
                                        If .WAFloatingRateMarginDist IsNot Nothing AndAlso rowCntr < .WAFloatingRateMarginDist.Length Then
                                            cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 0) = .WAFloatingRateMarginDist(rowCntr).s
                                        End If
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 5) = .WAAssetFloorDist(rowCntr).dfirst
                                        cache(coordLast.TopLeft.Row + rowCntr, coordLast.TopLeft.Col + 6) = .WAAssetFloorDist(rowCntr).dsecond
                                    Next
                                End If
                            End With
                            'end fix

                            'Recovery Timing by Rating, will only attempt to build chart if recoveryTiming is there
                            Dim ratingIdxRec As Integer = 0
                            rowCntr = 0
                            coordLast = coords_("OutStatCorpRecoveryTimeRatingDistStart")
                            If xmlInput.OutPortfolioStats.PtflCorp.RecoveryTimingDist IsNot Nothing Then
                                Dim dictSectors As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
                                ' Entries are sorted by the numeric value of s, so time rows
                                ' appear in ascending order. Convert.ToDecimal throws if any s is
                                ' not numeric. Each distinct s gets one row, in the order it is
                                ' first met after sorting.
                                For Each recPair In From x In xmlInput.OutPortfolioStats.PtflCorp.RecoveryTimingDist Order By Convert.ToDecimal(x.s)
                                    Dim rowSectorIdx As Long = 0
                                    If Not dictSectors.TryGetValue(recPair.s, rowSectorIdx) Then
                                        rowSectorIdx = rowCntr
                                        cache(coordLast.TopLeft.Row + rowSectorIdx, coordLast.TopLeft.Col) = recPair.s
                                        dictSectors.Add(recPair.s, rowCntr)
                                        rowCntr += 1
                                    End If

                                    If recPair.ss.ToUpper() = "CCC" Then
                                        ratingIdxRec = 18 'hardcode CCC rating to coord 18 (Z) as position gets hit by offset in getRatingIdx
                                    Else
                                        ratingIdxRec = statGenerator.getRatingIdx(recPair.ss.ToUpper())
                                    End If
                                    ' getRatingIdx results are shifted left by one column. For
                                    ' example, an index of 5 writes at column offset 4, and CCC's
                                    ' fixed 18 writes at offset 17. Indices of 1 or less are
                                    ' dropped, so column 0 keeps the time label.
                                    If ratingIdxRec > 1 Then
                                        cache(coordLast.TopLeft.Row + rowSectorIdx, coordLast.TopLeft.Col + ratingIdxRec - 1) = recPair.v ' save rating as index, adjust by idx-1 so we dont break other charts? they start at 1?
                                    End If
                                Next
                            End If
                        End If
                    End If

                    Dim pas As Excel.Worksheet
                    ' Charts are removed from the worksheet that holds the block, not from the
                    ' active sheet.
                    pas = coords_.InitialisedLocation.Worksheet
                    ' expensive call
                    pas.Unprotect("SHEET_PASSWORD_PLACEHOLDER")

                    Dim ch As Excel.ChartObject
                    Dim chObjs As Excel.ChartObjects = CType(pas.ChartObjects(), Excel.ChartObjects)
                    ' Deletes from the last chart to the first, so removing one chart does not
                    ' shift the indices of those still to be visited.
                    For chIdx As Integer = chObjs.Count To 1 Step -1
                        ch = CType(chObjs.Item(chIdx), Excel.ChartObject)
                        If ch IsNot Nothing Then
                            ch.Delete()
                        End If
                    Next

                    ' The sheet is protected again before the cache is published, so the new cell
                    ' values are written to a protected sheet.
                    pas.Protect("SHEET_PASSWORD_PLACEHOLDER")
                    ' Publishes the whole cache to the sheet in one call. The charts below are
                    ' built afterwards, so they read the newly written cells.
                    MyBase.Refresh(cache)


                    ' Each chart gets a named anchor cell and the number of rows written under it,
                    ' as counted during this read or kept from an earlier one.
                    chrtRepoGenerator.CountryDistChart(coords_.InitialisedLocation.Worksheet, "OutStatCorpCountryDistStart", countryRngXCnt)
                    chrtRepoGenerator.IndustryDistChart(coords_.InitialisedLocation.Worksheet, "OutStatCorpSectorDistStart", industryRngXCnt)
                    chrtRepoGenerator.RatingsChart(coords_.InitialisedLocation.Worksheet, "OutStatCorpRatingDistStart", ratingRngXCnt)
                    chrtRepoGenerator.WALChart(coords_.InitialisedLocation.Worksheet, "OutStatCorpWALDistStart", WALrngXCnt)
                    chrtRepoGenerator.BaseRRChart(coords_.InitialisedLocation.Worksheet, "OutStatCorpRRDistStart", baseRRrngXCnt)

                    If amoRngXCnt > 0 Then
                        chrtRepoGenerator.AmortisationChart(coords_.InitialisedLocation.Worksheet, "OutStatCorpAmoDistStart", amoRngXCnt)
                    End If
                    ' Reset here because the counter is a field that only ever increases. Without
                    ' the reset, the next read would add to this run's count.
                    amoRngXCnt = 0
                End If

        End Sub

        ''' <summary>
        ''' Write out the corporate outputs to XML
        ''' </summary>
        ''' <param name="xmlInput"></param>
        ''' <remarks></remarks>
        Public Overrides Sub WriteToXML(ByRef xmlInput As pvXML.IOData)
            'Write portfolio properties to xml first
            Dim coordLast As CoordinatePair = coords_("OutStatCorpPtflPropsStart")
            Dim strVal As String = ""
            Dim val As String = CDbl(0)
            'Set the XML output
            If xmlInput.OutPortfolioProps IsNot Nothing Then
                ' Portfolio properties come from column 0 of the properties block. A missing
                ' OutPortfolioProps container is created first.
                xmlInput.OutPortfolioProps.PtflCorp = getCorpPtflProperties(0)
            Else
                xmlInput.OutPortfolioProps = New pvXML.IODataOutPortfolioProps
                xmlInput.OutPortfolioProps.PtflCorp = getCorpPtflProperties(0)
            End If

            If xmlInput.OutPortfolioStats Is Nothing Then
                xmlInput.OutPortfolioStats = New pvXML.IODataOutPortfolioStats
            End If

            Dim NotionalPair As pvXML.SISPair
            Dim pdPair As pvXML.SISPair
            Dim walPair As pvXML.SISPair
            Dim oneTimePair As pvXML.SISPair
            Dim subSectorPair() As pvXML.SISPair
            Dim countryPair() As pvXML.SISPair
            Dim sectorNumPair() As pvXML.SISPair
            Dim removeStPunkt() As pvXML.SISPair
            Dim bucketPair As pvXML.SISPair

            ' The stats container is always replaced, so anything the engine put in
            ' OutPortfolioStats.PtflCorp is discarded. Every list below is rebuilt from the sheet.
            xmlInput.OutPortfolioStats.PtflCorp = New pvXML.IODataOutPortfolioStatsPtflCorp

            coordLast = coords_("OutStatCorpCountryDistStart")
            ' The array covers the whole named range height. A row whose column 0 gives no string
            ' leaves a Nothing slot in the array rather than shortening it.
            Dim rowCnt = coordLast.BottomRight.Row - coordLast.TopLeft.Row + 1
            ReDim countryPair(rowCnt - 1)

            For obrgg As Integer = 0 To rowCnt - 1
                If GetObjectStr("OutStatCorpCountryDistStart", strVal, obrgg, 0) Then
                    countryPair(obrgg) = New pvXML.SISPair
                    countryPair(obrgg).s = strVal

                    ' The value and the ss column are read without checking their return, so a
                    ' blank cell leaves the value from the previous read in val or strVal.
                    GetObjectDec("OutStatCorpCountryDistStart", val, obrgg, 1)
                    countryPair(obrgg).v = val

                    GetObjectStr("OutStatCorpCountryDistStart", strVal, obrgg, 2)
                    countryPair(obrgg).ss = strVal
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorp.CountryDistrib = countryPair

            coordLast = coords_("OutStatCorpSectorDistStart")
            Dim rowCntSector = coordLast.BottomRight.Row - coordLast.TopLeft.Row + 1
            ReDim subSectorPair(rowCntSector - 1)
            For obrgg As Integer = 0 To rowCntSector - 1
                If GetObjectStr("OutStatCorpSectorDistStart", strVal, obrgg, 0) Then
                    subSectorPair(obrgg) = New pvXML.SISPair
                    subSectorPair(obrgg).s = strVal
                    GetObjectDec("OutStatCorpSectorDistStart", val, obrgg, 1)
                    subSectorPair(obrgg).v = val

                    GetObjectStr("OutStatCorpSectorDistStart", strVal, obrgg, 2)
                    subSectorPair(obrgg).ss = strVal
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorp.SubSectorDist = subSectorPair

            ' Rating, WAL, base-RR and amortisation tables follow the same pattern as the country
            ' table, using only columns 0 and 1.
            coordLast = coords_("OutStatCorpRatingDistStart")
            Dim rowCntrating = coordLast.BottomRight.Row - coordLast.TopLeft.Row + 1
            ReDim sectorNumPair(rowCntrating - 1)
            For obrgg As Integer = 0 To rowCntrating - 1
                If GetObjectStr("OutStatCorpRatingDistStart", strVal, obrgg, 0) Then
                    sectorNumPair(obrgg) = New pvXML.SISPair
                    sectorNumPair(obrgg).s = strVal
                    GetObjectDec("OutStatCorpRatingDistStart", val, obrgg, 1)
                    sectorNumPair(obrgg).v = val
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorp.RatDist = sectorNumPair

            'WAL
            coordLast = coords_("OutStatCorpWALDistStart")
            Dim rowCntWAL = coordLast.BottomRight.Row - coordLast.TopLeft.Row + 1
            ReDim sectorNumPair(rowCntWAL - 1)
            For obrgg As Integer = 0 To rowCntWAL - 1
                If GetObjectStr("OutStatCorpWALDistStart", strVal, obrgg, 0) Then
                    sectorNumPair(obrgg) = New pvXML.SISPair
                    sectorNumPair(obrgg).s = strVal
                    GetObjectDec("OutStatCorpWALDistStart", val, obrgg, 1)
                    sectorNumPair(obrgg).v = val
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorp.WALDist = sectorNumPair

            coordLast = coords_("OutStatCorpRRDistStart")
            Dim rowCntRR = coordLast.BottomRight.Row - coordLast.TopLeft.Row + 1
            ReDim sectorNumPair(rowCntRR - 1)
            For obrgg As Integer = 0 To rowCntRR - 1
                If GetObjectStr("OutStatCorpRRDistStart", strVal, obrgg, 0) Then
                    sectorNumPair(obrgg) = New pvXML.SISPair
                    sectorNumPair(obrgg).s = strVal
                    GetObjectDec("OutStatCorpRRDistStart", val, obrgg, 1)
                    sectorNumPair(obrgg).v = val
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorp.BaseRRDist = sectorNumPair

            coordLast = coords_("OutStatCorpAmoDistStart")
            Dim rowCntHist = coordLast.BottomRight.Row - coordLast.TopLeft.Row + 1
            ReDim sectorNumPair(rowCntHist - 1)
            For obrgg As Integer = 0 To rowCntHist - 1
                If GetObjectStr("OutStatCorpAmoDistStart", strVal, obrgg, 0) Then
                    sectorNumPair(obrgg) = New pvXML.SISPair
                    sectorNumPair(obrgg).s = strVal
                    GetObjectDec("OutStatCorpAmoDistStart", val, obrgg, 1)
                    sectorNumPair(obrgg).v = val
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorp.AmoDist = sectorNumPair

            'WeightedAverage's
            'Reads from cache onto distributio nobject
            coordLast = coords_("OutStatCORPWAIRStart")
            ' maxRow is height minus one and is used as the upper bound of both the arrays and the
            ' loop, so each array holds exactly one slot per row.
            Dim maxRow As Integer = coordLast.BottomRight.Row - coordLast.TopLeft.Row
            Dim FixedRatePrctAmnts(maxRow) As pvXML.SISPair
            Dim FixedRateMargins(maxRow) As pvXML.SISPair
            Dim FloatRatePrctAmnts(maxRow) As pvXML.SISPair
            Dim FloatRateMargins(maxRow) As pvXML.SISPair
            Dim WAFloors(maxRow) As pvXML.IDDItem
            Dim tmpCoord As CoordinatePair
            For n = 0 To maxRow
                ' A row is read only when its label cell in column 0 parses as a decimal. Each
                ' output pair's s is set to the row index n, not to the label text.
                If GetObjectDec("OutStatCORPWAIRStart", val, n, 0) Then
                    If GetObjectDec("OutStatCORPWAIRStart", val, n, 1) Then
                        FixedRatePrctAmnts(n) = New pvXML.SISPair
                        FixedRatePrctAmnts(n).s = n
                        FixedRatePrctAmnts(n).v = val
                    End If

                    If GetObjectDec("OutStatCORPWAIRStart", val, n, 3) Then
                        FixedRateMargins(n) = New pvXML.SISPair
                        FixedRateMargins(n).s = n
                        FixedRateMargins(n).v = val
                    End If

                    If GetObjectDec("OutStatCORPWAIRStart", val, n, 2) Then
                        FloatRatePrctAmnts(n) = New pvXML.SISPair
                        FloatRatePrctAmnts(n).s = n
                        FloatRatePrctAmnts(n).v = val
                    End If

                    If GetObjectDec("OutStatCORPWAIRStart", val, n, 4) Then
                        FloatRateMargins(n) = New pvXML.SISPair
                        FloatRateMargins(n).s = n
                        FloatRateMargins(n).v = val
                    End If

                    ' The second floor value is read only when the first one exists, and the
                    ' Specified flags mark which of the two were present.
                    If GetObjectDec("OutStatCORPWAIRStart", val, n, 5) Then

                        WAFloors(n) = New pvXML.IDDItem
                        WAFloors(n).i = n
                        WAFloors(n).dfirst = CDec(val)
                        WAFloors(n).dfirstSpecified = True
                        If GetObjectDec("OutStatCORPWAIRStart", val, n, 6) Then
                            WAFloors(n).dsecond = CDec(val)
                            WAFloors(n).dsecondSpecified = True
                        End If


                    End If
                End If
            Next n

            xmlInput.OutPortfolioStats.PtflCorp.WAFixedRateAmntPrctDist = FixedRatePrctAmnts
            xmlInput.OutPortfolioStats.PtflCorp.WAFixedRateMarginDist = FixedRateMargins
            xmlInput.OutPortfolioStats.PtflCorp.WAFloatingRateAmntPrctDist = FloatRatePrctAmnts
            xmlInput.OutPortfolioStats.PtflCorp.WAFloatingRateMarginDist = FloatRateMargins
            xmlInput.OutPortfolioStats.PtflCorp.WAAssetFloorDist = WAFloors
            'end fix

            'recovery timing0
            coordLast = coords_("OutStatCorpRecoveryTimeRatingDistStart")
            ' With a 10-row, 20-column range, rows 0 to 9 and columns 1 to 19 are read; column 0
            ' holds the time label.
            Dim rowCntRecoveryTiming = coordLast.BottomRight.Row - coordLast.TopLeft.Row
            Dim colCntRecoveryTiming As Integer = coordLast.BottomRight.Col - coordLast.TopLeft.Col
            Dim recPairs As List(Of pvXML.SISPair) = New List(Of pvXML.SISPair)
            ' Loops over rows 0 to height-1 and columns 1 to width-1, creating a pair only where
            ' the cell holds a number. Empty rating cells produce no pair.
            For obrggX As Integer = 0 To rowCntRecoveryTiming
                For obrggY As Integer = 0 To (colCntRecoveryTiming - 1)
                    If GetObjectDec("OutStatCorpRecoveryTimeRatingDistStart", val, obrggX, obrggY + 1) Then
                        Dim sisPair As pvXML.SISPair = New pvXML.SISPair
                        sisPair.v = val
                        GetObjectStr("OutStatCorpRecoveryTimeRatingDistStart", sisPair.s, obrggX, 0)
                        ' A row offset of -1 reads the heading above the data rows, so each pair's
                        ' rating comes from the column header, while its time label comes from
                        ' column 0 of its row.
                        GetObjectStr("OutStatCorpRecoveryTimeRatingDistStart", sisPair.ss, -1, obrggY + 1)
                        recPairs.Add(sisPair)
                    End If
                Next
            Next
            xmlInput.OutPortfolioStats.PtflCorp.RecoveryTimingDist = recPairs.ToArray()

            'Outputs the list of top obligors by Notional

            coordLast = coords_("OutStatCorpAssetID")
            Dim obligorList As Integer
            ' The row count comes from the chart generator, where ReadFromXML stored it. When it
            ' is 0, the ReDim below creates an empty array.
            obligorList = chrtRepoGenerator.getObligorListCountCorp()
            Dim rowCntIDD = CInt(obligorList)
            ReDim removeStPunkt(rowCntIDD - 1)

            For obrgg As Integer = 0 To rowCntIDD - 1
                'The tricky bit outputting as an SISPair, as the symmetry of this structure is a bit all over the place.
                If GetObjectStr("OutStatCorpAssetID", strVal, obrgg, 0) Then
                    removeStPunkt(obrgg) = New pvXML.SISPair
                    removeStPunkt(obrgg).s = strVal
                    GetObjectDec("OutStatCorpAssetID", val, obrgg, 1)
                    removeStPunkt(obrgg).v = val
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorp.TopOblgList = removeStPunkt


            'Outputs the Sector Curntry Rating Distributions

            coordLast = coords_("OutStatCorpSectorCountryRatingDistStart")
            Dim rowCntIDScCR = coordLast.BottomRight.Row - coordLast.TopLeft.Row + 1

            Dim strSector As String = ""
            Dim strCountry As String = ""
            Dim strRating As String = ""
            Dim sectorCntryRatings As List(Of pvXML.SISPair) = New List(Of pvXML.SISPair)

            For obrgg As Integer = 0 To rowCntIDScCR - 1
                ' A row is used only when both of its first two cells give strings. Rating values
                ' are then read from column offsets 2 to 28, which is 27 rating columns.
                If GetObjectStr("OutStatCorpSectorCountryRatingDistStart", strSector, obrgg, 0) AndAlso GetObjectStr("OutStatCorpSectorCountryRatingDistStart", strCountry, obrgg, 1) Then
                    For rtg As Integer = 0 To 26
                        If GetObjectDec("OutStatCorpSectorCountryRatingDistStart", val, obrgg, rtg + 2) Then
                            GetObjectStr("OutStatCorpSectorCountryRatingDistStart", strRating, -1, rtg + 2)
                            Dim sisPair As pvXML.SISPair = New pvXML.SISPair
                            ' Rebuilds the comma-joined key that ReadFromXML split into two cells,
                            ' so the heat-map entries keep the same "first,second" form they had
                            ' in the XML.
                            sisPair.s = strSector & "," & strCountry
                            sisPair.ss = strRating
                            sisPair.v = val
                            sectorCntryRatings.Add(sisPair)
                        End If
                    Next
                End If
            Next
            ' Sized from the list count, so an empty list gives a zero-length array.
            Dim ratingSectorCountries = New pvXML.SISPair(sectorCntryRatings.Count - 1) {}
            Dim cnt As Integer = 0

            For Each pair In sectorCntryRatings
                ratingSectorCountries(cnt) = pair
                cnt += 1
            Next

            xmlInput.OutPortfolioStats.PtflCorp.RatingyContrySectorDist = ratingSectorCountries

        End Sub


        ''' <summary>
        ''' From the defined PCM corporate range defined read all the output properties by scenario case
        ''' </summary>
        ''' <param name="idxCol"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function getCorpPtflProperties(ByVal idxCol As Integer) As pvXML.PtflProps
            ' Reads column idxCol of the properties block, using the same row order (0 to 18) that
            ' ReadFromXML writes. A field is set only when its cell reads successfully, so any
            ' other field keeps PtflProps' default value.
            Dim coordLast As CoordinatePair = coords_("OutStatCorpPtflPropsStart")
            Dim pp As New pvXML.PtflProps
            Dim strVal As String = CDbl(0) 'so cast with val
            Dim val As String = CDbl(0) 'so cast with val
            Dim strVal1 As String = "n/a"
            ' Decimal rows are read into a String variable and then assigned to the numeric
            ' properties, which relies on VB's implicit conversion from the string.
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 0, idxCol) Then
                pp.Notional = strVal
            End If
            ' Rows 1 and 2, the obligor and asset counts, are read as integers.
            If GetObjectInt("OutStatCorpPtflPropsStart", val, 1, idxCol) Then
                pp.NumOblg = val
            End If
            If GetObjectInt("OutStatCorpPtflPropsStart", val, 2, idxCol) Then
                pp.NumAssets = val
            End If
            ' Rows 3 and 15 are text. strVal1 is reused between the two reads, and it is assigned
            ' only when the read succeeds.
            If GetObjectStr("OutStatCorpPtflPropsStart", strVal1, 3, idxCol) Then
                pp.PtflWARalpha = strVal1
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 4, idxCol) Then
                pp.PftlWARnum = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 5, idxCol) Then
                pp.CLOWARR = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 6, idxCol) Then
                pp.CLOWARR_OLD = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 7, idxCol) Then
                pp.WAL = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 8, idxCol) Then
                pp.MaxLife = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 9, idxCol) Then
                pp.PCL = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 10, idxCol) Then
                pp.WAM = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", val, 11, idxCol) Then
                pp.WAOneYrPD = val
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 12, idxCol) Then
                pp.AmortNotional = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 13, idxCol) Then
                pp.LargstOblgNotionalPrct = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 14, idxCol) Then
                pp.Largst10OblgNotionalPrct = strVal
            End If
            If GetObjectStr("OutStatCorpPtflPropsStart", strVal1, 15, idxCol) Then
                pp.LargstIndustByOblg = strVal1
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 16, idxCol) Then
                pp.OcuOblg = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 17, idxCol) Then
                pp.FloatRatePrct = strVal
            End If
            If GetObjectDec("OutStatCorpPtflPropsStart", strVal, 18, idxCol) Then
                pp.Foreclosed = strVal
            End If

            Return pp
        End Function


#End Region ' Base overrides, constructor initialisations

    End Class


#Region "internals"


#End Region

#Region "Properties"


#End Region


  End Module

End Namespace
