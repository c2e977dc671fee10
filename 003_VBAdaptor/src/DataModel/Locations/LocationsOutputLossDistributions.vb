' Registers six areas of the Distribution Outputs sheet: the default count, the default amount and
' four loss areas. Each is bounded by a name and the same name with End appended. The area leaves
' out both by starting at the name shifted by 1 and ending at the End name shifted by -1 in the
' first offset. FirstCell and RefCell read out_number, and LastCell reads out_BaseLossEnd, all
' without a shift.
Imports VBAdaptor.PcmTypes

Namespace DataModel.Locations
    Public Class LocationsOutputLossDistributions
        Inherits LocationsBase

        Public Overrides ReadOnly Property FirstCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_number", 0, 0)

            End Get

        End Property
        Public Overrides ReadOnly Property FirstCellName() As String
            Get
                Return "out_number"
            End Get

        End Property

        ''' <summary>
        ''' Unshifted, so LastCell is the end marker itself, one step beyond the last position of
        ''' the out_BaseLoss area.
        ''' </summary>
        Public Overrides ReadOnly Property LastCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_BaseLossEnd", 0, 0)

            End Get

        End Property


        Public Overrides ReadOnly Property SheetName() As String
            Get
                Return "Distribution Outputs"
            End Get
        End Property
        Public Overrides ReadOnly Property RefCell() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_number", 0, 0)
            End Get
        End Property

#Region "Distribution locations"
        Protected Overridable ReadOnly Property DefaultNumberStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_number", 1, 0)
            End Get
        End Property
        ''' <summary>
        ''' Example: out_number at (0, 0) and out_numberEnd at (101, 0) give an area from (1, 0) to
        ''' (100, 0), which is 100 positions. If out_numberEnd sits directly after out_number, the
        ''' start comes out one step past the end.
        ''' </summary>
        Protected Overridable ReadOnly Property DefaultNumberEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_numberEnd", -1, 0)
            End Get
        End Property

        ''' <summary>
        ''' These read out_DefaultAmount and out_DefaultAmountEnd, whatever the property names say.
        ''' </summary>
        Protected Overridable ReadOnly Property DefaultNotionalStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_DefaultAmount", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property DefaultNotionalEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_DefaultAmountEnd", -1, 0)
            End Get
        End Property


        ''' <summary>
        ''' The three rated loss areas follow the same start and end pattern as the default count.
        ''' </summary>
        Protected Overridable ReadOnly Property AAAlossStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AAALoss", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property AAALossEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AAALossEnd", -1, 0)
            End Get
        End Property


        Protected Overridable ReadOnly Property AAlossStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AALoss", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property AALossEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_AALossEnd", -1, 0)
            End Get
        End Property


        Protected Overridable ReadOnly Property AlossStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_ALoss", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property ALossEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_ALossEnd", -1, 0)
            End Get
        End Property


        ''' <summary>
        ''' The BBB-named properties read out_BaseLoss and out_BaseLossEnd, and the constructor keys
        ''' this area as out_BaseLoss.
        ''' </summary>
        Protected Overridable ReadOnly Property BBBlossStart() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_BaseLoss", 1, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property BBBLossEnd() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "out_BaseLossEnd", -1, 0)
            End Get
        End Property


        ''' <summary>
        ''' Must run after MyBase.New has filled locs_. The six keys must stay distinct, because Add
        ''' throws ArgumentException on a repeat.
        ''' </summary>
        Public Sub New(ByVal _el As ExcelLocation)
            MyBase.New(_el)
            With Me.shiftedLocs_
                ' Keys are the named cells that head each area. out_number is also FirstCellName,
                ' so Item(FirstCellName) gives the out_number area.
                .Add("out_AAALoss", New CoordinatePair(Me.AAAlossStart, Me.AAALossEnd))
                .Add("out_AALoss", New CoordinatePair(Me.AAlossStart, Me.AALossEnd))
                .Add("out_ALoss", New CoordinatePair(Me.AlossStart, Me.ALossEnd))
                .Add("out_BaseLoss", New CoordinatePair(Me.BBBlossStart, Me.BBBLossEnd))
                .Add("out_DefaultAmount", New CoordinatePair(Me.DefaultNotionalStart, Me.DefaultNotionalEnd))
                ' Added last, but the order has no effect on lookup by key.
                .Add("out_number", New CoordinatePair(Me.DefaultNumberStart, Me.DefaultNumberEnd))
            End With
        End Sub
#End Region

    End Class

End Namespace
