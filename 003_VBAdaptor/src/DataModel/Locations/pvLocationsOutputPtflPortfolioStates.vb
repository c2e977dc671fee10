' Maps named bookmarks on the "Portfolio Stats" sheet to worksheet coordinates for the given
' ExcelLocation. Each bookmark getter looks its name up in the inherited locs_ table through
' pvUtilities.GetShiftedCoord with fixed offsets. The constructor evaluates the getters once to
' fill the inherited shiftedLocs_ with CoordinatePair ranges keyed by bookmark name. Twelve
' single-column entries end at the shared LastCell. The properties block and five distribution
' blocks end at their own End bookmarks.
Namespace DataModel.Locations
Public Class pvLocationsOutputPtflPortfolioStates
    Inherits LocationsBase
    ''' <summary>
    ''' The base constructor runs first, so the getters called in the With block read locs_ during
    ''' construction. The ranges stored in shiftedLocs_ are built from the bookmarks found at that
    ''' point.
    ''' </summary>
    Public Sub New(ByVal _el As ExcelLocation)
        MyBase.New(_el)
        ' Keys equal the strings the paired Start getters look up in locs_, and each key is added
        ' once.
        With shiftedLocs_
            ' The properties block is bounded by offsets 0,1 on its Start bookmark and 0,-1 on its
            ' End bookmark. These are the only fourth-argument offsets used by the constructor.
            .Add("OutStatALLPtflPropsStart", New PcmTypes.CoordinatePair(OutStatALLPtflPropsStart, OutStatALLPtflPropsEnd))
            ' Through OutStatALLWAL, twelve entries pair a getter using offset 1,0 with LastCell.
            ' They all share one end, so moving the OutStatALLLastCell bookmark changes all twelve
            ' ranges.
            .Add("OutStatALLIssuerID", New PcmTypes.CoordinatePair(OutStatALLIssuerID, LastCell))
            .Add("OutStatALLAssetID", New PcmTypes.CoordinatePair(OutStatALLAssetID, LastCell))
            .Add("OutStatALLNotional", New PcmTypes.CoordinatePair(OutStatALLNotional, LastCell))
            .Add("OutStatALLOneYrPD", New PcmTypes.CoordinatePair(OutStatALLOneYrPD, LastCell))
            .Add("OutStatALLTenYrPD", New PcmTypes.CoordinatePair(OutStatALLTenYrPD, LastCell))
            .Add("OutStatALLWALPD", New PcmTypes.CoordinatePair(OutStatALLWALPD, LastCell))
            .Add("OutStatALLAAARR", New PcmTypes.CoordinatePair(OutStatALLAAARR, LastCell))
            .Add("OutStatALLBaseRR", New PcmTypes.CoordinatePair(OutStatALLBaseRR, LastCell))
            .Add("OutStatALLEL", New PcmTypes.CoordinatePair(OutStatALLEL, LastCell))
            .Add("OutStatALLCountry", New PcmTypes.CoordinatePair(OutStatALLCountry, LastCell))
            .Add("OutStatALLMaturity", New PcmTypes.CoordinatePair(OutStatALLMaturity, LastCell))
            .Add("OutStatALLWAL", New PcmTypes.CoordinatePair(OutStatALLWAL, LastCell))
            ' Each distribution block pairs a Start getter using 1,0 with an End getter using
            ' -1,0, shifting its two bounds in opposite directions along the first offset axis.
            .Add("OutStatALLCountryDistStart", New PcmTypes.CoordinatePair(OutStatALLCountryDistStart, OutStatALLCountryDistEnd))
            ' VB identifiers are case-insensitive, so OutStatAllWALDistStart binds to the getter
            ' declared with that mixed case. That getter looks up "OutStatALLWALDistStart", the
            ' same string used as the key.
            .Add("OutStatALLWALDistStart", New PcmTypes.CoordinatePair(OutStatAllWALDistStart, OutStatALLWALDistEnd))
            .Add("OutStatALLBaseRRDistStart", New PcmTypes.CoordinatePair(OutStatALLBaseRRDistStart, OutStatALLBaseRRDistEnd))
            .Add("OutStatALLPDDistStart", New PcmTypes.CoordinatePair(OutStatALLPDDistStart, OutStatALLPDDistEnd))
            .Add("OutStatALLAmoDistStart", New PcmTypes.CoordinatePair(OutStatALLAmoDistStart, OutStatALLAmoDistEnd))
        End With
    End Sub
    ''' <summary>
    ''' Offsets 0,0 return the OutStatALLFirstCell bookmark unshifted.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLFirstCell", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Must stay equal to the name FirstCell looks up, since both refer to the same bookmark.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCellName() As String
        Get
            Return "OutStatALLFirstCell"
        End Get
    End Property
    ''' <summary>
    ''' Serves, with offsets 0,0, as the shared end of every single-column range built in the
    ''' constructor.
    ''' </summary>
    Public Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLLastCell", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Uses offsets 0,0 on the OutStatALLPtflPropsStart bookmark, while the protected getter of
    ''' that name passes 0,1. RefCell therefore differs from the stored start of the properties
    ''' range by that offset.
    ''' </summary>
    Public Overrides ReadOnly Property RefCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLPtflPropsStart", 0, 0)
        End Get
    End Property
    Public Overrides ReadOnly Property SheetName() As String
        Get
            Return "Portfolio Stats"
        End Get
    End Property
    'list of bookmark addresses:
    Protected ReadOnly Property OutStatALLPtflPropsStart() As PcmTypes.XlCoordinate
        Get
            ' The 0,1 offset here is matched by 0,-1 on OutStatALLPtflPropsEnd.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLPtflPropsStart", 0, 1)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLPtflPropsEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLPtflPropsEnd", 0, -1)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLIssuerID() As PcmTypes.XlCoordinate
        Get
            ' Column getters from here through OutStatALLWAL all pass 1,0 and only provide the
            ' start of a range closed by LastCell.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLIssuerID", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLAssetID() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLAssetID", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLNotional() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLNotional", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLOneYrPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLOneYrPD", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLTenYrPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLTenYrPD", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLWALPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLWALPD", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLAAARR() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLAAARR", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLBaseRR() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLBaseRR", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLEL() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLEL", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLCountry() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLCountry", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property SummaryStatCountryEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "SummaryStatCountryEnd", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLMaturity() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLMaturity", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLWAL() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLWAL", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLCountryDistStart() As PcmTypes.XlCoordinate
        Get
            ' Distribution Start getters share the 1,0 offset of the column getters. Each range is
            ' closed by its own End getter instead of LastCell.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLCountryDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLCountryDistEnd() As PcmTypes.XlCoordinate
        Get
            ' Passes -1,0 to the block's closing bookmark, the reverse of the Start getter's
            ' shift.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLCountryDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatAllWALDistStart() As PcmTypes.XlCoordinate
        Get
            ' The lookup string uses uppercase ALL, matching the key added in the constructor even
            ' though the property name is spelled differently.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLWALDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLWALDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLWALDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLBaseRRDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLBaseRRDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLBaseRRDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLBaseRRDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLPDDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLPDDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLPDDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLPDDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLAmoDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLAmoDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatALLAmoDistEnd() As PcmTypes.XlCoordinate
        Get
            ' Like the other End getters, this is read within this class only by the constructor.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatALLAmoDistEnd", -1, 0)
        End Get
    End Property
End Class
End Namespace
