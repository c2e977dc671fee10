' Registers the five data entry areas of the Criteria_RR sheet, each stored in shiftedLocs_ under
' the name of its start cell. Every area pairs its start name, unshifted, with its end name
' shifted by -1 in the second offset, so the end name marks the position just past the area.
' FirstCell, LastCell and RefCell read statDataRRFirstCell and statDataRRLastCell without a shift.
Imports VBAdaptor.PcmTypes

Namespace DataModel.Locations
    Public Class LocationsCriteriaRR
        Inherits LocationsBase

        Public Overrides ReadOnly Property SheetName() As String
            Get
                Return "Criteria_RR"
            End Get

        End Property
        Public Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRFirstCell", 0, 0)
            End Get
        End Property

        Public Overrides ReadOnly Property FirstCellName() As String
            Get
                Return "statDataRRFirstCell"
            End Get
        End Property


        Public Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRLastCell", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Returns the same coordinate as FirstCell.
        ''' </summary>
        Public Overrides ReadOnly Property RefCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRFirstCell", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Start names are read as they are, so the named cell is the first position of its area.
        ''' </summary>
        Protected Overridable ReadOnly Property RRABSSeniorStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRABSSeniorStart", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Example: if statDataRRABSSeniorStart resolves to (5, 2) and statDataRRABSSeniorEnd to
        ''' (5, 9), the shifts 0 and -1 give a pair running from (5, 2) to (5, 8).
        ''' </summary>
        Protected Overridable ReadOnly Property RRABSSeniorEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRABSSeniorEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property RRABSNonSeniorStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRABSNonSeniorStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property RRABSNonSeniorEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRABSNonSeniorEnd", 0, -1)
            End Get
        End Property


        Protected Overridable ReadOnly Property RRCorpStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRCorpStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property RRCorpEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRCorpEnd", 0, -1)
            End Get
        End Property


        Protected Overridable ReadOnly Property RRMVDCMCLStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRMVDCMCLStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property RRMVDCMCLEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRMVDCMCLEnd", 0, -1)
            End Get
        End Property


        Protected Overridable ReadOnly Property RRRatingStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRRatingStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property RRRatingEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataRRRatingEnd", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' Must follow MyBase.New, which fills locs_. Each Add throws ArgumentException if its key
        ''' is already present, so the five keys must stay distinct.
        ''' </summary>
        Public Sub New(ByVal _el As ExcelLocation)
            MyBase.New(_el)
            Me.shiftedLocs_.Add("statDataRRABSSeniorStart", New CoordinatePair(Me.RRABSSeniorStart, Me.RRABSSeniorEnd))
            Me.shiftedLocs_.Add("statDataRRABSNonSeniorStart", New CoordinatePair(Me.RRABSNonSeniorStart, Me.RRABSNonSeniorEnd))
            ' Each key equals the start name read by the matching property, so callers look an
            ' area up by the name of its first cell.
            Me.shiftedLocs_.Add("statDataRRCorpStart", New CoordinatePair(Me.RRCorpStart, Me.RRCorpEnd))
            Me.shiftedLocs_.Add("statDataRRMVDCMCLStart", New CoordinatePair(Me.RRMVDCMCLStart, Me.RRMVDCMCLEnd))
            Me.shiftedLocs_.Add("statDataRRRatingStart", New CoordinatePair(Me.RRRatingStart, Me.RRRatingEnd))
        End Sub
    End Class
End Namespace
