' Maps the "PF Portfolio" worksheet's named cells to coordinates for a per-asset table. Each
' column's position comes from a workbook name resolved through locs_ and
' pvUtilities.GetShiftedCoord. Most columns use a shift of one row, so they point at the first
' data row under the named header. The constructor combines those properties into two hidable
' regions and into shiftedLocs_, which pairs each column's first data row with a cell 20000 rows
' further down. LastCell reads the workbook directly to find the table's bottom-right corner.
Imports System.Runtime.InteropServices
Imports VBAdaptor.PcmTypes
Imports Excel = Microsoft.Office.Interop.Excel

Namespace DataModel.Locations
''' <summary>
''' All column properties are Protected Overridable, so a subclass can move any column and the
''' constructor picks up the moved position.
''' </summary>
Public Class LocationsPortfolioPF
    Inherits LocationsBase

    ''' <summary>
    ''' MyBase.New must run first because every property used below reads locs_. Any subclass
    ''' override of these properties is called here, before the subclass's own constructor body has
    ''' run.
    ''' </summary>
    Public Sub New(ByVal _el As ExcelLocation)
        MyBase.New(_el)

        ' AmortisationStart is shifted one column right of its name. Subtracting one puts the
        ' region's start back on the named column. For example, a name in column 10 gives
        ' AmortisationStart at column 11 and amStart at column 10.
        Dim amStart As New XlCoordinate(AmortisationStart)
        amStart.Col -= 1
        ' AmortisationEnd is shifted one column left, so adding one restores the named end column.
        ' The hidable region then spans the named start column through the named end column
        ' inclusive.
        Dim amEnd As New XlCoordinate(AmortisationEnd)
        amEnd.Col += 1
        hidableRegions_.Add(HidableRegions.Amortisation, New CoordinatePair(amStart, amEnd))

        ' The recoveries region starts exactly at AssetSpecificRRStart with no column correction.
        ' Only its end is widened by one column.
        Dim recoveriesStart As New XlCoordinate(AssetSpecificRRStart)
        Dim recoveriesEnd As New XlCoordinate(AssetSpecificRREnd)
        recoveriesEnd.Col += 1
        hidableRegions_.Add(HidableRegions.Recoveries, New CoordinatePair(recoveriesStart, recoveriesEnd))


        ' shl refers to the same dictionary object as shiftedLocs_, so each Add below fills the
        ' base class's collection. Dictionary.Add throws on a repeated key, so every key here must
        ' be distinct.
        Dim shl As Dictionary(Of String, CoordinatePair) = shiftedLocs_
        ' Each pair runs from the column's first data row to the named cell shifted 20000 rows.
        ' This is the same 20000-row depth that LastCell adds, so every column block ends on the
        ' table's last row.
        shl.Add("PFAssetName", New CoordinatePair(AssetName, pvUtilities.GetShiftedCoord(locs_, "PFAssetName", 20000, 0)))
        shl.Add("PFAssetId", New CoordinatePair(AssetId, pvUtilities.GetShiftedCoord(locs_, "PFAssetId", 20000, 0)))
        shl.Add("PFAssetIssuerID", New CoordinatePair(AssetIssuerId, pvUtilities.GetShiftedCoord(locs_, "PFAssetIssuerID", 20000, 0)))
        shl.Add("PFMasterNotional", New CoordinatePair(MasterNotional, pvUtilities.GetShiftedCoord(locs_, "PFMasterNotional", 20000, 0)))
        shl.Add("PFCurrentBalDate", New CoordinatePair(CurrentBalDate, pvUtilities.GetShiftedCoord(locs_, "PFCurrentBalDate", 20000, 0)))
        shl.Add("PFMaturity", New CoordinatePair(Maturity, pvUtilities.GetShiftedCoord(locs_, "PFMaturity", 20000, 0)))
        shl.Add("PFFitchRating", New CoordinatePair(FitchRating, pvUtilities.GetShiftedCoord(locs_, "PFFitchRating", 20000, 0)))
        shl.Add("PFFitchRatingStatus", New CoordinatePair(FitchRatingStatus, pvUtilities.GetShiftedCoord(locs_, "PFFitchRatingStatus", 20000, 0)))
        shl.Add("PFAlternativeRating1", New CoordinatePair(AlternativeRating1, pvUtilities.GetShiftedCoord(locs_, "PFAlternativeRating1", 20000, 0)))
        shl.Add("PFAlternativeRatingStatus1", New CoordinatePair(AlternativeRatingStatus1, pvUtilities.GetShiftedCoord(locs_, "PFAlternativeRatingStatus1", 20000, 0)))
        shl.Add("PFAlternativeRating2", New CoordinatePair(AlternativeRating2, pvUtilities.GetShiftedCoord(locs_, "PFAlternativeRating2", 20000, 0)))
        shl.Add("PFAlternativeRatingStatus2", New CoordinatePair(AlternativeRatingStatus2, pvUtilities.GetShiftedCoord(locs_, "PFAlternativeRatingStatus2", 20000, 0)))
        shl.Add("PFDPMultiplier", New CoordinatePair(DPMultiplier, pvUtilities.GetShiftedCoord(locs_, "PFDPMultiplier", 20000, 0)))
        shl.Add("PFSeniority", New CoordinatePair(Seniority, pvUtilities.GetShiftedCoord(locs_, "PFSeniority", 20000, 0)))
        shl.Add("PFRRMultiplier", New CoordinatePair(RRMultiplier, pvUtilities.GetShiftedCoord(locs_, "PFRRMultiplier", 20000, 0)))
        shl.Add("PFEASD", New CoordinatePair(Easd, pvUtilities.GetShiftedCoord(locs_, "PFEASD", 20000, 0)))
        ' This pair and the amortisation pair are column ranges, not single columns. Each is
        ' bounded by its start and end properties rather than by a 20000-row shift.
        shl.Add("PFAssetSpecificRRStart", New CoordinatePair(AssetSpecificRRStart, AssetSpecificRREnd))
        ' The key names the start property, but the pair ends at AmortisationEnd. Both coordinates
        ' are on the first data row and are shifted inward by one column at each side.
        shl.Add("PFAmortisationStart", New CoordinatePair(AmortisationStart, AmortisationEnd))
        shl.Add("PFIssuerName", New CoordinatePair(IssuerName, pvUtilities.GetShiftedCoord(locs_, "PFIssuerName", 20000, 0)))
        shl.Add("PFIssuerId", New CoordinatePair(IssuerId, pvUtilities.GetShiftedCoord(locs_, "PFIssuerId", 20000, 0)))
        shl.Add("PFIssuerType", New CoordinatePair(IssuerType, pvUtilities.GetShiftedCoord(locs_, "PFIssuerType", 20000, 0)))
        shl.Add("PFOcuSelection", New CoordinatePair(OcuSelection, pvUtilities.GetShiftedCoord(locs_, "PFOcuSelection", 20000, 0)))
        shl.Add("PFRegionLocal", New CoordinatePair(RegionLocal, pvUtilities.GetShiftedCoord(locs_, "PFRegionLocal", 20000, 0)))
        shl.Add("PFSovName", New CoordinatePair(SovName, pvUtilities.GetShiftedCoord(locs_, "PFSovName", 20000, 0)))
        shl.Add("PFSovFRat", New CoordinatePair(SovFRat, pvUtilities.GetShiftedCoord(locs_, "PFSovFRat", 20000, 0)))
        shl.Add("PFSovFRatStatus", New CoordinatePair(SovFRatStatus, pvUtilities.GetShiftedCoord(locs_, "PFSovFRatStatus", 20000, 0)))
        shl.Add("PFFinalRatingStringOut", New CoordinatePair(FinalRatingStringOut, pvUtilities.GetShiftedCoord(locs_, "PFFinalRatingStringOut", 20000, 0)))
        shl.Add("PFOneYearPDOut", New CoordinatePair(OneYearPDOut, pvUtilities.GetShiftedCoord(locs_, "PFOneYearPDOut", 20000, 0)))
        shl.Add("PFWALPDOut", New CoordinatePair(WALPDOut, pvUtilities.GetShiftedCoord(locs_, "PFWALPDOut", 20000, 0)))
        shl.Add("PFAAARROut", New CoordinatePair(AAARROut, pvUtilities.GetShiftedCoord(locs_, "PFAAARROut", 20000, 0)))
        shl.Add("PFAARROut", New CoordinatePair(AARROut, pvUtilities.GetShiftedCoord(locs_, "PFAARROut", 20000, 0)))
        shl.Add("PFARROut", New CoordinatePair(ARROut, pvUtilities.GetShiftedCoord(locs_, "PFARROut", 20000, 0)))
        shl.Add("PFBBBRROut", New CoordinatePair(BBBRROut, pvUtilities.GetShiftedCoord(locs_, "PFBBBRROut", 20000, 0)))
        shl.Add("PFBBRROut", New CoordinatePair(BBRROut, pvUtilities.GetShiftedCoord(locs_, "PFBBRROut", 20000, 0)))
        shl.Add("PFBRROut", New CoordinatePair(BRROut, pvUtilities.GetShiftedCoord(locs_, "PFBRROut", 20000, 0)))
        shl.Add("PFBaseCaseRROut", New CoordinatePair(BaseCaseRROut, pvUtilities.GetShiftedCoord(locs_, "PFBaseCaseRROut", 20000, 0)))
        shl.Add("PFWeightedAverageMaturityOut", New CoordinatePair(WeightedAverageMaturityOut, pvUtilities.GetShiftedCoord(locs_, "PFWeightedAverageMaturityOut", 20000, 0)))
        shl.Add("PFDPAdustmentOut", New CoordinatePair(DPAdustmentOut, pvUtilities.GetShiftedCoord(locs_, "PFDPAdustmentOut", 20000, 0)))
        shl.Add("PFExpectedLoss", New CoordinatePair(ExpectedLoss, pvUtilities.GetShiftedCoord(locs_, "PFExpectedLoss", 20000, 0)))
        shl.Add("PFOcuSelectionOut", New CoordinatePair(OcuSelectionOut, pvUtilities.GetShiftedCoord(locs_, "PFOcuSelectionOut", 20000, 0)))
    End Sub

    ''' <summary>
    ''' The sheet name is fixed, so every workbook handled by this class must contain a sheet with
    ''' exactly this name.
    ''' </summary>
    Public Overrides ReadOnly Property SheetName As String
        Get
            Return "PF Portfolio"
        End Get
    End Property
 
    ''' <summary>
    ''' Shift (0, 0) returns the PFFirstCell name's own position, not a row beneath it.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCell() As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFFirstCell", 0, 0)
        End Get
    End Property

    Public Overrides ReadOnly Property FirstCellName() As String
        Get
            Return "PFFirstCell"
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other properties, this one reads three names live from
    ''' InitialisedLocation.Workbook. Its result therefore follows where those names currently sit
    ''' in the workbook.
    ''' </summary>
    Public Overrides ReadOnly Property LastCell() As XlCoordinate
        Get
            ' Stays Nothing when a COM call fails, so callers must handle a missing last cell.
            Dim result As XlCoordinate = Nothing

            Try
                ' Any of these three names can be missing from the workbook, which raises a
                ' COMException. That exception is handled by the Catch below.
                Dim firstCellLocation As New ExcelLocation(InitialisedLocation.Workbook, "PFFirstCell")
                Dim assetNameLocation As New ExcelLocation(InitialisedLocation.Workbook, "PFAssetName")
                Dim lastColumn As New ExcelLocation(InitialisedLocation.Workbook, "PFLastColumn")

                With firstCellLocation
                    ' Offset is relative to PFFirstCell, so its own position is subtracted. For
                    ' example, PFFirstCell at A1, PFAssetName on row 5 and PFLastColumn in column
                    ' 40 give Offset(20004, 39), which is row 20005, column 40.
                    Dim temp As Excel.Range = .Range.Offset(20000 + assetNameLocation.Range.Row - .Range.Row, lastColumn.Range.Column - .Range.Column)
                    ' The range is converted back into a coordinate relative to RelativeTo, which
                    ' makes it comparable with the coordinates from GetShiftedCoord.
                    result = New XlCoordinate(pvUtilities.RangeToCoord(temp), RelativeTo)
                End With
            Catch ex As COMException
                ' Only failures raised from get_Range are reported. A COMException from any other
                ' member is absorbed silently, and the property still returns Nothing.
                If (ex.TargetSite.Name = "get_Range") Then pvUtilities.ReportException(ex)
            End Try

            Return result
        End Get
    End Property

    ''' <summary>
    ''' RefCell is the same cell as AssetId: the first data row under the PFAssetId header.
    ''' </summary>
    Public Overrides ReadOnly Property RefCell As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFAssetId", 1, 0)
        End Get
    End Property

    'Asset
    Protected Overridable ReadOnly Property AssetName As XlCoordinate
        Get
            ' Shift (1, 0) selects the first data row below the named header in the same column.
            ' Every single-column property in this class follows this pattern except FirstCell and
            ' the amortisation ones.
            Return pvUtilities.GetShiftedCoord(locs_, "PFAssetName", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AssetId As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFAssetId", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AssetIssuerId As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFAssetIssuerID", 1, 0)
        End Get
    End Property

    'Issuer
    Protected Overridable ReadOnly Property IssuerName As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFIssuerName", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property IssuerId As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFIssuerId", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property IssuerType As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFIssuerType", 1, 0)
        End Get
    End Property

    'Variable By Asset
    Protected Overridable ReadOnly Property MasterNotional As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFMasterNotional", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property CurrentBalDate As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFCurrentBalDate", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property Maturity As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFMaturity", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property FitchRating As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFFitchRating", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property FitchRatingStatus As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFFitchRatingStatus", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AlternativeRating1 As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFAlternativeRating1", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AlternativeRatingStatus1 As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFAlternativeRatingStatus1", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AlternativeRating2 As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFAlternativeRating2", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AlternativeRatingStatus2 As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFAlternativeRatingStatus2", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property DPMultiplier As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFDPMultiplier", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property RegionLocal As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFRegionLocal", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property Seniority As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFSeniority", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property RRMultiplier As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFRRMultiplier", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property Easd As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFEASD", 1, 0)
        End Get
    End Property

    'Variable By Asset-Liability
    Protected Overridable ReadOnly Property AssetSpecificRRStart As XlCoordinate
        Get
            ' Together with AssetSpecificRREnd, this bounds a block of columns rather than a
            ' single column. Both sit on the first data row.
            Return pvUtilities.GetShiftedCoord(locs_, "PFAssetSpecificRRStart", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AssetSpecificRREnd As XlCoordinate
        Get
            ' The constructor widens this end by one column when it builds the Recoveries hidable
            ' region.
            Return pvUtilities.GetShiftedCoord(locs_, "PFAssetSpecificRREnd", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AmortisationStart As XlCoordinate
        Get
            ' Shift (1, 1) gives the first data row, one column right of the PFAmortisationStart
            ' name. For example, a name at row 5, column 10 gives row 6, column 11.
            Return pvUtilities.GetShiftedCoord(locs_, "PFAmortisationStart", 1, 1)
        End Get
    End Property

    Protected Overridable ReadOnly Property AmortisationEnd As XlCoordinate
        Get
            ' Shift (1, -1) gives the first data row, one column left of PFAmortisationEnd. The
            ' amortisation data therefore lies strictly between the two named columns.
            Return pvUtilities.GetShiftedCoord(locs_, "PFAmortisationEnd", 1, -1)
        End Get
    End Property

    Protected Overridable ReadOnly Property AmortisationScheduleStart As XlCoordinate
        Get
            ' Uses the same names as AmortisationStart but with a row shift of 0, so it stays on
            ' the named row. With the name at row 5, column 10, this gives row 5, column 11.
            Return pvUtilities.GetShiftedCoord(locs_, "PFAmortisationStart", 0, 1)
        End Get
    End Property

    Protected Overridable ReadOnly Property AmortisationScheduleEnd As XlCoordinate
        Get
            ' This is the named-row counterpart of AmortisationEnd: same column shift of -1, but
            ' no row shift.
            Return pvUtilities.GetShiftedCoord(locs_, "PFAmortisationEnd", 0, -1)
        End Get
    End Property

    'Outputs
    Protected Overridable ReadOnly Property OcuSelection As XlCoordinate
        Get
            ' This input column and OcuSelectionOut below are separate names and separate keys in
            ' shiftedLocs_.
            Return pvUtilities.GetShiftedCoord(locs_, "PFOcuSelection", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property FinalRatingStringOut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFFinalRatingStringOut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property OneYearPDOut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFOneYearPDOut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property WALPDOut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFWALPDOut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AAARROut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFAAARROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property AARROut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFAARROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property ARROut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFARROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property BBBRROut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFBBBRROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property BBRROut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFBBRROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property BRROut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFBRROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property BaseCaseRROut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFBaseCaseRROut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property WeightedAverageMaturityOut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFWeightedAverageMaturityOut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property DPAdustmentOut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFDPAdustmentOut", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property ExpectedLoss As XlCoordinate
        Get
            ' The name lacks the "Out" suffix, but this property is placed with the outputs and
            ' gets its own 20000-row pair in the constructor.
            Return pvUtilities.GetShiftedCoord(locs_, "PFExpectedLoss", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property OcuSelectionOut As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFOcuSelectionOut", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' Like the output properties above, the sovereign columns use shift (1, 0). The constructor
    ''' registers them in shiftedLocs_ before the output keys.
    ''' </summary>
    Protected Overridable ReadOnly Property SovName As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFSovName", 1, 0)
        End Get
    End Property

    Protected Overridable ReadOnly Property SovFRat As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFSovFRat", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' This is the last column added to shiftedLocs_ that depends on a property declared in this
    ''' class. Renaming its workbook name requires changing both this string and the matching key
    ''' string in the constructor.
    ''' </summary>
    Protected Overridable ReadOnly Property SovFRatStatus As XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "PFSovFRatStatus", 1, 0)
        End Get
    End Property
End Class
End Namespace
