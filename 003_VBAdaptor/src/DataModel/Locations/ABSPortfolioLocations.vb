' Maps the named cells of the "ABS Portfolio" worksheet to sheet coordinates, reading each
' workbook name from locs_ and shifting it with pvUtilities.GetShiftedCoord, mostly one row down
' to reach the first data row. The constructor calls MyBase.New first and then reads these
' properties to fill two inherited tables: hidableRegions_ gets two column blocks that can be
' shown or hidden, and shiftedLocs_ gets a range per field running from the first data row to
' 10000 rows below its named cell. LastCell uses the same 10000-row depth to bound the sheet and
' works with live workbook names rather than locs_. COMException from this import is what LastCell
' catches when a workbook lookup fails.
Imports System.Runtime.InteropServices

Namespace DataModel.Locations
''' <summary>
''' Most field properties are Protected Overridable, so a derived layout can relocate a single field
''' while the constructor still builds the same region and range tables from whatever the overrides
''' return.
''' </summary>
Public Class ABSPortfolioLocations
    Inherits LocationsBase

    ''' <summary>
    ''' Creates the cell locations of the ABS portfolio sheet
    ''' </summary>
    Public Sub New(ByVal _el As ExcelLocation)

        ' The base constructor must run before anything else, because every property read in the
        ' rest of this constructor goes through locs_ and the inherited tables are filled right
        ' after.
        MyBase.New(_el)

        ' Setup regions of sheet which can be shown or hidden
        With hidableRegions_
            ' AmortisationStart is shifted one column right of ABSAmortisationStart, so
            ' subtracting one here puts the region's left edge back on the named column; for
            ' example, a name in column 12 gives AmortisationStart column 13 and a region start of
            ' column 12.
            Dim amortStart As New PcmTypes.XlCoordinate(Me.AmortisationStart)
            With amortStart
                .Col -= 1
            End With
            ' The end side mirrors the start: AmortisationEnd sits one column left of
            ' ABSAmortisationEnd, and adding one moves the region's right edge back onto the named
            ' column.
            Dim amortEnd As New PcmTypes.XlCoordinate(Me.AmortisationEnd)
            With amortEnd
                .Col += 1
            End With
            ' Both corners keep the one-row-down shift from the properties, so the hidable
            ' Amortisation block starts on the first data row and spans the full named columns.
            .Add(HidableRegions.Amortisation, New PcmTypes.CoordinatePair(amortStart, amortEnd))

            ' The Recoveries region keeps its start as given but widens its end by one column, so
            ' it reaches one column past the column of ABSAssetSpecificRREnd, unlike Amortisation,
            ' whose edges land exactly on the named columns.
            Dim recStart As New PcmTypes.XlCoordinate(Me.AssetSpecificRRStart)
            Dim recEnd As New PcmTypes.XlCoordinate(Me.AssetSpecificRREnd)
            With recEnd
                .Col += 1
            End With
            .Add(HidableRegions.Recoveries, New PcmTypes.CoordinatePair(recStart, recEnd))
        End With

        ' Each entry pairs a field's first data row with the cell 10000 rows below its named cell,
        ' and the key equals the workbook name given to GetShiftedCoord; for example, with
        ' ABSAssetName on row 8 the range runs from row 9 to row 10008 in that column.
        With shiftedLocs_
            .Add("ABSAssetName", New PcmTypes.CoordinatePair(AssetName, pvUtilities.GetShiftedCoord(locs_, "ABSAssetName", 10000, 0)))
            .Add("ABSAssetId", New PcmTypes.CoordinatePair(AssetId, pvUtilities.GetShiftedCoord(locs_, "ABSAssetId", 10000, 0)))

            .Add("ABSIssuerName", New PcmTypes.CoordinatePair(IssuerName, pvUtilities.GetShiftedCoord(locs_, "ABSIssuerName", 10000, 0)))
            .Add("ABSIssuerId", New PcmTypes.CoordinatePair(IssuerId, pvUtilities.GetShiftedCoord(locs_, "ABSIssuerId", 10000, 0)))

            .Add("ABSMasterNotional", New PcmTypes.CoordinatePair(MasterNotional, pvUtilities.GetShiftedCoord(locs_, "ABSMasterNotional", 10000, 0)))

            .Add("ABSCurrentBalDate", New PcmTypes.CoordinatePair(CurrentBalDate, pvUtilities.GetShiftedCoord(locs_, "ABSCurrentBalDate", 10000, 0)))
            .Add("ABSMaturity", New PcmTypes.CoordinatePair(Maturity, pvUtilities.GetShiftedCoord(locs_, "ABSMaturity", 10000, 0)))

            .Add("ABSFitchRating", New PcmTypes.CoordinatePair(FitchRating, pvUtilities.GetShiftedCoord(locs_, "ABSFitchRating", 10000, 0)))
            .Add("ABSFitchRatingStatus", New PcmTypes.CoordinatePair(FitchRatingStatus, pvUtilities.GetShiftedCoord(locs_, "ABSFitchRatingStatus", 10000, 0)))

            .Add("ABSAlternativeRating1", New PcmTypes.CoordinatePair(AlternativeRating1, pvUtilities.GetShiftedCoord(locs_, "ABSAlternativeRating1", 10000, 0)))
            .Add("ABSAlternativeRatingStatus1", New PcmTypes.CoordinatePair(AlternativeRatingStatus1, pvUtilities.GetShiftedCoord(locs_, "ABSAlternativeRatingStatus1", 10000, 0)))

            .Add("ABSAlternativeRating2", New PcmTypes.CoordinatePair(AlternativeRating2, pvUtilities.GetShiftedCoord(locs_, "ABSAlternativeRating2", 10000, 0)))
            .Add("ABSAlternativeRatingStatus2", New PcmTypes.CoordinatePair(AlternativeRatingStatus2, pvUtilities.GetShiftedCoord(locs_, "ABSAlternativeRatingStatus2", 10000, 0)))

            .Add("ABSDPMultiplier", New PcmTypes.CoordinatePair(DPMultiplier, pvUtilities.GetShiftedCoord(locs_, "ABSDPMultiplier", 10000, 0)))

            .Add("ABSCountry", New PcmTypes.CoordinatePair(Country, pvUtilities.GetShiftedCoord(locs_, "ABSCountry", 10000, 0)))
            .Add("ABSSeniority", New PcmTypes.CoordinatePair(Seniority, pvUtilities.GetShiftedCoord(locs_, "ABSSeniority", 10000, 0)))
            .Add("ABSRRMultiplier", New PcmTypes.CoordinatePair(RRMultiplier, pvUtilities.GetShiftedCoord(locs_, "ABSRRMultiplier", 10000, 0)))

            ' These two entries break the pattern: instead of running down one column, they span
            ' from the block's first to its last cell on the first data row, and the amortisation
            ' pair keeps the inward-shifted columns rather than the named ones.
            .Add("ABSAssetSpecificRRStart", New PcmTypes.CoordinatePair(AssetSpecificRRStart, AssetSpecificRREnd))
            .Add("ABSAmortisationStart", New PcmTypes.CoordinatePair(AmortisationStart, AmortisationEnd))

            .Add("ABSSubSector", New PcmTypes.CoordinatePair(SubSector, pvUtilities.GetShiftedCoord(locs_, "ABSSubSector", 10000, 0)))
            .Add("ABSVintage", New PcmTypes.CoordinatePair(VintageYear, pvUtilities.GetShiftedCoord(locs_, "ABSVintage", 10000, 0)))
            .Add("ABSStatic", New PcmTypes.CoordinatePair(StaticPortfolioSelect, pvUtilities.GetShiftedCoord(locs_, "ABSStatic", 10000, 0)))
            .Add("ABSZeroRRRating", New PcmTypes.CoordinatePair(ZeroRRRating, pvUtilities.GetShiftedCoord(locs_, "ABSZeroRRRating", 10000, 0)))
            ' TrancheSize is the only public field property, but it enters the table exactly like
            ' the protected ones.
            .Add("ABSTrancheSize", New PcmTypes.CoordinatePair(TrancheSize, pvUtilities.GetShiftedCoord(locs_, "ABSTrancheSize", 10000, 0)))

            .Add("ABSFinalRatingStringOut", New PcmTypes.CoordinatePair(FinalRatingStringOut, pvUtilities.GetShiftedCoord(locs_, "ABSFinalRatingStringOut", 10000, 0)))

            ' From here the entries repeat the same first-row-to-10000-rows-down pattern for the
            ' names ending in Out and for ABSExpectedLoss; only the workbook names differ.
            .Add("ABSOneYearPDOut", New PcmTypes.CoordinatePair(OneYearPDOut, pvUtilities.GetShiftedCoord(locs_, "ABSOneYearPDOut", 10000, 0)))
            .Add("ABSWALPDOut", New PcmTypes.CoordinatePair(WALPDOut, pvUtilities.GetShiftedCoord(locs_, "ABSWALPDOut", 10000, 0)))
            .Add("ABSZeroRRRatingOut", New PcmTypes.CoordinatePair(ZeroRRRatingOut, pvUtilities.GetShiftedCoord(locs_, "ABSZeroRRRatingOut", 10000, 0)))
            .Add("ABSAAARROut", New PcmTypes.CoordinatePair(AAARROut, pvUtilities.GetShiftedCoord(locs_, "ABSAAARROut", 10000, 0)))
            .Add("ABSAARROut", New PcmTypes.CoordinatePair(AARROut, pvUtilities.GetShiftedCoord(locs_, "ABSAARROut", 10000, 0)))
            .Add("ABSARROut", New PcmTypes.CoordinatePair(ARROut, pvUtilities.GetShiftedCoord(locs_, "ABSARROut", 10000, 0)))
            .Add("ABSBBBRROut", New PcmTypes.CoordinatePair(BBBRROut, pvUtilities.GetShiftedCoord(locs_, "ABSBBBRROut", 10000, 0)))
            .Add("ABSBBRROut", New PcmTypes.CoordinatePair(BBRROut, pvUtilities.GetShiftedCoord(locs_, "ABSBBRROut", 10000, 0)))
            .Add("ABSBRROut", New PcmTypes.CoordinatePair(BRROut, pvUtilities.GetShiftedCoord(locs_, "ABSBRROut", 10000, 0)))
            .Add("ABSBaseCaseRROut", New PcmTypes.CoordinatePair(BaseCaseRROut, pvUtilities.GetShiftedCoord(locs_, "ABSBaseCaseRROut", 10000, 0)))
            .Add("ABSWeightedAverageMaturityOut", New PcmTypes.CoordinatePair(WeightedAverageMaturityOut, pvUtilities.GetShiftedCoord(locs_, "ABSWeightedAverageMaturityOut", 10000, 0)))
            .Add("ABSDPAdustmentOut", New PcmTypes.CoordinatePair(DPAdustmentOut, pvUtilities.GetShiftedCoord(locs_, "ABSDPAdustmentOut", 10000, 0)))
            .Add("ABSExpectedLoss", New PcmTypes.CoordinatePair(ExpectedLoss, pvUtilities.GetShiftedCoord(locs_, "ABSExpectedLoss", 10000, 0)))

            .Add("ABSOcuSelectionOut", New PcmTypes.CoordinatePair(OcuSelectionOut, pvUtilities.GetShiftedCoord(locs_, "ABSOcuSelectionOut", 10000, 0)))
        End With
    End Sub

    Public Overrides ReadOnly Property SheetName() As String
        Get
            ' Fixed worksheet name returned through the LocationsBase override; unlike the other
            ' members, it is a literal and not read from locs_.
            Return "ABS Portfolio"
        End Get
    End Property

    Public Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
        Get
            ' Zero shifts return the ABSFirstCell named cell itself, the top-left anchor that
            ' LastCell also measures its offset from.
            Return pvUtilities.GetShiftedCoord(locs_, "ABSFirstCell", 0, 0)
        End Get
    End Property

    Public Overrides ReadOnly Property FirstCellName() As String
        Get
            ' Must stay equal to the name used in FirstCell and LastCell, since all three refer to
            ' the same workbook name.
            Return "ABSFirstCell"
        End Get
    End Property

    Public Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
        Get
            ' Stays Nothing when a COM lookup below fails, so callers receive Nothing instead of
            ' an exception and must allow for it.
            Dim retVal As PcmTypes.XlCoordinate = Nothing
            Try
                ' New ExcelLocation objects are built from the workbook of InitialisedLocation on
                ' each call, rather than reading locs_ as the other properties do.
                Dim isLoc As New ExcelLocation(Me.InitialisedLocation.Workbook, "ABSFirstCell")
                Dim namePortLoc As New ExcelLocation(Me.InitialisedLocation.Workbook, "ABSAssetName")
                Dim lastColLoc As New ExcelLocation(Me.InitialisedLocation.Workbook, "ABSLastColumn")

                ' Same 10000-row depth as the ends of the shiftedLocs_ ranges, so for fields whose
                ' named cell is on the ABSAssetName row, the sheet's last row lines up with the
                ' bottom of their ranges.
                Dim dynamicRows As Integer = 10000
                Dim lastRow As Integer = dynamicRows + namePortLoc.Range.Row

                With isLoc.Range
                    ' Offset is relative to ABSFirstCell. For example, with ABSFirstCell at row 5,
                    ' column 2, ABSAssetName at row 8 and ABSLastColumn at column 30, this is
                    ' Offset(10003, 28), which gives row 10008, column 30.
                    retVal = New PcmTypes.XlCoordinate(pvUtilities.RangeToCoord(.Offset(lastRow - .Row, lastColLoc.Range.Column - .Column)), Me.RelativeTo)
                End With
            Catch ex As COMException
                'An exception occurred, this probably means that the dynamic worksheet is no longer valid (user deleted a row or something).
                If ex.TargetSite.Name = "get_Range" Then
                    ' Only failures raised from get_Range reach ReportException; any other
                    ' COMException is swallowed without a report, and the property still returns
                    ' Nothing.
                    pvUtilities.ReportException(ex)
                End If
            End Try
            ' Reached both on success and after a caught COMException, so the result is either the
            ' computed corner or Nothing.
            Return retVal
        End Get
    End Property

    Public Overrides ReadOnly Property RefCell() As PcmTypes.XlCoordinate
        Get
            ' Gives the same cell as AssetId, the first data row under ABSAssetId, so both move
            ' together if that name is moved.
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAssetId", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' Each field property returns the cell one row under its named cell, the first data row, with
    ''' the column unchanged unless a property notes otherwise.
    ''' </summary>
    Protected Overridable ReadOnly Property AssetName() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAssetName", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AssetId() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAssetId", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property IssuerName() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSIssuerName", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property IssuerId() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSIssuerId", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property MasterNotional() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSMasterNotional", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property CurrentBalDate() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSCurrentBalDate", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property Maturity() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSMaturity", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' The rating and rating-status properties below each read their own workbook name, so moving
    ''' one of those columns needs no code change.
    ''' </summary>
    Protected Overridable ReadOnly Property FitchRating() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSFitchRating", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property FitchRatingStatus() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSFitchRatingStatus", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AlternativeRating1() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAlternativeRating1", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AlternativeRatingStatus1() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAlternativeRatingStatus1", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AlternativeRating2() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAlternativeRating2", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AlternativeRatingStatus2() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAlternativeRatingStatus2", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property DPMultiplier() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSDPMultiplier", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property Country() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSCountry", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property Seniority() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSSeniority", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property RRMultiplier() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSRRMultiplier", 1, 0)
        End Get
    End Property


    ''' <summary>
    ''' Start and end of the block registered as the Recoveries region, both on the first data row;
    ''' the constructor uses them unchanged as the ABSAssetSpecificRRStart range and widens the end
    ''' only for the hidable region.
    ''' </summary>
    Protected Overridable ReadOnly Property AssetSpecificRRStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAssetSpecificRRStart", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' No shiftedLocs_ key of its own; this cell is used only as the end of the
    ''' ABSAssetSpecificRRStart range and as the corner of the Recoveries region.
    ''' </summary>
    Protected Overridable ReadOnly Property AssetSpecificRREnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAssetSpecificRREnd", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' Shifted one row down and one column right, so it lies just inside the named column; the
    ''' constructor undoes the column shift for the hidable region but keeps it in the shiftedLocs_
    ''' pair.
    ''' </summary>
    Protected Overridable ReadOnly Property AmortisationStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAmortisationStart", 1, 1)
        End Get
    End Property

    ''' <summary>
    ''' Shifted one row down and one column left, the mirror of AmortisationStart, so the pair
    ''' covers the columns strictly between the two named cells.
    ''' </summary>
    Protected Overridable ReadOnly Property AmortisationEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAmortisationEnd", 1, -1)
        End Get
    End Property

    ''' <summary>
    ''' Same inward columns as AmortisationStart and AmortisationEnd, but on the named row itself
    ''' rather than the row below it.
    ''' </summary>
    Protected Overridable ReadOnly Property AmortisationScheduleStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAmortisationStart", 0, 1)
        End Get
    End Property

    Protected Overridable ReadOnly Property AmortisationScheduleEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAmortisationEnd", 0, -1)
        End Get
    End Property

    Protected Overridable ReadOnly Property SubSector() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSSubSector", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property VintageYear() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSVintage", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property StaticPortfolioSelect() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSStatic", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property ZeroRRRating() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSZeroRRRating", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' Unlike its neighbours, this is Public and not Overridable, so outside code can read it but a
    ''' derived layout cannot relocate it.
    ''' </summary>
    Public ReadOnly Property TrancheSize() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSTrancheSize", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' The properties ending in Out follow the same one-row-down rule, and each is paired with its
    ''' own 10000-row range in the constructor.
    ''' </summary>
    Protected Overridable ReadOnly Property FinalRatingStringOut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSFinalRatingStringOut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property OneYearPDOut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSOneYearPDOut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property WALPDOut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSWALPDOut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property ZeroRRRatingOut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSZeroRRRatingOut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AAARROut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAAARROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AARROut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSAARROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property ARROut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSARROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property BBBRROut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSBBBRROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property BBRROut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSBBRROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property BRROut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSBRROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property BaseCaseRROut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSBaseCaseRROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property WeightedAverageMaturityOut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSWeightedAverageMaturityOut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property DPAdustmentOut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSDPAdustmentOut", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' ExpectedLoss has no Out suffix but follows the same one-row-down rule and has its own
    ''' shiftedLocs_ entry keyed ABSExpectedLoss.
    ''' </summary>
    Protected Overridable ReadOnly Property ExpectedLoss() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSExpectedLoss", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' Pairs with the ABSOcuSelectionOut entry, the last one added in the constructor, which
    ''' extends it to 10000 rows below the named cell.
    ''' </summary>
    Protected Overridable ReadOnly Property OcuSelectionOut() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSOcuSelectionOut", 1, 0)
        End Get
    End Property
End Class
End Namespace
