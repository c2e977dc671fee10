' Maps named marker cells on the "Corp SME Stats" output sheet to coordinates, and builds start
' and end pairs for the data blocks between those markers. Each protected property looks up one
' name in locs_ through GetShiftedCoord with a fixed pair of offsets. The offsets move a start one
' step past its marker and an end one step before its marker, so the stored ranges hold only what
' lies between the markers. The constructor combines these properties into CoordinatePair values
' in shiftedLocs_, keyed by each start marker's name. FirstCell, LastCell and RefCell read their
' markers with no offset.
Imports VBAdaptor.PcmTypes
Namespace DataModel.Locations
    ''' <summary>
    ''' Declares no fields of its own; everything it returns is derived from locs_ and shiftedLocs_
    ''' from LocationsBase.
    ''' </summary>
    Public Class pvLocationsOutputPtflSMEStates
        Inherits LocationsBase

        ''' <summary>
        ''' VB requires MyBase.New to be the first statement. Every property below is evaluated once
        ''' here, so the pairs reflect whatever locs_ holds after the base constructor returns.
        ''' </summary>
        Public Sub New(_el As ExcelLocation)
            MyBase.New(_el)
            ' Keys repeat the unshifted start marker names. A caller looks a block up by the
            ' layout's own marker name, while the stored pair already leaves out the marker cells.
            With shiftedLocs_
                ' The portfolio properties block is trimmed on the second offset. If its start
                ' marker sat at position 3 and its end marker at 9 on that axis, the pair would
                ' span 4 to 8.
                .Add("OutStatSMEPtflPropsStart", New CoordinatePair(OutStatSMEPtflPropsStart, OutStatSMEPtflPropsEnd))
                ' Each per-asset list column starts one step past its header marker on the first
                ' offset. All of these pairs share the one unshifted OutStatSMEListEnd as their
                ' end, so only the start differs between them.
                .Add("OutStatSMEIssuerID", New CoordinatePair(OutStatSMEIssuerID, OutStatSMEListEnd))
                .Add("OutStatSMEAssetID", New CoordinatePair(OutStatSMEAssetID, OutStatSMEListEnd))
                .Add("OutStatSMENotional", New CoordinatePair(OutStatSMENotional, OutStatSMEListEnd))
                .Add("OutStatSMEOneYrPD", New CoordinatePair(OutStatSMEOneYrPD, OutStatSMEListEnd))
                .Add("OutStatSMETenYrPD", New CoordinatePair(OutStatSMETenYrPD, OutStatSMEListEnd))
                .Add("OutStatSMEDelLevel", New CoordinatePair(OutStatSMEDelLevel, OutStatSMEListEnd))
                .Add("OutStatSMEWALPD", New CoordinatePair(OutStatSMEWALPD, OutStatSMEListEnd))
                .Add("OutStatSMECltPct", New CoordinatePair(OutStatSMECltPct, OutStatSMEListEnd))
                .Add("OutStatSMEAAARR", New CoordinatePair(OutStatSMEAAARR, OutStatSMEListEnd))
                .Add("OutStatSMEBaseRR", New CoordinatePair(OutStatSMEBaseRR, OutStatSMEListEnd))
                .Add("OutStatSMEEL", New CoordinatePair(OutStatSMEEL, OutStatSMEListEnd))
                .Add("OutStatSMEIndustry", New CoordinatePair(OutStatSMEIndustry, OutStatSMEListEnd))
                .Add("OutStatSMECountry", New CoordinatePair(OutStatSMECountry, OutStatSMEListEnd))
                .Add("OutStatSMEMaturity", New CoordinatePair(OutStatSMEMaturity, OutStatSMEListEnd))
                .Add("OutStatSMEWAL", New CoordinatePair(OutStatSMEWAL, OutStatSMEListEnd))
                .Add("OutStatSMEocu", New CoordinatePair(OutStatSMEocu, OutStatSMEListEnd))
                ' Distribution blocks are trimmed by one step at both ends on the first offset.
                ' For example, a start marker at 20 and an end marker at 31 give a pair from 21 to
                ' 30.
                .Add("OutStatSMECountryDistStart", New CoordinatePair(OutStatSMECountryDistStart, OutStatSMECountryDistEnd))
                .Add("OutStatSMEIndustryDistStart", New CoordinatePair(OutStatSMEIndustryDistStart, OutStatSMEIndustryDistEnd))
                .Add("OutStatSMEWALDistStart", New CoordinatePair(OutStatSMEWALDistStart, OutStatSMEWALDistEnd))
                .Add("OutStatSMEBaseRRDistStart", New CoordinatePair(OutStatSMEBaseRRDistStart, OutStatSMEBaseRRDistEnd))
                .Add("OutStatSMEPDDistStart", New CoordinatePair(OutStatSMEPDDistStart, OutStatSMEPDDistEnd))
                .Add("OutStatSMEIndustryWAPDDistStart", New CoordinatePair(OutStatSMEIndustryWAPDDistStart, OutStatSMEIndustryWAPDDistEnd))
                .Add("OutStatSMEAmoDistStart", New CoordinatePair(OutStatSMEAmoDistStart, OutStatSMEAmoDistEnd))
                ' The OutStatSMEWAIR block uses the same inward trim on the first offset as the
                ' distribution blocks above it.
                .Add("OutStatSMEWAIRStart", New CoordinatePair(OutStatSMEWAIRStart, OutStatSMEWAIREnd))
                ' The floating and fixed bucket blocks are trimmed on the second offset, like the
                ' portfolio properties block, rather than on the first offset.
                .Add("OutStatSMEPtflBucketsFloatingStart", New CoordinatePair(OutStatSMEPtflBucketsFloatingStart, OutStatSMEPtflBucketsFloatingEnd))
                .Add("OutStatSMEPtflBucketsFixedStart", New CoordinatePair(OutStatSMEPtflBucketsFixedStart, OutStatSMEPtflBucketsFixedEnd))
            End With
        End Sub

        ''' <summary>
        ''' Read with no offset, so FirstCell is the marker position itself and not a trimmed
        ''' position.
        ''' </summary>
        Public Overrides ReadOnly Property FirstCell As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEFirstCell", 0, 0)
            End Get
        End Property
        ''' <summary>
        ''' Must stay the same string that FirstCell looks up in locs_, or the name and the
        ''' coordinate will refer to different markers.
        ''' </summary>
        Public Overrides ReadOnly Property FirstCellName As String
            Get
                Return "OutStatSMEFirstCell"
            End Get
        End Property
        ''' <summary>
        ''' Read unshifted, like FirstCell.
        ''' </summary>
        Public Overrides ReadOnly Property LastCell As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMELastCell", 0, 0)
            End Get
        End Property
        ''' <summary>
        ''' Uses the portfolio properties start marker with no offset. RefCell is therefore one step
        ''' on the second offset before the start of the shiftedLocs_ pair stored under that same
        ''' key.
        ''' </summary>
        Public Overrides ReadOnly Property RefCell As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEPtflPropsStart", 0, 0)
            End Get
        End Property
        ''' <summary>
        ''' A fixed literal that ties this whole layout to one sheet title.
        ''' </summary>
        Public Overrides ReadOnly Property SheetName As String
            Get
                Return ("Corp SME Stats")
            End Get
        End Property

#Region "Private"
        ''' <summary>
        ''' Offsets 0,1 move one step forward on the second offset, past the start marker.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEPtflPropsStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEPtflPropsStart", 0, 1)
            End Get
        End Property
        ''' <summary>
        ''' Offsets 0,-1 move one step back on the second offset, so the range stops before its end
        ''' marker.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEPtflPropsEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEPtflPropsEnd", 0, -1)
            End Get
        End Property
        ''' <summary>
        ''' Steps one forward on the first offset. The matching OutStatSMEWAIREnd steps one back,
        ''' trimming one position at each end.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEWAIRStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEWAIRStart", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEWAIREnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEWAIREnd", -1, 0)
            End Get
        End Property
        ''' <summary>
        ''' The only protected boundary read with no offset. Every list column pair therefore ends
        ''' on the marker position itself, not one step before it as the distribution blocks do.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEListEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEListEnd", 0, 0)
            End Get
        End Property
        ''' <summary>
        ''' Each list column property from here through OutStatSMEocu applies the same forward step
        ''' of one on the first offset, which skips the column's header marker.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEIssuerID As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEIssuerID", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEAssetID As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEAssetID", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMENotional As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMENotional", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEOneYrPD As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEOneYrPD", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMETenYrPD As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMETenYrPD", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEDelLevel As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEDelLevel", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEWALPD As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEWALPD", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMECltPct As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMECltPct", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEAAARR As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEAAARR", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEBaseRR As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEBaseRR", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property SummaryStatBaseRREnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "SummaryStatBaseRREnd", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEEL As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEEL", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEIndustry As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEIndustry", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMECountry As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMECountry", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEMaturity As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEMaturity", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEWAL As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEWAL", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEocu As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEocu", 1, 0)
            End Get
        End Property
        ''' <summary>
        ''' Distribution starts step forward by one on the first offset and their End counterparts
        ''' step back by one. If an empty block has adjacent markers at 5 and 6, the start becomes 6
        ''' and the end becomes 5, so the start lies past the end.
        ''' </summary>
        Protected ReadOnly Property OutStatSMECountryDistStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMECountryDistStart", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEIndustryDistStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEIndustryDistStart", 1, 0)
            End Get
        End Property
        ''' <summary>
        ''' The country and industry ends are declared after both starts. The constructor pairs
        ''' properties by name, so the order of declaration has no effect.
        ''' </summary>
        Protected ReadOnly Property OutStatSMECountryDistEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMECountryDistEnd", -1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEIndustryDistEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEIndustryDistEnd", -1, 0)
            End Get
        End Property
        ''' <summary>
        ''' The WAL distribution follows the same trim as the other distribution blocks, one step
        ''' inward at each end on the first offset.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEWALDistStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEWALDistStart", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEWALDistEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEWALDistEnd", -1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEBaseRRDistStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEBaseRRDistStart", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEBaseRRDistEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEBaseRRDistEnd", -1, 0)
            End Get
        End Property
        ''' <summary>
        ''' The PD distribution start steps forward by one on the first offset; its end, below,
        ''' steps back by one.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEPDDistStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEPDDistStart", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEPDDistEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEPDDistEnd", -1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEIndustryWAPDDistStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEIndustryWAPDDistStart", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEIndustryWAPDDistEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEIndustryWAPDDistEnd", -1, 0)
            End Get
        End Property
        ''' <summary>
        ''' The OutStatSMEAmoDist pair is trimmed inward by one step at each end on the first
        ''' offset, like the other distributions.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEAmoDistStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEAmoDistStart", 1, 0)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEAmoDistEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEAmoDistEnd", -1, 0)
            End Get
        End Property
        ''' <summary>
        ''' Bucket starts step forward by one on the second offset, matching the portfolio
        ''' properties block.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEPtflBucketsFloatingStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEPtflBucketsFloatingStart", 0, 1)
            End Get
        End Property
        ''' <summary>
        ''' Steps back by one on the second offset. Together with the start above, this trims one
        ''' position from each end of the floating bucket block.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEPtflBucketsFloatingEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEPtflBucketsFloatingEnd", 0, -1)
            End Get
        End Property
        Protected ReadOnly Property OutStatSMEPtflBucketsFixedStart As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEPtflBucketsFixedStart", 0, 1)
            End Get
        End Property
        ''' <summary>
        ''' Same backward step as the floating end, so both bucket blocks are trimmed alike.
        ''' </summary>
        Protected ReadOnly Property OutStatSMEPtflBucketsFixedEnd As XlCoordinate
            Get
                Return GetShiftedCoord(locs_, "OutStatSMEPtflBucketsFixedEnd", 0, -1)
            End Get
        End Property
#End Region 'Private
    End Class
End Namespace
