' Maps named bookmarks on the "PF Stats" sheet to worksheet coordinates for the ExcelLocation it
' is built from. Every bookmark getter looks its name up in the inherited locs_ table through
' pvUtilities.GetShiftedCoord, passing a fixed pair of offsets per name. The constructor calls
' those getters once and fills the inherited shiftedLocs_ table with CoordinatePair ranges keyed
' by bookmark name. Single-column entries run from their own shifted cell to the shared LastCell.
' The properties block and the five distribution blocks each run between their own Start and End
' bookmarks.
Namespace DataModel.Locations
Public Class pvLocationsOutputPtflPFStats
    Inherits LocationsBase
    ''' <summary>
    ''' MyBase.New runs before the With block, so every getter called below reads locs_ during
    ''' construction, and any bookmark those getters need is looked up at that point.
    ''' </summary>
    Public Sub New(ByVal _el As ExcelLocation)
        MyBase.New(_el)
        ' Each key is the same string the paired Start getter looks up in locs_, so a name used
        ' against shiftedLocs_ matches the bookmark name. No key is added twice here.
        With shiftedLocs_
            ' The properties block is the only entry whose offsets sit in the fourth argument. Its
            ' Start getter passes 0,1 and its End getter passes 0,-1, so the two ends are shifted
            ' in opposite directions along that axis.
            .Add("OutStatPFPtflPropsStart", New PcmTypes.CoordinatePair(OutStatPFPtflPropsStart, OutStatPFPtflPropsEnd))
            ' From here through OutStatPFWALPD, fourteen entries pair a getter using offset 1,0
            ' with LastCell. All of them therefore share one end coordinate, and moving the
            ' OutStatPFLastCell bookmark changes every one of these ranges.
            .Add("OutStatPFAAARR", New PcmTypes.CoordinatePair(OutStatPFAAARR, LastCell))
            .Add("OutStatPFAssetID", New PcmTypes.CoordinatePair(OutStatPFAssetID, LastCell))
            .Add("OutStatPFBaseRR", New PcmTypes.CoordinatePair(OutStatPFBaseRR, LastCell))
            .Add("OutStatPFLocRegion", New PcmTypes.CoordinatePair(OutStatPFLocRegion, LastCell))
            .Add("OutStatPFEL", New PcmTypes.CoordinatePair(OutStatPFEL, LastCell))
            .Add("OutStatPFIssuerID", New PcmTypes.CoordinatePair(OutStatPFIssuerID, LastCell))
            .Add("OutStatPFMaturity", New PcmTypes.CoordinatePair(OutStatPFMaturity, LastCell))
            .Add("OutStatPFNotional", New PcmTypes.CoordinatePair(OutStatPFNotional, LastCell))
            .Add("OutStatPFOCU", New PcmTypes.CoordinatePair(OutStatPFOCU, LastCell))
            .Add("OutStatPFOneYrPD", New PcmTypes.CoordinatePair(OutStatPFOneYrPD, LastCell))
            .Add("OutStatPFRatings", New PcmTypes.CoordinatePair(OutStatPFRatings, LastCell))
            .Add("OutStatPFSeniority", New PcmTypes.CoordinatePair(OutStatPFSeniority, LastCell))
            .Add("OutStatPFWAL", New PcmTypes.CoordinatePair(OutStatPFWAL, LastCell))
            .Add("OutStatPFWALPD", New PcmTypes.CoordinatePair(OutStatPFWALPD, LastCell))
            ' The five distribution blocks pair a Start getter with offset 1,0 and an End getter
            ' with offset -1,0. The block's bounds are therefore shifted in opposite directions
            ' along the first offset axis.
            .Add("OutStatPFRRDistStart", New PcmTypes.CoordinatePair(OutStatPFRRDistStart, OutStatPFRRDistEnd))
            .Add("OutStatPFRatingDistStart", New PcmTypes.CoordinatePair(OutStatPFRatingDistStart, OutStatPFRatingDistEnd))
            .Add("OutStatPFWALDistStart", New PcmTypes.CoordinatePair(OutStatPFWALDistStart, OutStatPFWALdistEnd))
            .Add("OutStatPFCountryDistStart", New PcmTypes.CoordinatePair(OutStatPFCountryDistStart, OutStatPFCountryDistEnd))
            .Add("OutStatPFAmoDistStart", New PcmTypes.CoordinatePair(OutStatPFAmoDistStart, OutStatPFAmoDistEnd))
        End With
    End Sub
    ''' <summary>
    ''' Offsets 0,0 pass the OutStatPFFirstCell bookmark through unshifted, unlike the protected
    ''' bookmark getters below.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFFirstCell", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Returns the same string that FirstCell looks up, so renaming that bookmark means changing
    ''' both members.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCellName() As String
        Get
            Return "OutStatPFFirstCell"
        End Get
    End Property
    ''' <summary>
    ''' This getter is called fourteen times in the constructor, once as the end of each
    ''' single-column range, always with offsets 0,0.
    ''' </summary>
    Public Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFLastCell", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Reads the OutStatPFPtflPropsStart bookmark with offsets 0,0, whereas the protected getter of
    ''' the same name passes 0,1. RefCell and the start of the stored properties range therefore
    ''' differ by that offset.
    ''' </summary>
    Public Overrides ReadOnly Property RefCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFPtflPropsStart", 0, 0)
        End Get
    End Property
    Public Overrides ReadOnly Property SheetName() As String
        Get
            Return "PF Stats"
        End Get
    End Property
    'list of bookmark addresses:
    Protected ReadOnly Property OutStatPFPtflPropsStart() As PcmTypes.XlCoordinate
        Get
            ' Within this class, only the properties pair uses the fourth-argument offset. Every
            ' column and distribution getter uses the third.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFPtflPropsStart", 0, 1)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFPtflPropsEnd() As PcmTypes.XlCoordinate
        Get
            ' Offset 0,-1 mirrors the 0,1 passed by the Start getter.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFPtflPropsEnd", 0, -1)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFIssuerID() As PcmTypes.XlCoordinate
        Get
            ' Like every column getter through OutStatPFWALPD, this passes offset 1,0 and supplies
            ' only the start of a range that ends at LastCell.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFIssuerID", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFAssetID() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFAssetID", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFAAARR() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFAAARR", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFBaseRR() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFBaseRR", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFLocRegion() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFLocRegion", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFEL() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFEL", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFMaturity() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFMaturity", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFNotional() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFNotional", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFOCU() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFOCU", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFOneYrPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFOneYrPD", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFRatings() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFRatings", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFSeniority() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFSeniority", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFWAL() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFWAL", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFWALPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFWALPD", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFRRDistStart() As PcmTypes.XlCoordinate
        Get
            ' Distribution Start getters pass the same 1,0 offset as the column getters. Their
            ' ends come from a separate End bookmark rather than from LastCell.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFRRDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFRRDistEnd() As PcmTypes.XlCoordinate
        Get
            ' Passes -1,0, the opposite of the Start getter's offset, to the closing bookmark of
            ' the block.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFRRDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFRatingDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFRatingDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFRatingDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFRatingDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFWALDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFWALDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFWALdistEnd() As PcmTypes.XlCoordinate
        Get
            ' The lookup string is spelled with a lowercase d in "dist", unlike the Start name.
            ' The bookmark stored in locs_ must match this spelling if that table's lookup is
            ' case-sensitive.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFWALdistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFCountryDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFCountryDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFCountryDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFCountryDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFAmoDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFAmoDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatPFAmoDistEnd() As PcmTypes.XlCoordinate
        Get
            ' Like the other four End getters, this one is read within this class only by the
            ' constructor.
            Return pvUtilities.GetShiftedCoord(Me.locs_, "OutStatPFAmoDistEnd", -1, 0)
        End Get
    End Property
End Class
End Namespace
