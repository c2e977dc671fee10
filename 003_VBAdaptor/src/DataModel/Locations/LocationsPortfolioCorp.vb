' Maps named cells on the Corporate Portfolio worksheet to coordinates for reading and writing
' per-asset data. Each Overridable property resolves one workbook name through
' pvUtilities.GetShiftedCoord against locs_; most use a shift of 1, 0, which gives the cell one
' row below the named cell. The constructor calls these properties once, after MyBase.New, to fill
' two base-class collections. hidableRegions_ gets three column blocks, and shiftedLocs_ gets a
' start/end pair for each named column or block. LastCell reads the workbook directly and returns
' Nothing if a COM call fails.
Imports System.Runtime.InteropServices
Imports VBAdaptor.PcmTypes

Namespace DataModel.Locations
    ''' <summary>
    ''' Overrides the base's sheet-level properties (SheetName, FirstCell, FirstCellName, LastCell,
    ''' RefCell) and adds coordinate properties built on workbook names, several of which share a
    ''' name but differ in shift.
    ''' </summary>
    Public Class LocationsPortfolioCorp
        Inherits LocationsBase

        ''' <summary>
        ''' Builds both lookup tables once, from the coordinates the properties below return. Those
        ''' properties are Overridable, so a subclass's overrides are the ones called here, and they
        ''' run before that subclass's own constructor body.
        ''' </summary>
        Public Sub New(ByVal _el As ExcelLocation)
            MyBase.New(_el)
            ' Each hidable region is a CoordinatePair keyed by a HidableRegions value; the column
            ' adjustments below set how far each region reaches past the cells the properties
            ' give.
            With hidableRegions_
                Dim regionStart As XlCoordinate = New XlCoordinate(AmortisationStart)
                Dim regionEnd As XlCoordinate
                ' AmortisationStart adds 1 to the column of its named cell, so taking 1 away puts
                ' the region's left edge back on CorpAmortisationStart's own column. For example,
                ' a name in column 30 gives 31 from the property and 30 here.
                With regionStart
                    .Col -= 1
                End With
                regionEnd = New XlCoordinate(AmortisationEnd)
                ' AmortisationEnd takes 1 from the named end column and this adds it back, so the
                ' region covers both named columns inclusive, not only the columns strictly
                ' between them.
                With regionEnd
                    .Col += 1
                End With
                .Add(HidableRegions.Amortisation, New CoordinatePair(regionStart, regionEnd))

                ' The recoveries region starts exactly at the first data cell under
                ' CorpAssetSpecificRRStart and is not widened on the left.
                regionStart = New XlCoordinate(AssetSpecificRRStart)
                regionEnd = New XlCoordinate(AssetSpecificRREnd)
                ' Only the right edge moves, one column past the cell under
                ' CorpAssetSpecificRREnd.
                With regionEnd
                    .Col += 1
                End With
                .Add(HidableRegions.Recoveries, New CoordinatePair(regionStart, regionEnd))

                ' The inner-CDO block is measured from the maturity cells, three rows above the
                ' CorpInnerCdoNotional names, and is widened by one column on each side.
                regionStart = New XlCoordinate(InnerCdoMaturityStart)
                With regionStart
                    .Col -= 1
                End With
                regionEnd = New XlCoordinate(InnerCdoMaturityEnd)
                With regionEnd
                    .Col += 1
                End With
                .Add(HidableRegions.InnerCdos, New CoordinatePair(regionStart, regionEnd))
            End With
            ' For a single per-asset column, the pair runs from the first data cell to the cell
            ' 10000 rows below the named cell. That is the same depth LastCell uses for the bottom
            ' of the sheet's data.
            With shiftedLocs_
                ' For example, with CorpAssetName on row 5 the pair runs from row 6 (AssetName,
                ' shift 1) to row 10005 (shift 10000) in the same column.
                .Add("CorpAssetName", New CoordinatePair(AssetName, pvUtilities.GetShiftedCoord(locs_, "CorpAssetName", 10000, 0)))
                .Add("CorpAssetId", New CoordinatePair(AssetId, pvUtilities.GetShiftedCoord(locs_, "CorpAssetId", 10000, 0)))
                .Add("CorpIssuerName", New CoordinatePair(IssuerName, pvUtilities.GetShiftedCoord(locs_, "CorpIssuerName", 10000, 0)))
                .Add("CorpIssuerId", New CoordinatePair(IssuerId, pvUtilities.GetShiftedCoord(locs_, "CorpIssuerId", 10000, 0)))
                .Add("CorpMasterNotional", New CoordinatePair(MasterNotional, pvUtilities.GetShiftedCoord(locs_, "CorpMasterNotional", 10000, 0)))
                .Add("CorpCurrentBalDate", New CoordinatePair(CurrentBalDate, pvUtilities.GetShiftedCoord(locs_, "CorpCurrentBalDate", 10000, 0)))
                .Add("CorpMaturity", New CoordinatePair(Maturity, pvUtilities.GetShiftedCoord(locs_, "CorpMaturity", 10000, 0)))
                .Add("CorpFitchRating", New CoordinatePair(FitchRating, pvUtilities.GetShiftedCoord(locs_, "CorpFitchRating", 10000, 0)))
                .Add("CorpFitchRatingStatus", New CoordinatePair(FitchRatingStatus, pvUtilities.GetShiftedCoord(locs_, "CorpFitchRatingStatus", 10000, 0)))
                .Add("CorpAlternativeRating1", New CoordinatePair(AlternativeRating1, pvUtilities.GetShiftedCoord(locs_, "CorpAlternativeRating1", 10000, 0)))
                .Add("CorpAlternativeRatingStatus1", New CoordinatePair(AlternativeRatingStatus1, pvUtilities.GetShiftedCoord(locs_, "CorpAlternativeRatingStatus1", 10000, 0)))
                .Add("CorpAlternativeRating2", New CoordinatePair(AlternativeRating2, pvUtilities.GetShiftedCoord(locs_, "CorpAlternativeRating2", 10000, 0)))
                .Add("CorpAlternativeRatingStatus2", New CoordinatePair(AlternativeRatingStatus2, pvUtilities.GetShiftedCoord(locs_, "CorpAlternativeRatingStatus2", 10000, 0)))
                .Add("CorpDPMultiplier", New CoordinatePair(DPMultiplier, pvUtilities.GetShiftedCoord(locs_, "CorpDPMultiplier", 10000, 0)))
                .Add("CorpOcuSelection", New CoordinatePair(OcuSelection, pvUtilities.GetShiftedCoord(locs_, "CorpOcuSelection", 10000, 0)))
                .Add("CorpMIR", New CoordinatePair(MIR, pvUtilities.GetShiftedCoord(locs_, "CorpMIR", 10000, 0)))
                .Add("CorpCountry", New CoordinatePair(Country, pvUtilities.GetShiftedCoord(locs_, "CorpCountry", 10000, 0)))
                .Add("CorpIndustry", New CoordinatePair(Industry, pvUtilities.GetShiftedCoord(locs_, "CorpIndustry", 10000, 0)))
                .Add("CorpSeniority", New CoordinatePair(Seniority, pvUtilities.GetShiftedCoord(locs_, "CorpSeniority", 10000, 0)))
                .Add("CorpRRMultiplier", New CoordinatePair(RRMultiplier, pvUtilities.GetShiftedCoord(locs_, "CorpRRMultiplier", 10000, 0)))
                .Add("CorpRE", New CoordinatePair(RE, pvUtilities.GetShiftedCoord(locs_, "CorpRE", 10000, 0)))
                .Add("CorpRT", New CoordinatePair(RT, pvUtilities.GetShiftedCoord(locs_, "CorpRT", 10000, 0)))
                ' Each key string repeats the exact name its property resolves, including the
                ' upper-case CORP spelling of these three, so a key and its name have to change
                ' together.
                .Add("CORPIRBasis", New CoordinatePair(IRB, pvUtilities.GetShiftedCoord(locs_, "CORPIRBasis", 10000, 0)))
                .Add("CORPIRFloor", New CoordinatePair(IRF, pvUtilities.GetShiftedCoord(locs_, "CORPIRFloor", 10000, 0)))
                .Add("CORPIRMargin", New CoordinatePair(IRM, pvUtilities.GetShiftedCoord(locs_, "CORPIRMargin", 10000, 0)))
                ' Multi-column blocks are stored differently. The pair runs from the first data
                ' cell under the start name to the first data cell under the end name, with no
                ' 10000-row extension, and the key is the start name.
                .Add("CorpAssetSpecificRRStart", New CoordinatePair(AssetSpecificRRStart, AssetSpecificRREnd))
                ' Unlike the hidable region, this pair keeps AmortisationStart and AmortisationEnd
                ' as they are, one column inside each named end.
                .Add("CorpAmortisationStart", New CoordinatePair(AmortisationStart, AmortisationEnd))
                ' The schedule pair uses a first shift of 0, so it sits on the named cells' own
                ' row, still one column inside each end.
                .Add("CorpAmortisationScheduleStart", New CoordinatePair(AmortisationScheduleStart, AmortisationScheduleEnd))
                ' Spans the maturity, attachment and detachment cells (row shifts of -3 to -1 from
                ' the notional names). It leaves out the notional cells, which get their own key
                ' below.
                .Add("CorpInnerProperties", New CoordinatePair(InnerCdoMaturityStart, InnerCdoDetachmentEnd))
                ' InnerCdomaturityEnd and innerCdoAttachmentEnd resolve to InnerCdoMaturityEnd and
                ' InnerCdoAttachmentEnd, because Visual Basic identifiers are not case-sensitive.
                .Add("CDOTerm", New CoordinatePair(InnerCdoMaturityStart, InnerCdomaturityEnd))
                .Add("CDOattachpoint", New CoordinatePair(InnerCdoAttachmentStart, innerCdoAttachmentEnd))
                .Add("CDOdetachpoint", New CoordinatePair(InnerCdoDetachmentStart, InnerCdoDetachmentEnd))
                .Add("CorpInnerCdoNotionalStart", New CoordinatePair(InnerCdoNotionalStart, InnerCdoNotionalEnd))
                ' Output columns get the same 10000-row pairs as the input columns above.
                .Add("CorpFinalRatingStringOut", New CoordinatePair(FinalRatingStringOut, pvUtilities.GetShiftedCoord(locs_, "CorpFinalRatingStringOut", 10000, 0)))
                .Add("CorpOneYearPDOut", New CoordinatePair(OneYearPDOut, pvUtilities.GetShiftedCoord(locs_, "CorpOneYearPDOut", 10000, 0)))
                .Add("CorpWALPDOut", New CoordinatePair(WALPDOut, pvUtilities.GetShiftedCoord(locs_, "CorpWALPDOut", 10000, 0)))
                .Add("CorpAAARROut", New CoordinatePair(AAARROut, pvUtilities.GetShiftedCoord(locs_, "CorpAAARROut", 10000, 0)))
                .Add("CorpAARROut", New CoordinatePair(AARROut, pvUtilities.GetShiftedCoord(locs_, "CorpAARROut", 10000, 0)))
                .Add("CorpARROut", New CoordinatePair(ARROut, pvUtilities.GetShiftedCoord(locs_, "CorpARROut", 10000, 0)))
                .Add("CorpBBBRROut", New CoordinatePair(BBBRROut, pvUtilities.GetShiftedCoord(locs_, "CorpBBBRROut", 10000, 0)))
                .Add("CorpBBRROut", New CoordinatePair(BBRROut, pvUtilities.GetShiftedCoord(locs_, "CorpBBRROut", 10000, 0)))
                .Add("CorpBRROut", New CoordinatePair(BRROut, pvUtilities.GetShiftedCoord(locs_, "CorpBRROut", 10000, 0)))
                .Add("CorpBaseCaseRROut", New CoordinatePair(BaseCaseRROut, pvUtilities.GetShiftedCoord(locs_, "CorpBaseCaseRROut", 10000, 0)))
                .Add("CorpWeightedAverageMaturityOut", New CoordinatePair(WeightedAverageMaturityOut, pvUtilities.GetShiftedCoord(locs_, "CorpWeightedAverageMaturityOut", 10000, 0)))
                .Add("CorpDPAdustmentOut", New CoordinatePair(DPAdustmentOut, pvUtilities.GetShiftedCoord(locs_, "CorpDPAdustmentOut", 10000, 0)))
                .Add("CorpExpectedLoss", New CoordinatePair(ExpectedLoss, pvUtilities.GetShiftedCoord(locs_, "CorpExpectedLoss", 10000, 0)))
                .Add("CorpOcuSelectionOut", New CoordinatePair(OcuSelectionOut, pvUtilities.GetShiftedCoord(locs_, "CorpOcuSelectionOut", 10000, 0)))
            End With
        End Sub

        ''' <summary>
        ''' The worksheet these coordinates belong to, fixed here rather than read from the
        ''' workbook.
        ''' </summary>
        Public Overrides ReadOnly Property SheetName As String
            Get
                Return "Corporate Portfolio"
            End Get
        End Property

        ''' <summary>
        ''' Shifts of 0, 0 give the named cell itself, unlike the data columns, which start one row
        ''' below their names.
        ''' </summary>
        Public Overrides ReadOnly Property FirstCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpFirstCell", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Must match the name FirstCell and LastCell resolve, because both look up CorpFirstCell
        ''' by this literal.
        ''' </summary>
        Public Overrides ReadOnly Property FirstCellName() As String
            Get
                Return "CorpFirstCell"
            End Get
        End Property

        ''' <summary>
        ''' Reads three named cells from the workbook on every call rather than going through locs_.
        ''' It takes the row from the asset-name cell plus 10000 and the column from the last-column
        ''' cell.
        ''' </summary>
        Public Overrides ReadOnly Property LastCell() As XlCoordinate
            Get
                Dim result As XlCoordinate = Nothing
                Try
                    ' If any of these lookups, or the Range calls below, raises COMException, it
                    ' is caught below and result stays Nothing.
                    Dim firstCellLocation As ExcelLocation = New ExcelLocation(InitialisedLocation.Workbook, "CorpFirstCell")
                    Dim assetNameLocation As ExcelLocation = New ExcelLocation(InitialisedLocation.Workbook, "CorpAssetName")
                    ' Only the column of CorpLastColumn is used; its row plays no part in the
                    ' result.
                    Dim lastColumnLocation As ExcelLocation = New ExcelLocation(InitialisedLocation.Workbook, "CorpLastColumn")
                    With firstCellLocation.Range
                        ' Excel's Range.Offset adds to the first cell's own row and column, so
                        ' CorpFirstCell's position is subtracted. For example, with CorpFirstCell
                        ' at A1, CorpAssetName on row 5 and CorpLastColumn in column 20,
                        ' Offset(10004, 19) gives row 10005, column 20 (T). The 10000 is the same
                        ' shift the constructor uses for the end of each per-asset column.
                        result = New XlCoordinate(pvUtilities.RangeToCoord(.Offset(10000 + assetNameLocation.Range.Row - .Row, lastColumnLocation.Range.Column - .Column)), RelativeTo)
                    End With
                Catch ex As COMException
                    ' A failure is reported only when its TargetSite is get_Range; any other
                    ' COMException is dropped without a report, and in both cases the property
                    ' returns Nothing.
                    If ex.TargetSite.Name = "get_Range" Then pvUtilities.ReportException(ex)
                End Try

                ' Callers get Nothing rather than an exception when the cells could not be
                ' resolved, so they must check for it.
                Return result
            End Get
        End Property

        ''' <summary>
        ''' The first data cell of the asset-id column, the same coordinate AssetId returns. A
        ''' subclass that overrides AssetId does not move this one unless it overrides RefCell too.
        ''' </summary>
        Public Overrides ReadOnly Property RefCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAssetId", 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' Each per-asset column property resolves its name and moves one row down, to the first
        ''' data cell under the named cell. A subclass can override any of them to relocate a
        ''' column, and the constructor picks up the override.
        ''' </summary>
        Protected Overridable ReadOnly Property AssetName() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAssetName", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property AssetId() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAssetId", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property IssuerName() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpIssuerName", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property IssuerId() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpIssuerId", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property MasterNotional() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpMasterNotional", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property CurrentBalDate() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpCurrentBalDate", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property Maturity() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpMaturity", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property FitchRating() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpFitchRating", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property FitchRatingStatus() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpFitchRatingStatus", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property AlternativeRating1() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAlternativeRating1", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property AlternativeRatingStatus1() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAlternativeRatingStatus1", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property AlternativeRating2() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAlternativeRating2", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property AlternativeRatingStatus2() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAlternativeRatingStatus2", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property DPMultiplier() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpDPMultiplier", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property Country() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpCountry", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property Seniority() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpSeniority", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property RRMultiplier() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpRRMultiplier", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property RE() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpRE", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property RT() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpRT", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property IRB() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CORPIRBasis", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property IRF() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CORPIRFloor", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property IRM() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CORPIRMargin", 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' The recoveries hidable region and the CorpAssetSpecificRRStart pair both start here
        ''' unchanged.
        ''' </summary>
        Protected Overridable ReadOnly Property AssetSpecificRRStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAssetSpecificRRStart", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property AssetSpecificRREnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAssetSpecificRREnd", 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' One row down and one column right of CorpAmortisationStart, the first data cell inside
        ''' the named left boundary. For example, a name at row 5, column 30 gives row 6, column 31.
        ''' </summary>
        Protected Overridable ReadOnly Property AmortisationStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAmortisationStart", 1, 1)
            End Get
        End Property

        ''' <summary>
        ''' Mirror of AmortisationStart: one row down and one column left of CorpAmortisationEnd, so
        ''' the named end column itself lies outside.
        ''' </summary>
        Protected Overridable ReadOnly Property AmortisationEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAmortisationEnd", 1, -1)
            End Get
        End Property

        ''' <summary>
        ''' Same column as AmortisationStart but on the named row itself, because the first shift is
        ''' 0. For example, a name at row 5, column 30 gives row 5, column 31.
        ''' </summary>
        Protected Overridable ReadOnly Property AmortisationScheduleStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAmortisationStart", 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' On the named row, one column left of CorpAmortisationEnd, pairing with
        ''' AmortisationScheduleStart.
        ''' </summary>
        Protected Overridable ReadOnly Property AmortisationScheduleEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAmortisationEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property OcuSelection() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpOcuSelection", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property MIR() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpMIR", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property Industry() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpIndustry", 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' The maturity, attachment and detachment properties below are all measured from this same
        ''' name, only with negative row shifts.
        ''' </summary>
        Protected Overridable ReadOnly Property InnerCdoNotionalStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpInnerCdoNotionalStart", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property InnerCdoNotionalEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpInnerCdoNotionalEnd", 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' Three rows above CorpInnerCdoNotionalStart. For example, with the name on row 10,
        ''' maturity is row 7, attachment 8, detachment 9 and notional 11; row 10 itself is returned
        ''' by none of them.
        ''' </summary>
        Protected Overridable ReadOnly Property InnerCdoMaturityStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpInnerCdoNotionalStart", -3, 0)
            End Get
        End Property

        ''' <summary>
        ''' End counterpart of the maturity row, taken from CorpInnerCdoNotionalEnd; it pairs with
        ''' InnerCdoMaturityStart in the CDOTerm entry and the InnerCdos region.
        ''' </summary>
        Protected Overridable ReadOnly Property InnerCdoMaturityEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpInnerCdoNotionalEnd", -3, 0)
            End Get
        End Property

        ''' <summary>
        ''' Two rows above the notional start name, between the maturity and detachment rows.
        ''' </summary>
        Protected Overridable ReadOnly Property InnerCdoAttachmentStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpInnerCdoNotionalStart", -2, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property InnerCdoAttachmentEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpInnerCdoNotionalEnd", -2, 0)
            End Get
        End Property

        ''' <summary>
        ''' One row above the notional start name; CorpInnerProperties ends on the matching
        ''' detachment end cell.
        ''' </summary>
        Protected Overridable ReadOnly Property InnerCdoDetachmentStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpInnerCdoNotionalStart", -1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property InnerCdoDetachmentEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpInnerCdoNotionalEnd", -1, 0)
            End Get
        End Property

        'OUTPUTS
        Protected Overridable ReadOnly Property FinalRatingStringOut() As XlCoordinate
            Get
                ' Outputs follow the same rule as inputs: the first data cell is one row below the
                ' named cell, and the constructor pairs it with the cell 10000 rows below the
                ' name.
                Return pvUtilities.GetShiftedCoord(locs_, "CorpFinalRatingStringOut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property OneYearPDOut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpOneYearPDOut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property WALPDOut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpWALPDOut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property AAARROut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAAARROut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property AARROut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpAARROut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property ARROut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpARROut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property BBBRROut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpBBBRROut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property BBRROut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpBBRROut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property BRROut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpBRROut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property BaseCaseRROut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpBaseCaseRROut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property WeightedAverageMaturityOut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpWeightedAverageMaturityOut", 1, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property DPAdustmentOut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpDPAdustmentOut", 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' Has no Out suffix but sits with the outputs and is paired the same way, under the key
        ''' CorpExpectedLoss.
        ''' </summary>
        Protected Overridable ReadOnly Property ExpectedLoss() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpExpectedLoss", 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' A separate name from the input OcuSelection, so the two columns get separate 10000-row
        ''' pairs and separate keys.
        ''' </summary>
        Protected Overridable ReadOnly Property OcuSelectionOut() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CorpOcuSelectionOut", 1, 0)
            End Get
        End Property
    End Class
End Namespace
