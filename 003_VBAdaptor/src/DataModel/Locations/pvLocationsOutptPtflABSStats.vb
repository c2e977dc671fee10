' Maps the named cells of the "ABS Stats" sheet to worksheet coordinates. Each protected property
' looks up one name in locs_ through pvUtilities.GetShiftedCoord with a fixed pair of offsets. The
' constructor then joins these into start/end CoordinatePair entries in shiftedLocs_, each keyed
' by the name of its start cell. Because the constructor calls the getters, locs_ must already
' hold every name when MyBase.New returns. The pairs are built once, from locs_ as it stands at
' that moment. FirstCell, LastCell, RefCell, FirstCellName and SheetName are the overrides
' LocationsBase expects.
Namespace DataModel.Locations
''' <summary>
''' Layout for the ABS portfolio statistics sheet. Most keys in shiftedLocs_ share their name with
''' the getter that supplies the pair's start coordinate.
''' </summary>
Public Class pvLocationsOutptPtflABSStats
    Inherits LocationsBase
    Public Sub New(ByVal _el As ExcelLocation)
        ' Must run before the Add calls, because every getter they use reads locs_, and the pairs
        ' are built from whatever the base constructor leaves there.
        MyBase.New(_el)
        ' Only the portfolio-properties block uses the second offset argument: +1 for the start
        ' and -1 for the end. RefCell reads this same start name with no offset at all.
        shiftedLocs_.Add("OutStatABSPtflPropsStart", New PcmTypes.CoordinatePair(OutStatABSPtflPropsStart, OutStatABSPtflPropsEnd))
        ' Each per-asset column starts at its name shifted by 1 in the first offset and ends at
        ' LastCell. So every column in this group shares one end coordinate, and moving the
        ' LastCell name resizes them all together.
        shiftedLocs_.Add("OutStatABSIssuerID", New PcmTypes.CoordinatePair(OutStatABSIssuerID, LastCell))
        shiftedLocs_.Add("OutStatABSAssetID", New PcmTypes.CoordinatePair(OutStatABSAssetID, LastCell))
        shiftedLocs_.Add("OutStatABSNotional", New PcmTypes.CoordinatePair(OutStatABSNotional, LastCell))
        shiftedLocs_.Add("OutStatABSSeniority", New PcmTypes.CoordinatePair(OutStatABSSeniority, LastCell))
        shiftedLocs_.Add("OutStatABSOneYrPD", New PcmTypes.CoordinatePair(OutStatABSOneYrPD, LastCell))
        shiftedLocs_.Add("OutStatABSTenYrPD", New PcmTypes.CoordinatePair(OutStatABSTenYrPD, LastCell))
        shiftedLocs_.Add("OutStatABSWALPD", New PcmTypes.CoordinatePair(OutStatABSWALPD, LastCell))

        ' Unlike the corporate layout, this sheet has no FDR or OCU column. Its list columns also
        ' end at LastCell rather than at a separate list-end name.
        shiftedLocs_.Add("OutStatABSRatings", New PcmTypes.CoordinatePair(OutStatABSRatings, LastCell))
        shiftedLocs_.Add("OutStatABSAAARR", New PcmTypes.CoordinatePair(OutStatABSAAARR, LastCell))
        shiftedLocs_.Add("OutStatABSBaseRR", New PcmTypes.CoordinatePair(OutStatABSBaseRR, LastCell))
        shiftedLocs_.Add("OutStatABSEL", New PcmTypes.CoordinatePair(OutStatABSEL, LastCell))
        shiftedLocs_.Add("OutStatABSSector", New PcmTypes.CoordinatePair(OutStatABSSector, LastCell))
        shiftedLocs_.Add("OutStatABSCountry", New PcmTypes.CoordinatePair(OutStatABSCountry, LastCell))
        shiftedLocs_.Add("OutStatABSMaturity", New PcmTypes.CoordinatePair(OutStatABSMaturity, LastCell))
        shiftedLocs_.Add("OutStatABSWAL", New PcmTypes.CoordinatePair(OutStatABSWAL, LastCell))

        ' Each distribution table is bounded by its own Start and End names, not by LastCell. The
        ' start is read with offset +1 and the end with -1 on the same axis. Example: if the names
        ' sit at 10 and 20 on that axis and GetShiftedCoord adds its offsets, the pair spans 11 to
        ' 19.
        shiftedLocs_.Add("OutStatABSCountryDistStart", New PcmTypes.CoordinatePair(OutStatABSCountryDistStart, OutStatABSCountryDistEnd))
        shiftedLocs_.Add("OutStatABSSectorDistStart", New PcmTypes.CoordinatePair(OutStatABSSectorDistStart, OutStatABSSectorDistEnd))
        shiftedLocs_.Add("OutStatABSRRDistStart", New PcmTypes.CoordinatePair(OutStatABSRRDistStart, OutStatABSRRDistEnd))
        shiftedLocs_.Add("OutStatABSRatingDistStart", New PcmTypes.CoordinatePair(OutStatABSRatingDistStart, OutStatABSRatingDistEnd))
        shiftedLocs_.Add("OutStatABSWALDistStart", New PcmTypes.CoordinatePair(OutStatABSWALDistStart, OutStatABSWALDistEnd))
        ' This table has no End name of its own, so it ends at LastCell like the list columns.
        shiftedLocs_.Add("OutStatABSSectorCountryRatingDistStart", New PcmTypes.CoordinatePair(OutStatABSSectorCountryRatingDistStart, LastCell))
        shiftedLocs_.Add("OutStatABSAmoDistStart", New PcmTypes.CoordinatePair(OutStatABSAmoDistStart, OutStatABSAmoDistEnd))

    End Sub
#Region "Shifted coords single, dynamic range"
    ''' <summary>
    ''' Unshifted lookup of the first named cell. FirstCellName must return this same key string, or
    ''' the two will point at different names.
    ''' </summary>
    Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSFirstCell", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Must match the key read in FirstCell.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCellName() As String
        Get
            Return "OutStatABSFirstCell"
        End Get
    End Property
    ''' <summary>
    ''' Unshifted lookup. It is the shared end coordinate for every list column and for the
    ''' sector-country-rating table in the constructor.
    ''' </summary>
    Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSLastCell", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Reads the portfolio-properties start name with zero offsets. OutStatABSPtflPropsStart reads
    ''' the same name shifted by 1 in its second offset.
    ''' </summary>
    Public Overrides ReadOnly Property RefCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSPtflPropsStart", 0, 0)
        End Get
    End Property
    Public Overrides ReadOnly Property SheetName() As String
        Get
            Return "ABS Stats"
        End Get
    End Property
    ''' <summary>
    ''' The +1 here mirrors the -1 in OutStatABSPtflPropsEnd, both in the second offset argument. So
    ''' this block is bounded along a different axis from the columns below.
    ''' </summary>
    Protected ReadOnly Property OutStatABSPtflPropsStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSPtflPropsStart", 0, 1)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSPtflPropsEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSPtflPropsEnd", 0, -1)
        End Get
    End Property
    ''' <summary>
    ''' From here to WAL, every column getter uses (1, 0). The constructor pairs each result with
    ''' LastCell.
    ''' </summary>
    Protected ReadOnly Property OutStatABSIssuerID() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSIssuerID", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSAssetID() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSAssetID", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSNotional() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSNotional", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSSeniority() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSSeniority", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSOneYrPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSOneYrPD", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSTenYrPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSTenYrPD", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSWALPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSWALPD", 1, 0)
        End Get
    End Property

    Protected ReadOnly Property OutStatABSRatings() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSRatings", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSAAARR() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSAAARR", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSBaseRR() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSBaseRR", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSEL() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSEL", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSSector() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSSector", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSCountry() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSCountry", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSMaturity() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSMaturity", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSWAL() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSWAL", 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' Distribution starts use (1, 0) and their End getters use (-1, 0). The offsets are equal and
    ''' opposite on the first axis.
    ''' </summary>
    Protected ReadOnly Property OutStatABSCountryDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSCountryDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSCountryDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSCountryDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSSectorDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSSectorDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSSectorDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSSectorDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSRRDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSRRDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSRRDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSRRDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSWALDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSWALDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSWALDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSWALDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSRatingDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSRatingDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSRatingDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSRatingDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSAmoDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSAmoDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatABSAmoDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSAmoDistEnd", -1, 0)
        End Get
    End Property
    ''' <summary>
    ''' The only distribution start with no End getter. The constructor closes it with LastCell
    ''' instead.
    ''' </summary>
    Protected ReadOnly Property OutStatABSSectorCountryRatingDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatABSSectorCountryRatingDistStart", 1, 0)
        End Get
    End Property
#End Region

End Class
End Namespace
