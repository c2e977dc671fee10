' Maps the named cells of the Corporate SME Portfolio worksheet to sheet coordinates for one Excel
' workbook. Each protected property looks up a range name in locs_ through GetShiftedCoord and
' offsets it, mostly one row down to the first data row under that name. The constructor reads
' these properties to fill two inherited tables. hidableRegions_ brackets the amortisation and
' recoveries blocks. shiftedLocs_ pairs each column's first data cell with a point 50000 rows
' further down. LastCell gets its bottom row from Excel using the same 50000-row depth below
' SMEAssetName, so the list's lower edge and the column ranges line up.
Option Explicit On

Imports VBAdaptor.PcmTypes

Imports System.Runtime.InteropServices

Namespace DataModel.Locations

''' <summary>
''' Supplies the sheet name, the list's corner cells and per-column coordinates for the SME
''' portfolio sheet, all derived from the range names held in locs_ or looked up in the workbook.
''' </summary>
Public Class LocationsPortfolioSME
  Inherits LocationsBase

  Sub New(ByVal _el As ExcelLocation)
    ' Base construction must come first because every property read below goes through locs_ via
    ' GetShiftedCoord.
    MyBase.New(_el)

    ' Calculation blocks
    Dim adds, remos As XlCoordinate

    'Corporate SME
    adds = New XlCoordinate(Me.AmortisationStart)
    ' The adjustment is made on a new XlCoordinate built from the property value, and
    ' AmortisationStart is already one column right of SMEAmortisationStart. So with
    ' SMEAmortisationStart in column 20, AmortisationStart is column 21 and the region starts back
    ' at column 20.
    adds.Col -= 1
    remos = New XlCoordinate(Me.AmortisationEnd)
    ' AmortisationEnd sits one column left of SMEAmortisationEnd. With that name in column 30,
    ' AmortisationEnd is column 29 and the region ends at column 30, so both marker columns fall
    ' inside the hidable region.
    remos.Col += 1
    ' Both corners lie one row below the named markers, because the two properties use a row
    ' offset of 1.
    hidableRegions_.Add(HidableRegions.Amortisation, New CoordinatePair(adds, remos))
    adds = New XlCoordinate(Me.AssetSpecificRRcapFlag)
    remos = New XlCoordinate(Me.AssetSpecificRREnd)
    remos.Col += 1
    ' The recoveries region starts exactly at the cap-flag data cell, with no column shift, and
    ' ends one column beyond AssetSpecificRREnd.
    hidableRegions_.Add(HidableRegions.Recoveries, New CoordinatePair(adds, remos))

    ' Most entries pair a column's first data cell with the same column 50000 rows below its range
    ' name. That depth is the same one LastCell adds below SMEAssetName, so changing one without
    ' the other would make the column ranges and the list's bottom disagree.
    With shiftedLocs_

      ' Each key is the same range name its paired property looks up, apart from
      ' SMEAmortisationScheduleStart, which is built from SMEAmortisationStart.
      .Add("SMEAssetName", New CoordinatePair((Me.AssetName), GetShiftedCoord(locs_, "SMEAssetName", 50000, 0)))
      .Add("SMEAssetId", New CoordinatePair((Me.AssetId), GetShiftedCoord(locs_, "SMEAssetId", 50000, 0)))
      .Add("SMEAssetIssuerID", New CoordinatePair((Me.AssetIssuerId), GetShiftedCoord(locs_, "SMEAssetIssuerID", 50000, 0)))
      .Add("SMEMasterNotional", New CoordinatePair((Me.MasterNotional), GetShiftedCoord(locs_, "SMEMasterNotional", 50000, 0)))
      .Add("SMEMaturity", New CoordinatePair((Me.Maturity), GetShiftedCoord(locs_, "SMEMaturity", 50000, 0)))
      .Add("SMEBankIR", New CoordinatePair((Me.BankIR), GetShiftedCoord(locs_, "SMEBankIR", 50000, 0)))
      .Add("SMEDeliquency", New CoordinatePair((Me.SMEDeliquency), GetShiftedCoord(locs_, "SMEDeliquency", 50000, 0)))
      .Add("SMEDPMultiplier", New CoordinatePair((Me.DPMultiplier), GetShiftedCoord(locs_, "SMEDPMultiplier", 50000, 0)))
      .Add("SMELoanAmoMethod", New CoordinatePair((Me.SMELoanAmoMethod), GetShiftedCoord(locs_, "SMELoanAmoMethod", 50000, 0)))
      .Add("SMELoanIR", New CoordinatePair((Me.SMELoanIR), GetShiftedCoord(locs_, "SMELoanIR", 50000, 0)))
      ' The key SMEIRBasis matches the range name SMELoanIRBasis reads, even though the property
      ' carries a Loan prefix.
      .Add("SMEIRBasis", New CoordinatePair((Me.SMELoanIRBasis), GetShiftedCoord(locs_, "SMEIRBasis", 50000, 0)))
      .Add("SMEIRMargin", New CoordinatePair((Me.SMELoanIRMargin), GetShiftedCoord(locs_, "SMEIRMargin", 50000, 0)))

      .Add("SMECurrentBalDate", New CoordinatePair((Me.SMECurrentBalDate), GetShiftedCoord(locs_, "SMECurrentBalDate", 50000, 0)))
      .Add("SMELoanPayFreq", New CoordinatePair((Me.SMELoanPayFreq), GetShiftedCoord(locs_, "SMELoanPayFreq", 50000, 0)))
      .Add("SMEOneYearPD", New CoordinatePair((Me.SMEOneYearPD), GetShiftedCoord(locs_, "SMEOneYearPD", 50000, 0)))
      .Add("SMERRMultiplier", New CoordinatePair((Me.RRMultiplier), GetShiftedCoord(locs_, "SMERRMultiplier", 50000, 0)))

      .Add("SMEAssetSpecificRRCapFlag", New CoordinatePair((Me.AssetSpecificRRcapFlag), GetShiftedCoord(locs_, "SMEAssetSpecificRRCapFlag", 50000, 0)))
      ' This entry spans a horizontal block on the first data row, from AssetSpecificRRStart to
      ' AssetSpecificRREnd, rather than a 50000-row column.
      .Add("SMEAssetSpecificRRStart", New CoordinatePair((Me.AssetSpecificRRStart), Me.AssetSpecificRREnd))

      ' Amortisation data block on the first data row, trimmed one column inside each named
      ' marker.
      .Add("SMEAmortisationStart", New CoordinatePair((Me.AmortisationStart), Me.AmortisationEnd))
      ' Same two markers at row offset 0, on the markers' own row, still one column inside each.
      ' Its key differs from the range name SMEAmortisationStart it is built from.
      .Add("SMEAmortisationScheduleStart", New CoordinatePair((Me.AmortisationScheduleStart), Me.AmortisationScheduleEnd))

      ' Output

      .Add("SMEIndustryOut", New CoordinatePair((Me.IndustryOut), GetShiftedCoord(locs_, "SMEIndustryOut", 50000, 0)))
      ' Output columns follow the same pattern as the inputs: the first data row paired with a
      ' point 50000 rows below the range name.
      .Add("SMEOneYearPDOut", New CoordinatePair((Me.OneYearPDOut), GetShiftedCoord(locs_, "SMEOneYearPDOut", 50000, 0)))
      .Add("SMEWALPDOut", New CoordinatePair((Me.WALPDOut), GetShiftedCoord(locs_, "SMEWALPDOut", 50000, 0)))
      .Add("SMETenYearPDOut", New CoordinatePair((Me.TenYearPDOut), GetShiftedCoord(locs_, "SMETenYearPDOut", 50000, 0)))
      .Add("SMEAAARROut", New CoordinatePair((Me.AAARROut), GetShiftedCoord(locs_, "SMEAAARROut", 50000, 0)))
      .Add("SMEAARROut", New CoordinatePair((Me.AARROut), GetShiftedCoord(locs_, "SMEAARROut", 50000, 0)))
      .Add("SMEARROut", New CoordinatePair((Me.ARROut), GetShiftedCoord(locs_, "SMEARROut", 50000, 0)))
      .Add("SMEBBBRROut", New CoordinatePair((Me.BBBRROut), GetShiftedCoord(locs_, "SMEBBBRROut", 50000, 0)))
      .Add("SMEBBRROut", New CoordinatePair((Me.BBRROut), GetShiftedCoord(locs_, "SMEBBRROut", 50000, 0)))
      .Add("SMEBRROut", New CoordinatePair((Me.BRROut), GetShiftedCoord(locs_, "SMEBRROut", 50000, 0)))
      .Add("SMEBaseCaseRROut", New CoordinatePair((Me.BaseCaseRROut), GetShiftedCoord(locs_, "SMEBaseCaseRROut", 50000, 0)))
      .Add("SMEWeightedAverageMaturityOut", New CoordinatePair((Me.WeightedAverageMaturityOut), GetShiftedCoord(locs_, "SMEWeightedAverageMaturityOut", 50000, 0)))
      .Add("SMEDPAdustmentOut", New CoordinatePair((Me.DPAdustmentOut), GetShiftedCoord(locs_, "SMEDPAdustmentOut", 50000, 0)))
      .Add("SMEExpectedLoss", New CoordinatePair((Me.ExpectedLoss), GetShiftedCoord(locs_, "SMEExpectedLoss", 50000, 0)))
      .Add("SMEOcuSelectionOut", New CoordinatePair((Me.OcuSelectionOut), GetShiftedCoord(locs_, "SMEOcuSelectionOut", 50000, 0)))

      ' Loan+Collateral
      .Add("SMEIssuerName", New CoordinatePair((Me.IssuerName), GetShiftedCoord(locs_, "SMEIssuerName", 50000, 0)))
      .Add("SMEIssuerId", New CoordinatePair((Me.IssuerId), GetShiftedCoord(locs_, "SMEIssuerId", 50000, 0)))
      .Add("SMEOCUSelection", New CoordinatePair((Me.OcuSelection), GetShiftedCoord(locs_, "SMEOCUSelection", 50000, 0)))
      .Add("SMECountry", New CoordinatePair((Me.Country), GetShiftedCoord(locs_, "SMECountry", 50000, 0)))
      .Add("SMEIndustry", New CoordinatePair((Me.Industry), GetShiftedCoord(locs_, "SMEIndustry", 50000, 0)))
      .Add("SMEIssuerSizeGroup", New CoordinatePair((Me.IssuerSize), GetShiftedCoord(locs_, "SMEIssuerSizeGroup", 50000, 0)))

      'Collateral
      .Add("SMECollateralID", New CoordinatePair((Me.CollateralId), GetShiftedCoord(locs_, "SMECollateralID", 50000, 0)))
      .Add("SMECollateralAssetID", New CoordinatePair((Me.CollateralAssetId), GetShiftedCoord(locs_, "SMECollateralAssetID", 50000, 0)))

      'Collateralised
      .Add("SMECollatLocation", New CoordinatePair((Me.CollatLocation), GetShiftedCoord(locs_, "SMECollatLocation", 50000, 0)))
      .Add("SMECollatPriorCharge", New CoordinatePair((Me.CollatPriorCharge), GetShiftedCoord(locs_, "SMECollatPriorCharge", 50000, 0)))
      .Add("SMECollatValue", New CoordinatePair((Me.CollatValue), GetShiftedCoord(locs_, "SMECollatValue", 50000, 0)))
      .Add("SMECollatValDate", New CoordinatePair((Me.CollatValuationDate), GetShiftedCoord(locs_, "SMECollatValDate", 50000, 0)))
      .Add("SMECollatType", New CoordinatePair((Me.CollatType), GetShiftedCoord(locs_, "SMECollatType", 50000, 0)))
      .Add("SMECollatMult", New CoordinatePair((Me.SMECollatMult), GetShiftedCoord(locs_, "SMECollatMult", 50000, 0)))
      .Add("SMECollatMrtgInscription", New CoordinatePair((Me.CollatMrtgInscription), GetShiftedCoord(locs_, "SMECollatMrtgInscription", 50000, 0)))
      .Add("SMECollatMrtgMandate", New CoordinatePair((Me.CollatMrtgMandate), GetShiftedCoord(locs_, "SMECollatMrtgMandate", 50000, 0)))


    End With
  End Sub  ' New

  ''' <summary>
  ''' Fixed worksheet title returned for this set of locations.
  ''' </summary>
  Public Overrides ReadOnly Property SheetName() As String
    Get
      Return "Corporate SME Portfolio"
    End Get
  End Property  'SheetName

  'CorporateSMElistobjectstart
  Public Overrides ReadOnly Property FirstCell() As XlCoordinate
    Get
      ' Unlike the data-column properties, the first cell is taken with no offset, at the named
      ' cell itself.
      Return GetShiftedCoord(locs_, "SMEFirstCell", 0, 0)
    End Get
  End Property  'FirstCell

  Public Overrides ReadOnly Property FirstCellName() As String
    Get
      ' Same range name that FirstCell and LastCell look up, so both must change together.
      Return "SMEFirstCell"
    End Get
  End Property  'FirstCellName

  Public Overrides ReadOnly Property LastCell() As XlCoordinate
    Get
      ' You can think of a list being infinite if it extends "all the way to the bottom"
      ' but terminates because of some null in a cell of constant X somewhere lower down
      ' When you click (from the starting cell) on a last column define
      ' to travel down until you encounter an identically formatted cell
      ' i.e., taking the union of all the filters will buy you the first of these
      ' as long as data is contiguous as expected
      Dim lc As XlCoordinate = Nothing
      ' On a COMException the getter returns Nothing. The exception is passed to ReportException
      ' only when it was raised by the Range getter; otherwise it is not reported.
      Try
        ' These three names are resolved directly in the workbook rather than via locs_. They are
        ' the list's top-left corner, the asset-name cell that fixes the depth, and the cell whose
        ' column marks the list's right edge.
        Dim sfc As New ExcelLocation(InitialisedLocation.Workbook, "SMEFirstCell")
        Dim ssc As New ExcelLocation(InitialisedLocation.Workbook, "SMEAssetName")
        Dim col As New ExcelLocation(InitialisedLocation.Workbook, "SMELastColumn")

        ' Excel's Offset is relative to SMEFirstCell, so its position is subtracted. With
        ' SMEAssetName on row 5 and SMELastColumn in column 40, the result is row 50005, column 40.
        lc = New XlCoordinate(RangeToCoord(sfc.Range.Offset(50000 + ssc.Range.Row - sfc.Range.Row, col.Range.Column - sfc.Range.Column)), RelativeTo)
      Catch e As COMException
        If e.TargetSite.Name = "get_Range" Then
          ReportException(e)
        End If
      End Try
      Return lc
    End Get
  End Property  'LastCell

  Public Overrides ReadOnly Property RefCell() As XlCoordinate
    Get
      ' Reference cell is the first data row of the asset-id column, the same coordinate AssetId
      ' returns.
      Return GetShiftedCoord(locs_, "SMEAssetId", 1, 0)
    End Get
  End Property  'RefCell


  Protected Overridable ReadOnly Property AssetName() As XlCoordinate
    Get
      ' This and the column properties below return the cell one row beneath the named range in
      ' the same column, i.e. the first data row, unless a different offset is shown.
      Return GetShiftedCoord(locs_, "SMEAssetName", 1, 0)
    End Get
  End Property  'AssetName

  Protected Overridable ReadOnly Property AssetId() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEAssetId", 1, 0)
    End Get
  End Property  'AssetId

  Protected Overridable ReadOnly Property AssetIssuerId() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEAssetIssuerID", 1, 0)
    End Get
  End Property  'AssetIssuerID

  Protected Overridable ReadOnly Property CollateralId() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMECollateralID", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property CollateralAssetId() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMECollateralAssetID", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property IssuerName() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEIssuerName", 1, 0)
    End Get
  End Property  'IssuerName

  Protected Overridable ReadOnly Property IssuerId() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEIssuerId", 1, 0)
    End Get
  End Property  'IssuerId

  Protected Overridable ReadOnly Property IssuerGroupID() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEIssuerGroupID", 1, 0)
    End Get
  End Property  'IssuerGroupID

  Protected Overridable ReadOnly Property MasterNotional() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEMasterNotional", 1, 0)
    End Get
  End Property  'MasterNotional
  Protected Overridable ReadOnly Property Maturity() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEMaturity", 1, 0)
    End Get
  End Property  'Maturity

  Protected Overridable ReadOnly Property SMEOneYearPD() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEOneYearPD", 1, 0)
    End Get
  End Property  ' SMEOneYearPD

  Protected Overridable ReadOnly Property BankIR() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEBankIR", 1, 0)
    End Get
  End Property  'BankIR

  Protected Overridable ReadOnly Property SMEDeliquency() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEDeliquency", 1, 0)
    End Get
  End Property  'Deliquency

  Protected Overridable ReadOnly Property DPMultiplier() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEDPMultiplier", 1, 0)
    End Get
  End Property  'DPMultiplier

  Protected Overridable ReadOnly Property SMELoanAmoMethod() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMELoanAmoMethod", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property SMELoanIR() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMELoanIR", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property SMELoanIRBasis() As XlCoordinate
    Get
      ' Reads SMEIRBasis, the same range name used as this column's shiftedLocs_ key.
      Return GetShiftedCoord(locs_, "SMEIRBasis", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property SMELoanIRMargin() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEIRMargin", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property SMECurrentBalDate() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMECurrentBalDate", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property SMELoanPayFreq() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMELoanPayFreq", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property Country() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMECountry", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property RRMultiplier() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMERRMultiplier", 1, 0)
    End Get
  End Property  'RRMultiplier

  Protected Overridable ReadOnly Property AssetSpecificRRcapFlag() As XlCoordinate
    Get
      ' The cap-flag data cell also serves as the left edge of the Recoveries hidable region built
      ' in the constructor.
      Return GetShiftedCoord(locs_, "SMEAssetSpecificRRCapFlag", 1, 0)
    End Get
  End Property  ' Asset Specific RR cap flag

  Protected Overridable ReadOnly Property AssetSpecificRRStart() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEAssetSpecificRRStart", 1, 0)
    End Get
  End Property  ' Asset Specific RR data block start

  Protected Overridable ReadOnly Property AssetSpecificRREnd() As XlCoordinate
    Get
      ' Right edge of the recoveries block; the constructor adds one column to it when building
      ' the hidable region.
      Return GetShiftedCoord(locs_, "SMEAssetSpecificRREnd", 1, 0)
    End Get
  End Property  ' Asset Specific RR end

  Protected Overridable ReadOnly Property AmortisationStart() As XlCoordinate
    Get
      ' One row down and one column right, so the data block starts just inside the
      ' SMEAmortisationStart marker column.
      Return GetShiftedCoord(locs_, "SMEAmortisationStart", 1, 1)
    End Get
  End Property

  Protected Overridable ReadOnly Property AmortisationEnd() As XlCoordinate
    Get
      ' One row down and one column left, so the data block stops just inside the
      ' SMEAmortisationEnd marker column.
      Return GetShiftedCoord(locs_, "SMEAmortisationEnd", 1, -1)
    End Get
  End Property

  Protected Overridable ReadOnly Property AmortisationScheduleStart() As XlCoordinate
    Get
      ' Row offset 0 keeps this on the SMEAmortisationStart range's own row, one column to its
      ' right, whereas AmortisationStart is one row lower.
      Return GetShiftedCoord(locs_, "SMEAmortisationStart", 0, 1)
    End Get
  End Property

  Protected Overridable ReadOnly Property AmortisationScheduleEnd() As XlCoordinate
    Get
      ' Mirror of AmortisationScheduleStart: the SMEAmortisationEnd row itself, one column to the
      ' left.
      Return GetShiftedCoord(locs_, "SMEAmortisationEnd", 0, -1)
    End Get
  End Property

  Protected Overridable ReadOnly Property OcuSelection() As XlCoordinate
    Get
      ' Reads SMEOCUSelection, a different range name from SMEOcuSelectionOut used by
      ' OcuSelectionOut, so the input and output columns resolve independently.
      Return GetShiftedCoord(locs_, "SMEOCUSelection", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property Industry() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEIndustry", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property IssuerSize() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEIssuerSizeGroup", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property IndustryOut() As XlCoordinate
    Get
      ' Like the other output properties, this gives the first data row under the output range
      ' name; the constructor pairs it with its 50000-row end.
      Return GetShiftedCoord(locs_, "SMEIndustryOut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property OneYearPDOut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEOneYearPDOut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property TenYearPDOut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMETenYearPDOut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property WALPDOut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEWALPDOut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property AAARROut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEAAARROut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property AARROut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEAARROut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property ARROut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEARROut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property BBBRROut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEBBBRROut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property BBRROut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEBBRROut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property BRROut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEBRROut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property BaseCaseRROut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEBaseCaseRROut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property WeightedAverageMaturityOut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEWeightedAverageMaturityOut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property DPAdustmentOut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEDPAdustmentOut", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property ExpectedLoss() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEExpectedLoss", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property OcuSelectionOut() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMEOcuSelectionOut", 1, 0)
    End Get
  End Property


  Protected Overridable ReadOnly Property CollatLocation() As XlCoordinate
    Get
      ' Collateral columns resolve the same way, and each is added to shiftedLocs_ under the range
      ' name it looks up here.
      Return GetShiftedCoord(locs_, "SMECollatLocation", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property CollatPriorCharge() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMECollatPriorCharge", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property CollatMrtgInscription() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMECollatMrtgInscription", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property CollatMrtgMandate() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMECollatMrtgMandate", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property CollatValue() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMECollatValue", 1, 0)
    End Get
  End Property

  Protected Overridable ReadOnly Property CollatValuationDate() As XlCoordinate
    Get
      ' The property name differs from its range name, SMECollatValDate, which is also its
      ' shiftedLocs_ key.
      Return GetShiftedCoord(locs_, "SMECollatValDate", 1, 0)
    End Get
  End Property  'CollatValuationDate


  Protected Overridable ReadOnly Property CollatType() As XlCoordinate
    Get
      Return GetShiftedCoord(locs_, "SMECollatType", 1, 0)
    End Get
  End Property
  Protected Overridable ReadOnly Property SMECollatMult() As XlCoordinate
    Get
      ' The constructor's SMECollatMult entry reads this as the start of that column's range.
      Return GetShiftedCoord(locs_, "SMECollatMult", 1, 0)
    End Get
  End Property


End Class  ' LocationsPortfolioSME

End Namespace
