' Registers the data entry areas of the Criteria_SME sheet in shiftedLocs_, each under the name of
' its first cell. The NACE codes area is the only one with an end name: it runs from
' statDataSMENACECodesStart unshifted to statDataSMENACECodesEnd shifted by -1 in the second
' offset. The ten MVD entries have no end name, so each pair uses its start coordinate at both
' ends and covers a single position. FirstCell, LastCell and RefCell read the statDataSME frame
' names without a shift.
Imports VBAdaptor.PcmTypes

Namespace DataModel.Locations
    Public Class LocationsCriteriaSME
        Inherits LocationsBase

        Public Overrides ReadOnly Property SheetName() As String
            Get
                Return "Criteria_SME"
            End Get

        End Property
        Public Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEFirstCell", 0, 0)
            End Get
        End Property

        Public Overrides ReadOnly Property FirstCellName() As String
            Get
                Return "statDataSMEFirstCell"
            End Get
        End Property


        Public Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMELastCell", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Uses the same name and zero shift as FirstCell, so RefCell equals FirstCell.
        ''' </summary>
        Public Overrides ReadOnly Property RefCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEFirstCell", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Unshifted, so the named start cell is itself the first position of the area.
        ''' </summary>
        Protected Overridable ReadOnly Property NACECodesStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMENACECodesStart", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' The -1 stops the area one step before the end name itself. If the end name sits right
        ''' after the start, start and end coincide and the area is one position.
        ''' </summary>
        Protected Overridable ReadOnly Property NACECodesEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMENACECodesEnd", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' Each MVD start property reads one name unshifted. No matching end property exists,
        ''' because the constructor repeats the start.
        ''' </summary>
        Protected Overridable ReadOnly Property MVDUKStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEMVDUKStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property MVDNEDStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEMVDNEDStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property MVDIRLStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEMVDIRLStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property MVDITAStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEMVDITAStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property MVDPORStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEMVDPORStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property MVDBELStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEMVDBELStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property MVDFRAStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEMVDFRAStart", 0, 0)
            End Get
        End Property


        Protected Overridable ReadOnly Property MVDGERStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEMVDGERStart", 0, 0)
            End Get
        End Property


        Protected Overridable ReadOnly Property MVDGREStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEMVDGREStart", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property MVDESPStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataSMEMVDESPStart", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Must run after MyBase.New has filled locs_, because every property below reads it.
        ''' </summary>
        Public Sub New(ByVal _el As ExcelLocation)
            MyBase.New(_el)
            Me.shiftedLocs_.Add("statDataSMENACECodesStart", New CoordinatePair(Me.NACECodesStart, Me.NACECodesEnd))
            ' Passing the same coordinate twice makes a one-position area. The MVD keys are added
            ' in a different order from the property declarations, which has no effect on keyed
            ' lookup.
            Me.shiftedLocs_.Add("statDataSMEMVDESPStart", New CoordinatePair(Me.MVDESPStart, Me.MVDESPStart))
            Me.shiftedLocs_.Add("statDataSMEMVDIRLStart", New CoordinatePair(Me.MVDIRLStart, Me.MVDIRLStart))
            Me.shiftedLocs_.Add("statDataSMEMVDNEDStart", New CoordinatePair(Me.MVDNEDStart, Me.MVDNEDStart))
            Me.shiftedLocs_.Add("statDataSMEMVDPORStart", New CoordinatePair(Me.MVDPORStart, Me.MVDPORStart))
            Me.shiftedLocs_.Add("statDataSMEMVDUKStart", New CoordinatePair(Me.MVDUKStart, Me.MVDUKStart))
            Me.shiftedLocs_.Add("statDataSMEMVDITAStart", New CoordinatePair(Me.MVDITAStart, Me.MVDITAStart))
            Me.shiftedLocs_.Add("statDataSMEMVDBELStart", New CoordinatePair(Me.MVDBELStart, Me.MVDBELStart))
            Me.shiftedLocs_.Add("statDataSMEMVDFRAStart", New CoordinatePair(Me.MVDFRAStart, Me.MVDFRAStart))
            Me.shiftedLocs_.Add("statDataSMEMVDGERStart", New CoordinatePair(Me.MVDGERStart, Me.MVDGERStart))
            ' Eleven entries in all: one ranged NACE area and ten single-position MVD areas. A
            ' repeated key here would make Add throw ArgumentException.
            Me.shiftedLocs_.Add("statDataSMEMVDGREStart", New CoordinatePair(Me.MVDGREStart, Me.MVDGREStart))


        End Sub


    End Class

End Namespace
