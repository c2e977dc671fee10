' Maps the named cells of the "Corp Stats" sheet to worksheet coordinates. It follows the same
' scheme as the ABS layout: protected getters resolve names from locs_ with fixed offsets through
' pvUtilities.GetShiftedCoord. The constructor assembles those results into CoordinatePair entries
' in shiftedLocs_. Unlike the ABS layout, the list columns end at a separate OutStatCorpListEnd
' name instead of LastCell. It also adds FDR, OCU, weighted-average (WAIR) and
' recovery-time-by-rating blocks. Every pair is computed once, during construction, from locs_ as
' filled by the time MyBase.New returns.
Namespace DataModel.Locations
''' <summary>
''' Layout for the corporate portfolio statistics sheet. Each shiftedLocs_ key is the name of the
''' block's start cell, spelled exactly as that cell's name in locs_.
''' </summary>
Public Class pvLocationsOutputPtflCorporateStats
    Inherits LocationsBase
    Public Sub New(ByVal _el As ExcelLocation)
        ' Runs first so that the getters used by every Add below read a populated locs_. Names
        ' absent from locs_ at this point affect the stored pairs, not just later lookups.
        MyBase.New(_el)
        ' The portfolio-properties block is offset on the second argument (+1 start, -1 end). The
        ' other entries use the first argument.
        shiftedLocs_.Add("OutStatCorpPtflPropsStart", New PcmTypes.CoordinatePair(OutStatCorpPtflPropsStart, OutStatCorpPtflPropsEnd))
        ' The list columns end at OutStatCorpListEnd, a name read with no offset, not at LastCell
        ' as on the ABS sheet. Every entry through OCU shares that single end coordinate.
        shiftedLocs_.Add("OutStatCorpIssuerID", New PcmTypes.CoordinatePair(OutStatCorpIssuerID, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpAssetID", New PcmTypes.CoordinatePair(OutStatCorpAssetID, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpNotional", New PcmTypes.CoordinatePair(OutStatCorpNotional, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpSeniority", New PcmTypes.CoordinatePair(OutStatCorpSeniority, OutStatCorpListEnd))

        ' The PD, FDR, recovery, loss, industry and country columns use the same start +1 / shared
        ' list end pattern. FDR has no counterpart on the ABS sheet.
        shiftedLocs_.Add("OutStatCorpOneYrPD", New PcmTypes.CoordinatePair(OutStatCorpOneYrPD, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpTenYrPD", New PcmTypes.CoordinatePair(OutStatCorpTenYrPD, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpWALPD", New PcmTypes.CoordinatePair(OutStatCorpWALPD, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpFDR", New PcmTypes.CoordinatePair(OutStatCorpFDR, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpAAARR", New PcmTypes.CoordinatePair(OutStatCorpAAARR, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpBaseRR", New PcmTypes.CoordinatePair(OutStatCorpBaseRR, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpEL", New PcmTypes.CoordinatePair(OutStatCorpEL, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpIndustry", New PcmTypes.CoordinatePair(OutStatCorpIndustry, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpCountry", New PcmTypes.CoordinatePair(OutStatCorpCountry, OutStatCorpListEnd))

        ' OCU is a column only this sheet has. Like the other list columns, it ends at
        ' OutStatCorpListEnd.
        shiftedLocs_.Add("OutStatCorpMaturity", New PcmTypes.CoordinatePair(OutStatCorpMaturity, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpWAL", New PcmTypes.CoordinatePair(OutStatCorpWAL, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpOCU", New PcmTypes.CoordinatePair(OutStatCorpOCU, OutStatCorpListEnd))

        ' Each distribution table is bounded by its own Start and End names. The start is read
        ' with +1 and the end with -1 on the first offset axis. Example: names at 5 and 15, with
        ' GetShiftedCoord adding its offsets, give the span 6 to 14.
        shiftedLocs_.Add("OutStatCorpCountryDistStart", New PcmTypes.CoordinatePair(OutStatCorpCountryDistStart, OutStatCorpCountryDistEnd))
        shiftedLocs_.Add("OutStatCorpSectorDistStart", New PcmTypes.CoordinatePair(OutStatCorpSectorDistStart, OutStatCorpSectorDistEnd))
        shiftedLocs_.Add("OutStatCorpWALDistStart", New PcmTypes.CoordinatePair(OutStatCorpWALDistStart, OutStatCorpWALDistEnd))
        shiftedLocs_.Add("OutStatCorpRRDistStart", New PcmTypes.CoordinatePair(OutStatCorpRRDistStart, OutStatCorpRRDistEnd))
        shiftedLocs_.Add("OutStatCorpRatingDistStart", New PcmTypes.CoordinatePair(OutStatCorpRatingDistStart, OutStatCorpRatingDistEnd))
        ' This table has no End name. It borrows OutStatCorpListEnd, so resizing the list also
        ' resizes this table.
        shiftedLocs_.Add("OutStatCorpSectorCountryRatingDistStart", New PcmTypes.CoordinatePair(OutStatCorpSectorCountryRatingDistStart, OutStatCorpListEnd))
        shiftedLocs_.Add("OutStatCorpAmoDistStart", New PcmTypes.CoordinatePair(OutStatCorpAmoDistStart, OutStatCorpAmoDistEnd))

        ' The key and both lookup names use the capitalised "CORP" spelling, unlike every other
        ' entry here. Anything that reads this pair from shiftedLocs_, or names these cells in the
        ' workbook, needs that exact spelling wherever name matching is case-sensitive.
        shiftedLocs_.Add("OutStatCORPWAIRStart", New PcmTypes.CoordinatePair(OutStatCorpWAIRStart, OutStatCorpWAIREnd))

        ' The recovery-time-by-rating table exists only on this sheet. It uses the usual +1 start
        ' and -1 end offsets.
        shiftedLocs_.Add("OutStatCorpRecoveryTimeRatingDistStart", New PcmTypes.CoordinatePair(OutStatCorpRecoveryTimeRatingDistStart, OutStatCorpRecoveryTimeRatingDistEnd))
    End Sub
#Region "Shifted coords single, dynamic range"
    ''' <summary>
    ''' Unshifted lookup of the first named cell. It must use the same string that FirstCellName
    ''' returns.
    ''' </summary>
    Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpFirstCell", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Must stay identical to the key read in FirstCell.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCellName() As String
        Get
            Return "OutStatCorpFirstCell"
        End Get
    End Property
    ''' <summary>
    ''' Unshifted lookup. Unlike the ABS layout, the constructor here never uses LastCell; the list
    ''' ranges end at OutStatCorpListEnd.
    ''' </summary>
    Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpLastCell", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' Reads the portfolio-properties start name with zero offsets. OutStatCorpPtflPropsStart
    ''' shifts the same name by 1 in its second offset.
    ''' </summary>
    Public Overrides ReadOnly Property RefCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpPtflPropsStart", 0, 0)
        End Get
    End Property
    Public Overrides ReadOnly Property SheetName() As String
        Get
            Return "Corp Stats"
        End Get
    End Property
    ''' <summary>
    ''' +1 in the second offset, mirroring the -1 in OutStatCorpPtflPropsEnd, so the block's two
    ''' ends move in opposite directions on that axis.
    ''' </summary>
    Protected ReadOnly Property OutStatCorpPtflPropsStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpPtflPropsStart", 0, 1)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpPtflPropsEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpPtflPropsEnd", 0, -1)
        End Get
    End Property
    ''' <summary>
    ''' The column getters from here through OCU use (1, 0). The constructor pairs each with
    ''' OutStatCorpListEnd.
    ''' </summary>
    Protected ReadOnly Property OutStatCorpIssuerID() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpIssuerID", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpAssetID() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpAssetID", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpNotional() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpNotional", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpSeniority() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpSeniority", 1, 0)
        End Get
    End Property

    Protected ReadOnly Property OutStatCorpOneYrPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpOneYrPD", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpTenYrPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpTenYrPD", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpWALPD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpWALPD", 1, 0)
        End Get
    End Property
    ''' <summary>
    ''' FDR follows the same (1, 0) shift as the other list columns.
    ''' </summary>
    Protected ReadOnly Property OutStatCorpFDR() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpFDR", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpAAARR() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpAAARR", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpBaseRR() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpBaseRR", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpEL() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpEL", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpIndustry() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpIndustry", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpCountry() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpCountry", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpMaturity() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpMaturity", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpWAL() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpWAL", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpOCU() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpOCU", 1, 0)
        End Get
    End Property
    ''' <summary>
    ''' Distribution start and end getters come in pairs with offsets of (1, 0) and (-1, 0).
    ''' Changing either offset changes the size of that table's range.
    ''' </summary>
    Protected ReadOnly Property OutStatCorpCountryDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpCountryDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpCountryDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpCountryDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpSectorDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpSectorDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpSectorDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpSectorDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpWALDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpWALDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpWALDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpWALDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpRRDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpRRDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpRRDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpRRDistEnd", -1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpRatingDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpRatingDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpRatingDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpRatingDistEnd", -1, 0)
        End Get
    End Property
    ''' <summary>
    ''' No matching End getter exists. The constructor ends this range at OutStatCorpListEnd.
    ''' </summary>
    Protected ReadOnly Property OutStatCorpSectorCountryRatingDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpSectorCountryRatingDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpAmoDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpAmoDistStart", 1, 0)
        End Get
    End Property
    Protected ReadOnly Property OutStatCorpAmoDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpAmoDistEnd", -1, 0)
        End Get
    End Property
    ''' <summary>
    ''' Looks up "OutStatCORPWAIRStart", the same mixed-case string used as the shiftedLocs_ key.
    ''' The property name itself uses "Corp".
    ''' </summary>
    Protected ReadOnly Property OutStatCorpWAIRStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCORPWAIRStart", 1, 0)
        End Get
    End Property
    ''' <summary>
    ''' Looks up "OutStatCORPWAIREnd" with the capitalised spelling and a -1 shift, the pair to
    ''' OutStatCorpWAIRStart.
    ''' </summary>
    Protected ReadOnly Property OutStatCorpWAIREnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCORPWAIREnd", -1, 0)
        End Get
    End Property


    ''' <summary>
    ''' An unshifted lookup, unlike the other list getters. It is the single end coordinate shared
    ''' by every list column and by the sector-country-rating table, so moving this name resizes all
    ''' of those ranges at once.
    ''' </summary>
    Protected ReadOnly Property OutStatCorpListEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpListEnd", 0, 0)
        End Get
    End Property


    ''' <summary>
    ''' Start of the recovery-time-by-rating table, shifted by 1 like the other distribution starts.
    ''' </summary>
    Protected ReadOnly Property OutStatCorpRecoveryTimeRatingDistStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpRecoveryTimeRatingDistStart", 1, 0)
        End Get
    End Property
    ''' <summary>
    ''' Mirror of the start getter with a -1 shift. The constructor stores the two as one pair.
    ''' </summary>
    Protected ReadOnly Property OutStatCorpRecoveryTimeRatingDistEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OutStatCorpRecoveryTimeRatingDistEnd", -1, 0)
        End Get
    End Property
#End Region

End Class
End Namespace
