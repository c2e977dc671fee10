' Moves SME corporate portfolio statistics between the XML IOData model and a fixed block of cells
' on an Excel output sheet, in both directions. ReadFromXML fills a cached two-dimensional copy of
' the block from several sources: portfolio properties, interest-rate buckets, a largest-obligor
' table built by a PortfolioStatsGenerator, and several distribution tables. It then publishes the
' copy and rebuilds the sheet's charts through a ChartReportGenerator. WriteToXML reads the same
' cells back into the XML objects, creating missing containers on the way. Initialise must run
' before either method, because it builds the coordinate map and both generators they use. Row
' counts found while reading are kept in instance fields for the chart calls, and the obligor
' count travels through the chart generator to WriteToXML.
Option Explicit On

Imports VBAdaptor.PcmTypes
Imports VBAdaptor.DataModel.Locations
Imports Excel = Microsoft.Office.Interop.Excel


Namespace DataModel.Wrappers
Public Module OutputSMEPortStats

    ''' <summary>
    ''' Factory for this output block; it creates a new wrapper for the given workbook on every call
    ''' and returns it typed as WrapperBase.
    ''' </summary>
    Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
        Return New pvWrapperOutputPortSMEStates(_wkbk)
    End Function

    ''' <summary>
    ''' Wrapper for the SME portfolio statistics output block. The base class locates the block from
    ''' the named cell passed to its constructor, and this class maps named sub-locations of that
    ''' block to fields of the XML model.
    ''' </summary>
    Public Class pvWrapperOutputPortSMEStates
        Inherits ExcelWrapperBase

        ''' <summary>
        ''' Builds the largest-obligor asset list and collateral values used while reading. It is
        ''' created in Initialise, so it is Nothing until Initialise has run.
        ''' </summary>
        Protected statGenerator As PortfolioStatsGenerator
        ''' <summary>
        ''' Draws the distribution charts and also holds the SME par total and obligor count between
        ''' calls. WriteToXML depends on that count having been set by ReadFromXML.
        ''' </summary>
        Protected chrtRepoGenerator As ChartReportGenerator
        Private chrtRngxMin As Excel.Range, chrtRngxMax As Excel.Range
        Private chrtLeft As Double, chrtTop As Double, chrtWidth As Double = 450, chrtNm As String
        ''' <summary>
        ''' Row counts of the distribution tables as written by ReadFromXML, passed to the chart
        ''' calls as the length of each data range. They are instance state, so a count that is not
        ''' reassigned keeps its value from an earlier call.
        ''' </summary>
        Private WALrngXCnt As Integer, PDrngxCnt As Integer, baseRRrngXCnt As Integer, countryRngXCnt As Integer, industryRngXCnt As Integer, amoRngXCnt As Integer
        Private chrtRngX As Excel.Range, chrtRngY As Excel.Range, rngEnd As Integer

        Public Sub New(ByRef _wkbk As Excel.Workbook)
            ' The base constructor anchors the wrapper at the named cell given here; blockName_
            ' identifies the block to the base class.
            MyBase.New(_wkbk, "OutStatSMEFirstCell")
            blockName_ = "SMEPortStatsTop"
        End Sub

        Public Overrides Sub Initialise(ByRef xmlInput As pvXML.IOData)
            ' The coordinate map is built relative to topLeft_. Every later lookup such as
            ' coords_("OutStatSMEWALDistStart") depends on it, so this must come before Refresh
            ' and before any read or write.
            coords_ = New pvLocationsOutputPtflSMEStates(topLeft_)
            Refresh()
            statGenerator = New PortfolioStatsGenerator()
            ' The chart generator comes from a factory method rather than New, whereas the stats
            ' generator is created fresh on each Initialise.
            chrtRepoGenerator = ChartReportGenerator.GetChartReportGenerator()

        End Sub

        Public Overrides Sub Clear()
            ' A wrapper whose sheet location could not be resolved is left untouched instead of
            ' failing.
            If IsValidWrapper = False Then Exit Sub
            ' Data is emptied in memory first; Publish then pushes the empty block to the sheet,
            ' and colours are reset last, after the cells have been cleared.
            block_.ClearAllData()
            Publish() ' -- Publish empty block to Excel
            ClearColours()
        End Sub

        Public Overrides Sub ReadFromXML(ByRef xmlInput As pvXML.IOData)
            Dim coordLoc As CoordinatePair = Nothing
            ' RefreshCacheHelper returns the block's cached cell values as an Object array indexed
            ' with the row and column coordinates held in coords_. Every assignment below lands in
            ' this array and reaches the sheet only at MyBase.Refresh. A cell that is not assigned
            ' keeps its cached value.
            Dim rngData(,) As Object = MyBase.RefreshCacheHelper(coords_, topLeft_)

            Dim objLargeOblgList As List(Of pvXML.IODataPtflAsst) = New List(Of pvXML.IODataPtflAsst)
            Dim issuerList As Dictionary(Of String, Double) = New Dictionary(Of String, Double)
            Dim assetRRTList As Dictionary(Of Integer, Double) = New Dictionary(Of Integer, Double)
            Dim assetsList As Dictionary(Of Integer, Double) = New Dictionary(Of Integer, Double)
            Dim i As Integer = 0
            ' The portfolio properties form one column starting at this location. The offsets 0 to
            ' 29 below must stay in step with the rows that getSMEPtflProperties reads back in
            ' WriteToXML.
            coordLoc = coords_("OutStatSMEPtflPropsStart")

            If xmlInput.OutPortfolioProps IsNot Nothing Then
                If xmlInput.OutPortfolioProps.PtflCorpSME IsNot Nothing Then
                    With xmlInput.OutPortfolioProps.PtflCorpSME
                        rngData(coordLoc.TopLeft.Row + 0, coordLoc.TopLeft.Col + 0) = .Notional
                        ' The chart generator keeps the total notional as a Double for later chart
                        ' work. CDbl raises an exception if Notional cannot be converted.
                        chrtRepoGenerator.setParTotalSME(CDbl(.Notional))
                        rngData(coordLoc.TopLeft.Row + 1, coordLoc.TopLeft.Col + 0) = .NumOblg
                        rngData(coordLoc.TopLeft.Row + 2, coordLoc.TopLeft.Col + 0) = .NumAssets
                        rngData(coordLoc.TopLeft.Row + 3, coordLoc.TopLeft.Col + 0) = .WAL
                        rngData(coordLoc.TopLeft.Row + 4, coordLoc.TopLeft.Col + 0) = .MaxLife
                        rngData(coordLoc.TopLeft.Row + 5, coordLoc.TopLeft.Col + 0) = .PCL
                        rngData(coordLoc.TopLeft.Row + 6, coordLoc.TopLeft.Col + 0) = .WAM
                        rngData(coordLoc.TopLeft.Row + 7, coordLoc.TopLeft.Col + 0) = .WAOneYrPD
                        rngData(coordLoc.TopLeft.Row + 8, coordLoc.TopLeft.Col + 0) = .DeliqBal30
                        rngData(coordLoc.TopLeft.Row + 9, coordLoc.TopLeft.Col + 0) = .DeliqBal60
                        rngData(coordLoc.TopLeft.Row + 10, coordLoc.TopLeft.Col + 0) = .DeliqBal90
                        rngData(coordLoc.TopLeft.Row + 11, coordLoc.TopLeft.Col + 0) = .DeliqBal90Plus
                        rngData(coordLoc.TopLeft.Row + 12, coordLoc.TopLeft.Col + 0) = .DeliqBal365Plus
                        rngData(coordLoc.TopLeft.Row + 13, coordLoc.TopLeft.Col + 0) = .FloatRatePrct
                        rngData(coordLoc.TopLeft.Row + 14, coordLoc.TopLeft.Col + 0) = .FloatRateSpread
                        rngData(coordLoc.TopLeft.Row + 15, coordLoc.TopLeft.Col + 0) = .AmortNotional
                        rngData(coordLoc.TopLeft.Row + 16, coordLoc.TopLeft.Col + 0) = .LargstOblgNotionalPrct
                        rngData(coordLoc.TopLeft.Row + 17, coordLoc.TopLeft.Col + 0) = .Largst10OblgNotionalPrct
                        rngData(coordLoc.TopLeft.Row + 18, coordLoc.TopLeft.Col + 0) = .Obligors50bpsPrct
                        rngData(coordLoc.TopLeft.Row + 19, coordLoc.TopLeft.Col + 0) = .WACltLvlAll
                        rngData(coordLoc.TopLeft.Row + 20, coordLoc.TopLeft.Col + 0) = .FirstLienMortPrct
                        rngData(coordLoc.TopLeft.Row + 21, coordLoc.TopLeft.Col + 0) = .LargstIndustByNotional
                        rngData(coordLoc.TopLeft.Row + 22, coordLoc.TopLeft.Col + 0) = .LargstIndustByPrct
                        rngData(coordLoc.TopLeft.Row + 23, coordLoc.TopLeft.Col + 0) = .LargstIndustByOblg
                        rngData(coordLoc.TopLeft.Row + 24, coordLoc.TopLeft.Col + 0) = .LargstCountryByNotional
                        rngData(coordLoc.TopLeft.Row + 25, coordLoc.TopLeft.Col + 0) = .LargstCountryByPrct
                        rngData(coordLoc.TopLeft.Row + 26, coordLoc.TopLeft.Col + 0) = .RealEstatePrct
                        rngData(coordLoc.TopLeft.Row + 27, coordLoc.TopLeft.Col + 0) = .OcuOblg
                        rngData(coordLoc.TopLeft.Row + 28, coordLoc.TopLeft.Col + 0) = .Foreclosed
                        rngData(coordLoc.TopLeft.Row + 29, coordLoc.TopLeft.Col + 0) = .WADeli12Plus
                    End With
                    If xmlInput.Para IsNot Nothing Then
                        If xmlInput.Para.ResiEMEAVersion IsNot Nothing Then
                            ' Rows 30 and 31 hold version strings. They are written only when Para
                            ' and the version element exist, and only inside the PtflCorpSME
                            ' branch, and getSMEPtflProperties never reads them back.
                            rngData(coordLoc.TopLeft.Row + 30, coordLoc.TopLeft.Col + 0) = xmlInput.Para.ResiEMEAVersion.v
                        End If

                        If xmlInput.Para.ModelVersion IsNot Nothing Then
                            rngData(coordLoc.TopLeft.Row + 31, coordLoc.TopLeft.Col + 0) = xmlInput.Para.ModelVersion.v
                        End If
                    End If

                End If
            End If
            If xmlInput.OutPortfolioStats IsNot Nothing Then
                If xmlInput.OutPortfolioStats.PtflCorpSME IsNot Nothing Then

                    If xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets IsNot Nothing Then
                        If xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FloatingBuckets IsNot Nothing Then
                            coordLoc = coords_("OutStatSMEPtflBucketsFloatingStart")
                            For Each xmlFloatData As pvXML.IDDItem In xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FloatingBuckets
                                ' Buckets with a zero second value, and missing entries, are
                                ' skipped and the remaining rows close up. For example, buckets
                                ' with second values 5, 0 and 3 fill rows 0 and 1 with the first
                                ' and third buckets.
                                If xmlFloatData IsNot Nothing AndAlso xmlFloatData.dsecond <> 0 Then
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = xmlFloatData.dfirst
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 1) = xmlFloatData.dsecond
                                    i = i + 1
                                End If
                            Next
                        End If
                        ' The row counter is shared between the two bucket tables, so it is reset
                        ' here so that the fixed table also starts at its own first row.
                        i = 0
                        If xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FixedBuckets IsNot Nothing Then
                            coordLoc = coords_("OutStatSMEPtflBucketsFixedStart")
                            For Each xmlFixedData As pvXML.IDDItem In xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FixedBuckets
                                If xmlFixedData IsNot Nothing AndAlso xmlFixedData.dsecond <> 0 Then
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = xmlFixedData.dfirst
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 1) = xmlFixedData.dsecond
                                    i = i + 1
                                End If
                            Next
                        End If
                    End If

                    If xmlInput.OutPortfolioStats.PtflCorpSME.TopOblgList IsNot Nothing Then
                        For Each xmlSIS As pvXML.SISPair In xmlInput.OutPortfolioStats.PtflCorpSME.TopOblgList
                            If xmlSIS IsNot Nothing AndAlso xmlSIS.s IsNot Nothing Then
                                ' Dictionary.Add throws an ArgumentException on a repeated issuer
                                ' key, so each name in TopOblgList must be unique. Entries with no
                                ' name are ignored, and the value is converted with CDbl.
                                issuerList.Add(xmlSIS.s, CDbl(xmlSIS.v))
                            End If

                        Next
                    End If
                End If

            End If
            ''Find largest obligor list
            i = 0
            ' Only the obligor rows depend on at least one top obligor being read. The
            ' distribution tables, the sheet refresh and the chart redraw run whenever portfolio
            ' stats are present, even with an empty or missing TopOblgList.
            If issuerList.Count > 0 Then
                ' The generator turns the issuer dictionary into full asset records taken from the
                ' input. Only this list decides how many obligor rows are written.
                objLargeOblgList = statGenerator.generateLargeOblgList(xmlInput, issuerList)
                If objLargeOblgList.Count > 0 Then
                    ' Row i is the same obligor across every obligor column: ID, asset, notional,
                    ' delinquency, country, maturity, collateral and the model outputs.
                    For Each asst As pvXML.IODataPtflAsst In objLargeOblgList
                        'Issuer ID
                        If asst.Ain.Issuer.IID IsNot Nothing Then
                            coordLoc = coords_("OutStatSMEIssuerID")
                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Ain.Issuer.IID.v
                        End If

                        'Asset ID
                        If asst.Ain.AID IsNot Nothing Then
                            coordLoc = coords_("OutStatSMEAssetID")
                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Ain.AID.v
                        End If

                        'Notional(Par Value)
                        If asst.Ain.ParVal IsNot Nothing Then
                            coordLoc = coords_("OutStatSMENotional")
                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Ain.ParVal.v
                        End If

                        'Delinquency
                        If asst.Ain.SMEDeld IsNot Nothing Then
                            coordLoc = coords_("OutStatSMEDelLevel")
                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Ain.SMEDeld.v
                        End If

                        'Country
                        If asst.Ain.Issuer.Country IsNot Nothing Then
                            coordLoc = coords_("OutStatSMECountry")
                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Ain.Issuer.Country.v
                        End If

                        'Maturity
                        If asst.Ain.MatDate IsNot Nothing Then
                            coordLoc = coords_("OutStatSMEMaturity")
                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Ain.MatDate.v
                        End If

                        'Collateral Type
                        If asst.Ain.SMECltItem IsNot Nothing Then
                            coordLoc = coords_("OutStatSMECltPct")
                            ' Collateral is not copied from the asset. It is computed by the stats
                            ' generator with the "corpsme" asset-class key.
                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = statGenerator.getAssClt(asst, "corpsme")

                        End If

                        If asst.AOstr IsNot Nothing Then
                            ' Model outputs arrive as a string and are parsed here. The parsed
                            ' object is stored back on the asset record, so the list returned by
                            ' the generator is changed by this loop.
                            asst.Aout = pvXML.xmlUtils.GetAssetOutputfromString(asst.AOstr)
                            If asst.Aout IsNot Nothing Then
                                'Industry
                                coordLoc = coords_("OutStatSMEIndustry")
                                ' These nine outputs are written only when the output string
                                ' parsed successfully; otherwise the row's output cells keep their
                                ' cached values.
                                rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Aout.ind

                                'One Year PD
                                coordLoc = coords_("OutStatSMEOneYrPD")
                                rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Aout.pd1y

                                'Ten Year PD
                                coordLoc = coords_("OutStatSMETenYrPD")
                                rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Aout.pd10y

                                'WAL Year PD
                                coordLoc = coords_("OutStatSMEWALPD")
                                rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Aout.pdwal

                                'Multi-Rating recovery rates
                                coordLoc = coords_("OutStatSMEAAARR")
                                rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Aout.rr3a

                                'Base Recovery rates
                                coordLoc = coords_("OutStatSMEBaseRR")
                                rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Aout.rrbs

                                'EL
                                coordLoc = coords_("OutStatSMEEL")
                                rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Aout.el

                                'WAL
                                coordLoc = coords_("OutStatSMEWAL")
                                rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Aout.wal

                                'Occupancy
                                coordLoc = coords_("OutStatSMEocu")
                                rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = asst.Aout.ocs

                            End If
                        End If

                        ' The row advances for every asset, including one with missing fields, so
                        ' the obligor rows stay aligned with the list order.
                        i = i + 1
                    Next


                    ' The obligor count is set only when at least one obligor was listed.
                    ' WriteToXML later sizes its TopOblgList array by this count, so it reads only
                    ' as many rows as the last non-empty list produced.
                    chrtRepoGenerator.setObligorListCountSME(objLargeOblgList.Count)
                End If
            End If

                ' When OutPortfolioStats is missing, nothing written into rngData above is
                ' published, and the existing charts are neither deleted nor redrawn.
                If xmlInput.OutPortfolioStats IsNot Nothing Then
                    ' If PtflCorpSME is missing, the distribution tables are skipped. The charts
                    ' are still deleted, the cache is still published, and the charts are redrawn
                    ' using the counts left from earlier calls.
                    If xmlInput.OutPortfolioStats.PtflCorpSME IsNot Nothing Then
                        'Country
                        i = 0
                        If xmlInput.OutPortfolioStats.PtflCorpSME.CountryDistrib IsNot Nothing Then
                            coordLoc = coords_("OutStatSMECountryDistStart")
                            For Each CntryDist As pvXML.SISPair In xmlInput.OutPortfolioStats.PtflCorpSME.CountryDistrib
                                ' Only countries with a positive value are listed, and rows close
                                ' up over skipped entries. Columns 0, 1 and 2 take the name, the
                                ' value and the secondary string. For example, values 0.4, 0 and
                                ' 0.6 give two rows.
                                If CntryDist IsNot Nothing AndAlso CntryDist.v > 0 Then
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = CntryDist.s
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 1) = CntryDist.v
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 2) = CntryDist.ss
                                    i = i + 1
                                End If
                            Next
                            ' The count is assigned only when the list exists; otherwise the field
                            ' keeps whatever an earlier call left there.
                            countryRngXCnt = i
                        End If

                        'Sub Sector
                        i = 0

                        ' The location is looked up before the null check, so a missing location
                        ' name fails here even when the list is absent.
                        coordLoc = coords_("OutStatSMEIndustryDistStart")
                        If xmlInput.OutPortfolioStats.PtflCorpSME.SubSectorDist IsNot Nothing Then
                            For Each indDist As pvXML.SISPair In xmlInput.OutPortfolioStats.PtflCorpSME.SubSectorDist
                                If indDist IsNot Nothing AndAlso indDist.v > 0 Then
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = indDist.s
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 1) = indDist.v
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 2) = indDist.ss
                                    i = i + 1
                                End If
                            Next
                            industryRngXCnt = i
                        End If

                        'WAL
                        i = 0
                        coordLoc = coords_("OutStatSMEWALDistStart")
                        If xmlInput.OutPortfolioStats.PtflCorpSME.WALDist IsNot Nothing Then
                            For Each WALDist As pvXML.SISPair In xmlInput.OutPortfolioStats.PtflCorpSME.WALDist
                                ' Unlike the country and sub-sector tables, entries with zero
                                ' value are kept here, so zero buckets appear as rows and are
                                ' counted.
                                If WALDist IsNot Nothing Then
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = WALDist.s
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 1) = WALDist.v
                                    i = i + 1
                                End If
                            Next
                        End If
                        ' This assignment sits outside the null check, so a missing WALDist sets
                        ' the WAL chart length to 0, unlike the other counters.
                        WALrngXCnt = i


                        'Base RR
                        i = 0
                        coordLoc = coords_("OutStatSMEBaseRRDistStart")
                        If xmlInput.OutPortfolioStats.PtflCorpSME.BaseRRDist IsNot Nothing Then
                            For Each baseRRDist As pvXML.SISPair In xmlInput.OutPortfolioStats.PtflCorpSME.BaseRRDist
                                If baseRRDist IsNot Nothing Then
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = baseRRDist.s
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 1) = baseRRDist.v
                                    i = i + 1
                                End If

                            Next
                            ' The base recovery-rate count, like the PD count below, is updated
                            ' only when its list exists.
                            baseRRrngXCnt = i
                        End If

                        'PD
                        i = 0
                        coordLoc = coords_("OutStatSMEPDDistStart")

                        If xmlInput.OutPortfolioStats.PtflCorpSME.PDDist IsNot Nothing Then
                            For Each PDDist As pvXML.SISPair In xmlInput.OutPortfolioStats.PtflCorpSME.PDDist
                                If PDDist IsNot Nothing Then
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = PDDist.s
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 1) = PDDist.v
                                    i = i + 1
                                End If
                            Next
                            ' The PD chart length counts every non-null bucket, including
                            ' zero-valued ones.
                            PDrngxCnt = i
                        End If

                        'Industry WA PD
                        i = 0
                        ' This table has no counter and no chart call; it is only written to the
                        ' cells.
                        coordLoc = coords_("OutStatSMEIndustryWAPDDistStart")

                        If xmlInput.OutPortfolioStats.PtflCorpSME.WAPDIndustryDist IsNot Nothing Then
                            For Each indWAPD As pvXML.SISPair In xmlInput.OutPortfolioStats.PtflCorpSME.WAPDIndustryDist
                                If indWAPD IsNot Nothing Then
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = indWAPD.s
                                    rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 1) = indWAPD.v
                                    i = i + 1
                                End If
                            Next
                        End If

                        'Amortisation

                        If xmlInput.Ptfl.Asst IsNot Nothing Then
                            ' The amortisation and WAIR tables are written only when the input
                            ' carries a portfolio asset array, even though their data comes from
                            ' OutPortfolioStats.
                            i = 0
                            coordLoc = coords_("OutStatSMEAmoDistStart")

                            If xmlInput.OutPortfolioStats.PtflCorpSME.AmoDist IsNot Nothing Then
                                For Each amoDist As pvXML.SISPair In xmlInput.OutPortfolioStats.PtflCorpSME.AmoDist
                                    If amoDist IsNot Nothing Then
                                        rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = amoDist.s
                                        rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 1) = amoDist.v
                                        ' Every bucket gets a row, but only positive values add to
                                        ' the chart length. For example, values 0.2, 0 and 0.5
                                        ' fill three rows and give a count of 2. The counter
                                        ' accumulates with +=, which is why it is reset after the
                                        ' chart call.
                                        If CDbl(amoDist.v) > 0 Then
                                            amoRngXCnt += 1
                                        End If
                                        i = i + 1
                                    End If
                                Next


                            End If

                            'WAIR
                            i = 0
                            coordLoc = coords_("OutStatSMEWAIRStart")

                            With xmlInput.OutPortfolioStats.PtflCorpSME
                                If .WAFixedRateMarginDist IsNot Nothing Then
                                    ' The amount percentage array is indexed up to the margin
                                    ' array's length; missing or empty entries leave their cells
                                    ' as they are. An empty margin array gives cnt = -1 and
                                    ' writes no rows.
                                    Dim cnt As Integer = .WAFixedRateMarginDist.Length - 1
                                    i = 0
                                    While i <= cnt

                                        If .WAFixedRateMarginDist(i) IsNot Nothing Then
                                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = .WAFixedRateMarginDist(i).s
                                            ' Fixed-rate rows put the margin label in column 0,
                                            ' the margin value in column 3, and the matching
                                            ' amount percentage in column 1.
                                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 3) = .WAFixedRateMarginDist(i).v
                                        End If
                                        If .WAFixedRateAmntPrctDist IsNot Nothing AndAlso i < .WAFixedRateAmntPrctDist.Length AndAlso .WAFixedRateAmntPrctDist(i) IsNot Nothing Then
                                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 1) = .WAFixedRateAmntPrctDist(i).v
                                        End If
                                        i += 1
                                    End While
                                End If
                                ' Floating rows share the fixed table's start location and column
                                ' 0. With three fixed and two floating margins, rows 0 and 1 end
                                ' up with the floating labels and row 2 keeps the fixed label.
                                ' Floating margins go to column 4 and amount percentages to column
                                ' 2.
                                If .WAFloatingRateMarginDist IsNot Nothing Then
                                    Dim cnt As Integer = .WAFloatingRateMarginDist.Length - 1

                                    i = 0
                                    While i <= cnt
                                        If .WAFloatingRateMarginDist(i) IsNot Nothing Then
                                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 0) = .WAFloatingRateMarginDist(i).s
                                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 4) = .WAFloatingRateMarginDist(i).v
                                        End If
                                        If .WAFloatingRateAmntPrctDist IsNot Nothing AndAlso i < .WAFloatingRateAmntPrctDist.Length AndAlso .WAFloatingRateAmntPrctDist(i) IsNot Nothing Then
                                            rngData(coordLoc.TopLeft.Row + i, coordLoc.TopLeft.Col + 2) = .WAFloatingRateAmntPrctDist(i).v
                                        End If
                                        i += 1
                                    End While
                                End If
                            End With
                        End If
                    End If

                    ''Unprotect the sheet and delete chart objects
                    Me.coords_.InitialisedLocation.Worksheet.Unprotect("<sheet-password>")
                    ' Existing charts are removed before the data is written and rebuilt
                    ' afterwards, so each call leaves a single fresh set. The sheet is unprotected
                    ' for the removal and protected again right after. Delete removes each chart
                    ' from the sheet.
                    For Each cht As Excel.ChartObject In coords_.InitialisedLocation.Worksheet.ChartObjects
                        If cht IsNot Nothing Then
                            cht.Delete()
                        End If
                    Next
                    Me.coords_.InitialisedLocation.Worksheet.Protect("<sheet-password>")

                    ' The whole cache is published before any chart call. The chart methods
                    ' receive only the sheet, a location name and a row count, so the values must
                    ' already be in the cells when the charts are built.
                    MyBase.Refresh(rngData)

                    ''Call Graph function

                    'Country
                    chrtRepoGenerator.CountryDistChart(coords_.InitialisedLocation.Worksheet, "OutStatSMECountryDistStart", countryRngXCnt)

                    'Sub Sector
                    chrtRepoGenerator.IndustryDistChart(coords_.InitialisedLocation.Worksheet, "OutStatSMEIndustryDistStart", industryRngXCnt)

                    'WAL
                    chrtRepoGenerator.WALChart(coords_.InitialisedLocation.Worksheet, "OutStatSMEWALDistStart", WALrngXCnt)

                    'Base RR
                    chrtRepoGenerator.BaseRRChart(coords_.InitialisedLocation.Worksheet, "OutStatSMEBaseRRDistStart", baseRRrngXCnt)

                    'PD
                    chrtRepoGenerator.PDChart(coords_.InitialisedLocation.Worksheet, "OutStatSMEPDDistStart", PDrngxCnt)

                    'Amortisation
                    If amoRngXCnt > 0 Then
                        ' The amortisation chart is skipped when no bucket had a positive value;
                        ' every other chart is drawn even with a zero count.
                        chrtRepoGenerator.AmortisationChart(coords_.InitialisedLocation.Worksheet, "OutStatSMEAmoDistStart", amoRngXCnt)
                    End If
                    ' Resetting here keeps the next call's += count from adding to this one. The
                    ' other counters do not need this because they are assigned directly.
                    amoRngXCnt = 0
                End If
        End Sub

        Public Overrides Sub WriteToXML(ByRef xmlInput As pvXML.IOData)
            ' strVal and objVal are buffers that the GetObject helpers fill by reference. The
            ' converted value is used only when a helper returns True, so the initial contents
            ' matter only when a conversion is applied after a False result.
            Dim coordLoc As CoordinatePair = coords_("OutStatSMEPtflPropsStart"), strVal As String = "", objVal As String = CStr(0.0)   ' default init value

            If xmlInput.OutPortfolioProps IsNot Nothing Then
                ' Properties are always rebuilt from column 0 of the properties block, replacing
                ' any PtflCorpSME properties already on the object. The Else branch creates the
                ' container first.
                xmlInput.OutPortfolioProps.PtflCorpSME = getSMEPtflProperties(0)

            Else
                xmlInput.OutPortfolioProps = New pvXML.IODataOutPortfolioProps
                xmlInput.OutPortfolioProps.PtflCorpSME = getSMEPtflProperties(0)
            End If
            If xmlInput.OutPortfolioStats Is Nothing Then
                xmlInput.OutPortfolioStats = New pvXML.IODataOutPortfolioStats
            End If
            If xmlInput.OutPortfolioStats.PtflCorpSME Is Nothing Then
                xmlInput.OutPortfolioStats.PtflCorpSME = New pvXML.IODataOutPortfolioStatsPtflCorpSME
            End If

            'Floating Buckets
            coordLoc = coords_("OutStatSMEPtflBucketsFloatingStart")
            ' The row count is inclusive of both ends; a location spanning rows 10 to 19 gives
            ' nRows = 10.
            Dim nRows As Integer = coordLoc.BottomRight.Row - coordLoc.TopLeft.Row + 1
            If xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets Is Nothing Then
                xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets = New pvXML.IODataOutPortfolioStatsPtflCorpSMECFI_OutPortfolioIRBuckets
            End If
            If xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FloatingBuckets Is Nothing Then
                ' A new bucket array of nRows slots is allocated only when none exists. An
                ' existing array is kept, and its slots are overwritten by the loop.
                ReDim xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FloatingBuckets(nRows - 1)
            End If
            ' Each slot becomes a fresh item whose index string is its row number. The Specified
            ' flags are set only for cells that read as decimals, so under the usual .NET XML
            ' serialisation pattern an empty cell leaves that value out.
            For i As Integer = 0 To nRows - 1
                xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FloatingBuckets(i) = New pvXML.IDDItem
                xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FloatingBuckets(i).i = CStr(i)
                If GetObjectDec("OutStatSMEPtflBucketsFloatingStart", objVal, i, 0) Then
                    xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FloatingBuckets(i).dfirst = CDec(objVal)
                    xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FloatingBuckets(i).dfirstSpecified = True
                End If
                If GetObjectDec("OutStatSMEPtflBucketsFloatingStart", objVal, i, 1) Then
                    xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FloatingBuckets(i).dsecond = CDec(objVal)
                    xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FloatingBuckets(i).dsecondSpecified = True
                End If
            Next

            'Fixed Buckets
            coordLoc = coords_("OutStatSMEPtflBucketsFixedStart")
            nRows = coordLoc.BottomRight.Row - coordLoc.TopLeft.Row + 1
            If xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets Is Nothing Then
                xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets = New pvXML.IODataOutPortfolioStatsPtflCorpSMECFI_OutPortfolioIRBuckets
            End If
            If xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FixedBuckets Is Nothing Then
                ReDim xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FixedBuckets(nRows - 1)
            End If
            For i As Integer = 0 To nRows - 1
                xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FixedBuckets(i) = New pvXML.IDDItem
                xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FixedBuckets(i).i = CStr(i)
                If GetObjectDec("OutStatSMEPtflBucketsFixedStart", objVal, i, 0) Then
                    xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FixedBuckets(i).dfirst = CDec(objVal)
                    xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FixedBuckets(i).dfirstSpecified = True
                End If
                If GetObjectDec("OutStatSMEPtflBucketsFixedStart", objVal, i, 1) Then
                    xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FixedBuckets(i).dsecond = CDec(objVal)
                    xmlInput.OutPortfolioStats.PtflCorpSME.CFI_OutPortfolioIRBuckets.CFI_FixedBuckets(i).dsecondSpecified = True
                End If
            Next

            '------------------------------------------------------------------

            'Country Distribution
            coordLoc = coords_("OutStatSMECountryDistStart")
            ' The table is read over its full location height, not only the rows ReadFromXML
            ' filled, so any non-empty row in the range is picked up.
            nRows = coordLoc.BottomRight.Row - coordLoc.TopLeft.Row + 1    ''rows
            ' The array always has nRows slots. A slot whose column 0 does not read as a string
            ' stays Nothing, so trailing empty rows become Nothing entries rather than shortening
            ' the array.
            Dim xmlItems(nRows - 1) As pvXML.SISPair

            For i As Integer = 0 To nRows - 1
                If GetObjectStr("OutStatSMECountryDistStart", strVal, i, 0) Then
                    xmlItems(i) = New pvXML.SISPair
                    xmlItems(i).s = strVal
                    If GetObjectDec("OutStatSMECountryDistStart", objVal, i, 1) Then
                        xmlItems(i).v = CDec(objVal)
                    End If
                    If GetObjectStr("OutStatSMECountryDistStart", strVal, i, 2) Then
                        xmlItems(i).ss = strVal
                    End If
                End If
            Next
            ' The new array replaces any CountryDistrib already present. The same
            ' replace-whole-array rule applies to each distribution below.
            xmlInput.OutPortfolioStats.PtflCorpSME.CountryDistrib = xmlItems

            'Industry Distribution
            coordLoc = coords_("OutStatSMEIndustryDistStart")
            nRows = coordLoc.BottomRight.Row - coordLoc.TopLeft.Row + 1
            Dim xmlItemsIndustry(nRows - 1) As pvXML.SISPair
            For i As Integer = 0 To nRows - 1
                If GetObjectStr("OutStatSMEIndustryDistStart", strVal, i, 0) Then
                    xmlItemsIndustry(i) = New pvXML.SISPair
                    xmlItemsIndustry(i).s = strVal
                    If GetObjectDec("OutStatSMEIndustryDistStart", objVal, i, 1) Then
                        xmlItemsIndustry(i).v = CDec(objVal)
                    End If
                    If GetObjectStr("OutStatSMEIndustryDistStart", strVal, i, 2) Then
                        xmlItemsIndustry(i).ss = strVal
                    End If
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorpSME.SubSectorDist = xmlItemsIndustry

            'WAL Distribution
            coordLoc = coords_("OutStatSMEWALDistStart")
            nRows = coordLoc.BottomRight.Row - coordLoc.TopLeft.Row + 1
            ' The WAL, base recovery-rate, PD, industry WA PD and amortisation tables read only
            ' label and value. Column 2 is read only for the country and sub-sector tables.
            Dim xmlItemsWAL(nRows - 1) As pvXML.SISPair
            For i As Integer = 0 To nRows - 1
                If GetObjectStr("OutStatSMEWALDistStart", strVal, i, 0) Then
                    xmlItemsWAL(i) = New pvXML.SISPair
                    xmlItemsWAL(i).s = strVal
                    If GetObjectDec("OutStatSMEWALDistStart", objVal, i, 1) Then
                        xmlItemsWAL(i).v = CDec(objVal)
                    End If
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorpSME.WALDist = xmlItemsWAL


            'Base Recovery Rate Distribution
            coordLoc = coords_("OutStatSMEBaseRRDistStart")
            nRows = coordLoc.BottomRight.Row - coordLoc.TopLeft.Row + 1
            Dim xmlItemsBaseRR(nRows - 1) As pvXML.SISPair
            For i As Integer = 0 To nRows - 1
                If GetObjectStr("OutStatSMEBaseRRDistStart", strVal, i, 0) Then
                    xmlItemsBaseRR(i) = New pvXML.SISPair
                    xmlItemsBaseRR(i).s = strVal
                    If GetObjectDec("OutStatSMEBaseRRDistStart", objVal, i, 1) Then
                        xmlItemsBaseRR(i).v = CDec(objVal)
                    End If
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorpSME.BaseRRDist = xmlItemsBaseRR

            'PD Distribution
            coordLoc = coords_("OutStatSMEPDDistStart")
            nRows = coordLoc.BottomRight.Row - coordLoc.TopLeft.Row + 1
            Dim xmlItemsPD(nRows - 1) As pvXML.SISPair
            For i As Integer = 0 To nRows - 1
                If GetObjectStr("OutStatSMEPDDistStart", strVal, i, 0) Then
                    xmlItemsPD(i) = New pvXML.SISPair
                    xmlItemsPD(i).s = strVal
                    If GetObjectDec("OutStatSMEPDDistStart", objVal, i, 1) Then
                        xmlItemsPD(i).v = CDec(objVal)
                    End If
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorpSME.PDDist = xmlItemsPD


            'Industry WA PD Distribution
            coordLoc = coords_("OutStatSMEIndustryWAPDDistStart")
            nRows = coordLoc.BottomRight.Row - coordLoc.TopLeft.Row + 1
            Dim xmlItemsindWtPD(nRows - 1) As pvXML.SISPair
            For i As Integer = 0 To nRows - 1
                If GetObjectStr("OutStatSMEIndustryWAPDDistStart", strVal, i, 0) Then
                    xmlItemsindWtPD(i) = New pvXML.SISPair
                    xmlItemsindWtPD(i).s = strVal
                    If GetObjectDec("OutStatSMEIndustryWAPDDistStart", objVal, i, 1) Then
                        xmlItemsindWtPD(i).v = CDec(objVal)
                    End If
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorpSME.WAPDIndustryDist = xmlItemsindWtPD

            'AmoDist
            coordLoc = coords_("OutStatSMEAmoDistStart")
            nRows = coordLoc.BottomRight.Row - coordLoc.TopLeft.Row + 1
            Dim xmlItemsAmo(nRows - 1) As pvXML.SISPair
            For i As Integer = 0 To nRows - 1
                If GetObjectStr("OutStatSMEAmoDistStart", strVal, i, 0) Then
                    xmlItemsAmo(i) = New pvXML.SISPair
                    xmlItemsAmo(i).s = strVal
                    If GetObjectDec("OutStatSMEAmoDistStart", objVal, i, 1) Then
                        xmlItemsAmo(i).v = CDec(objVal)
                    End If
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorpSME.AmoDist = xmlItemsAmo

            'Asset ID
            coordLoc = coords_("OutStatSMEAssetID")
            ' The obligor table has no fixed height here. Its length comes from the count that
            ' ReadFromXML stored in the chart generator, so ReadFromXML must have run first.
            nRows = CInt(chrtRepoGenerator.getObligorListCountSME())
            ' A count of 0 gives a bound of -1, which in Visual Basic declares an empty array, so
            ' TopOblgList becomes empty rather than Nothing.
            Dim xmlItemsAssetID(nRows - 1) As pvXML.SISPair
            For i As Integer = 0 To nRows - 1
                If GetObjectStr("OutStatSMEAssetID", strVal, i, 0) Then
                    xmlItemsAssetID(i) = New pvXML.SISPair
                    xmlItemsAssetID(i).s = strVal
                    ' The value comes from the cell one column to the right of the asset ID
                    ' location, parsed as a decimal.
                    If GetObjectDec("OutStatSMEAssetID", objVal, i, 1) Then
                        xmlItemsAssetID(i).v = CDec(objVal)
                    End If
                End If
            Next
            xmlInput.OutPortfolioStats.PtflCorpSME.TopOblgList = xmlItemsAssetID

            'WAIR
            coordLoc = coords_("OutStatSMEWAIRStart")
            ' This height omits the + 1 used elsewhere, but the arrays below are declared with
            ' upper bound nRows, so the count is the same. Rows 40 to 44 give nRows = 4, arrays of
            ' five slots, and i from 0 to 4.
            nRows = coordLoc.BottomRight.Row - coordLoc.TopLeft.Row
            Dim xmlItemsWAFR(nRows) As pvXML.SISPair
            Dim xmlItemsWAFRM(nRows) As pvXML.SISPair
            Dim xmlItemsWAFLR(nRows) As pvXML.SISPair
            Dim xmlItemsWAFLRM(nRows) As pvXML.SISPair
            For i As Integer = 0 To nRows
                ' A row is considered only when its column 0 cell reads as a decimal. Rows that
                ' fail this check leave Nothing in all four arrays.
                If GetObjectDec("OutStatSMEWAIRStart", objVal, i, 0) Then
                    If GetObjectDec("OutStatSMEWAIRStart", objVal, i, 1) Then
                        xmlItemsWAFR(i) = New pvXML.SISPair
                        ' The s field gets the row index rather than the column 0 label that
                        ' ReadFromXML wrote there. The column layout mirrors ReadFromXML: 1 is the
                        ' fixed amount, 3 the fixed margin, 2 the floating amount and 4 the
                        ' floating margin.
                        xmlItemsWAFR(i).s = CStr(i)
                        xmlItemsWAFR(i).v = CDec(objVal)
                    End If

                    If GetObjectDec("OutStatSMEWAIRStart", objVal, i, 3) Then
                        xmlItemsWAFRM(i) = New pvXML.SISPair
                        xmlItemsWAFRM(i).s = CStr(i)
                        xmlItemsWAFRM(i).v = CDec(objVal)
                    End If

                    If GetObjectDec("OutStatSMEWAIRStart", objVal, i, 2) Then
                        xmlItemsWAFLR(i) = New pvXML.SISPair
                        xmlItemsWAFLR(i).s = CStr(i)
                        xmlItemsWAFLR(i).v = CDec(objVal)
                    End If

                    If GetObjectDec("OutStatSMEWAIRStart", objVal, i, 4) Then
                        xmlItemsWAFLRM(i) = New pvXML.SISPair
                        xmlItemsWAFLRM(i).s = CStr(i)
                        xmlItemsWAFLRM(i).v = CDec(objVal)
                    End If
                End If

            Next
            ' All four arrays share one length, so a fixed and a floating entry at the same index
            ' come from the same sheet row.
            xmlInput.OutPortfolioStats.PtflCorpSME.WAFixedRateAmntPrctDist = xmlItemsWAFR
            xmlInput.OutPortfolioStats.PtflCorpSME.WAFixedRateMarginDist = xmlItemsWAFRM
            xmlInput.OutPortfolioStats.PtflCorpSME.WAFloatingRateAmntPrctDist = xmlItemsWAFLR
            xmlInput.OutPortfolioStats.PtflCorpSME.WAFloatingRateMarginDist = xmlItemsWAFLRM
        End Sub

        ''' <summary>
        ''' Builds a properties record from rows 0 to 29 of the given column, in the same row order
        ''' ReadFromXML writes. A field whose cell does not convert keeps the default value of a new
        ''' PtflProps.
        ''' </summary>
        Private Function getSMEPtflProperties(ByVal idxCol As Integer) As pvXML.PtflProps

            Dim coordLoc As CoordinatePair = coords_("OutStatSMEPtflPropsStart")
            Dim rcd As pvXML.PtflProps = New pvXML.PtflProps

            Dim objVal As String = CStr(0.0)
            Dim dtVal As String = CStr(0.0)
            Dim strVal As String = "n/a"

            ' Each GetObject helper reports with its return value whether the cell converted, and
            ' places the text in the buffer; CDec or CInt then turns it into the field's type.
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 0, idxCol) Then rcd.Notional = CDec(objVal)
            If GetObjectInt("OutStatSMEPtflPropsStart", dtVal, 1, idxCol) Then rcd.NumOblg = CInt(dtVal)
            If GetObjectInt("OutStatSMEPtflPropsStart", dtVal, 2, idxCol) Then rcd.NumAssets = CInt(dtVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 3, idxCol) Then rcd.WAL = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 4, idxCol) Then rcd.MaxLife = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 5, idxCol) Then rcd.PCL = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 6, idxCol) Then rcd.WAM = CDec(objVal)

            ' The dtVal buffer is used here with GetObjectDec; the helper refills it on success,
            ' so its earlier integer use does not affect the result.
            If GetObjectDec("OutStatSMEPtflPropsStart", dtVal, 7, idxCol) Then rcd.WAOneYrPD = CDec(dtVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 8, idxCol) Then rcd.DeliqBal30 = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 9, idxCol) Then rcd.DeliqBal60 = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 10, idxCol) Then rcd.DeliqBal90 = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 11, idxCol) Then rcd.DeliqBal90Plus = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 12, idxCol) Then rcd.DeliqBal365Plus = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 13, idxCol) Then rcd.FloatRatePrct = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 14, idxCol) Then rcd.FloatRateSpread = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 15, idxCol) Then rcd.AmortNotional = CDec(objVal)

            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 16, idxCol) Then rcd.LargstOblgNotionalPrct = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 17, idxCol) Then rcd.Largst10OblgNotionalPrct = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 18, idxCol) Then rcd.Obligors50bpsPrct = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 19, idxCol) Then rcd.WACltLvlAll = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 20, idxCol) Then rcd.FirstLienMortPrct = CDec(objVal)
            ' Rows 21, 23 and 24 hold text, so they are read with GetObjectStr into strVal. The
            ' "n/a" start value is never assigned to a field on its own, because each assignment
            ' waits for a successful read.
            If GetObjectStr("OutStatSMEPtflPropsStart", strVal, 21, idxCol) Then rcd.LargstIndustByNotional = strVal
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 22, idxCol) Then rcd.LargstIndustByPrct = CDec(objVal)
            If GetObjectStr("OutStatSMEPtflPropsStart", strVal, 23, idxCol) Then rcd.LargstIndustByOblg = strVal
            If GetObjectStr("OutStatSMEPtflPropsStart", strVal, 24, idxCol) Then rcd.LargstCountryByNotional = strVal
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 25, idxCol) Then rcd.LargstCountryByPrct = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 26, idxCol) Then rcd.RealEstatePrct = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 27, idxCol) Then rcd.OcuOblg = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 28, idxCol) Then rcd.Foreclosed = CDec(objVal)
            If GetObjectDec("OutStatSMEPtflPropsStart", objVal, 29, idxCol) Then rcd.WADeli12Plus = CDec(objVal)

            ' The result is returned by assigning to the function name, which has the same effect
            ' as Return rcd.
            getSMEPtflProperties = rcd

        End Function
    End Class
End Module
End Namespace
