' Registers the two data entry areas of the Criteria_PD sheet, input and output, each keyed in
' shiftedLocs_ by its start name. The frame comes from statDataPDFirstCell and statDataPDLastCell,
' both used unshifted. Each area runs from its start name unshifted to its end name shifted by -1
' in the second offset, so it stops one step short of the end name.
Imports VBAdaptor.PcmTypes

Namespace DataModel.Locations
#Region "Criteria locations"
    Public Class LocationsCriteriaPD
        Inherits LocationsBase

        Public Overrides ReadOnly Property SheetName() As String
            Get
                Return "Criteria_PD"
            End Get

        End Property
        Public Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataPDFirstCell", 0, 0)
            End Get
        End Property

        Public Overrides ReadOnly Property FirstCellName() As String
            Get
                Return "statDataPDFirstCell"
            End Get
        End Property


        Public Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataPDLastCell", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Uses the same name and zero shift as FirstCell, so both return equal coordinates.
        ''' </summary>
        Public Overrides ReadOnly Property RefCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataPDFirstCell", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property PDInputStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataPDInputStart", 0, 0)
            End Get
        End Property
        ''' <summary>
        ''' The -1 keeps the end name's own position outside the area.
        ''' </summary>
        Protected Overridable ReadOnly Property PDInputEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataPDInputEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property PDOutputStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataPDOutputStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property PDOutputEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "statDataPDOutputEnd", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' Must run after MyBase.New has filled locs_, because every property read here needs it.
        ''' Once this finishes, Item("statDataPDInputStart") returns the input area.
        ''' </summary>
        Public Sub New(ByVal _el As ExcelLocation)
            MyBase.New(_el)
            Me.shiftedLocs_.Add("statDataPDInputStart", New CoordinatePair(Me.PDInputStart, Me.PDInputEnd))
            Me.shiftedLocs_.Add("statDataPDOutputStart", New CoordinatePair(Me.PDOutputStart, Me.PDOutputEnd))
        End Sub
    End Class
#End Region

End Namespace
