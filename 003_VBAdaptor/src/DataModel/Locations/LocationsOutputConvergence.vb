' Builds the mean and SD areas of the Simulation Convergence sheet from its two frame names. Both
' areas start one step past out_AAAExpLoss and end one step before out_AAAExpLossEnd in the first
' offset, and they differ by one in the second offset at both ends.
Imports VBAdaptor.PcmTypes

Namespace DataModel.Locations
#Region "Output locations"
    ''' <summary>
    ''' Simulation Convergence sheet: a mean area and an SD area, framed by out_AAAExpLoss and
    ''' out_AAAExpLossEnd. Item(FirstCellName) gives the mean area.
    ''' </summary>
    Public Class LocationsOutputConvergence
        Inherits LocationsBase

        Public Overrides ReadOnly Property FirstCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AAAExpLoss", 0, 0)
            End Get
        End Property
        Public Overrides ReadOnly Property FirstCellName() As String
            Get
                Return "out_AAAExpLoss"
            End Get
        End Property

        Public Overrides ReadOnly Property LastCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AAAExpLossEnd", 0, 0)
            End Get
        End Property
        Public Overrides ReadOnly Property SheetName() As String
            Get
                Return "Simulation Convergence"
            End Get
        End Property
        ''' <summary>
        ''' Uses the same name and zero shift as FirstCell.
        ''' </summary>
        Public Overrides ReadOnly Property RefCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AAAExpLoss", 0, 0)
            End Get
        End Property

        Protected Overridable ReadOnly Property ConvergenceMeanStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AAAExpLoss", 1, 0)
            End Get
        End Property
        ''' <summary>
        ''' Example: with out_AAAExpLoss at (0, 0) and out_AAAExpLossEnd at (10, 1), the mean area
        ''' runs from (1, 0) to (9, 0) and the SD area from (1, 1) to (9, 1). The end name therefore
        ''' sits level with the SD area in the second offset.
        ''' </summary>
        Protected Overridable ReadOnly Property ConvergenceMeanEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AAAExpLossEnd", -1, -1)
            End Get
        End Property
        Protected Overridable ReadOnly Property ConvergenceSDStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AAAExpLoss", 1, 1)
            End Get
        End Property
        Protected Overridable ReadOnly Property ConvergenceSDEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AAAExpLossEnd", -1, 0)
            End Get
        End Property


        ''' <summary>
        ''' Must run after MyBase.New has filled locs_.
        ''' </summary>
        Public Sub New(ByVal _el As ExcelLocation)
            MyBase.New(_el)
            ' out_AAA_SD is only a key here, since no named cell by that name is read.
            ' Item("out_AAA_SD") returns the SD area.
            Me.shiftedLocs_.Add("out_AAAExpLoss", New CoordinatePair(Me.ConvergenceMeanStart, Me.ConvergenceMeanEnd))
            Me.shiftedLocs_.Add("out_AAA_SD", New CoordinatePair(Me.ConvergenceSDStart, Me.ConvergenceSDEnd))
        End Sub
    End Class

#End Region

End Namespace
