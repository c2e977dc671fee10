' Locates the named cells and cell ranges on two workbook sheets, with one class per sheet. Each
' class hands its ExcelLocation to LocationsBase, whose locs_ table of named coordinates every
' property then reads. Each property passes an anchor name and two offsets to
' pvUtilities.GetShiftedCoord. The constructors then evaluate those properties and record
' start/end CoordinatePairs in shiftedLocs_, so locs_ must already be filled by the base
' constructor when the Add calls run. Several end properties share one closing anchor and differ
' only by offset, so a whole group of tables is placed relative to a single cell.
Namespace DataModel.Locations
#Region " Locations Classes "
#Region "Locations For Simulation Output Tab "

''' <summary>
''' Cell map for the "Simulation Summary" sheet. The entries in shiftedLocs_ are computed once, in
''' the constructor, from the protected coordinate properties below. Changing an anchor name or an
''' offset in a property therefore changes the registered pair as well.
''' </summary>
Public Class LocationsOutputSimulationSummary
    Inherits LocationsBase

#Region "Constructors"
    ''' <summary>
    ''' The base constructor runs first and provides locs_, which every property below reads. Only
    ''' after that can the properties be evaluated and their results stored. Because the properties
    ''' are Overridable, a subclass override is the one invoked here, and it runs before that
    ''' subclass's own constructor body.
    ''' </summary>
    Public Sub New(ByVal _el As ExcelLocation)
        MyBase.New(_el)
        ' The key matches the starting anchor name, but the pair spans both anchors: the start
        ' comes from "Notes_RatingStart" with offsets (0, 1) and the end from "Notes_RatingEnd"
        ' with offsets (0, -1).
        Me.shiftedLocs_.Add("Notes_RatingStart", New PcmTypes.CoordinatePair(Me.LossDefaultTableStart, Me.LossDefaultTableEnd))
        Me.shiftedLocs_.Add("Foreclosed_Ratings_Start", New PcmTypes.CoordinatePair(Me.Foreclosed_Ratings_Start, Me.Foreclosed_Ratings_End))
        ' Single-cell entries such as the timestamp and the two version cells store the same
        ' coordinate as both start and end of the pair. Consumers then treat each one as a
        ' one-cell range.
        Me.shiftedLocs_.Add("SimSumTimeStamp", New PcmTypes.CoordinatePair(Me.TimeStamp, Me.TimeStamp))
        Me.shiftedLocs_.Add("SimSumResiEMEAversion", New PcmTypes.CoordinatePair(Me.ResiEMEAVersion, Me.ResiEMEAVersion))
        Me.shiftedLocs_.Add("SimSumPCMversion", New PcmTypes.CoordinatePair(Me.PCMVersion, Me.PCMVersion))
        ' Several keys here are identical to the anchor names their property reads from locs_. For
        ' example, "CFI_CureRate" in shiftedLocs_ holds the locs_ cell "CFI_CureRate" after it is
        ' shifted by (0, 1), not the raw anchor.
        Me.shiftedLocs_.Add("CFI_CureRate", New PcmTypes.CoordinatePair(Me.CureRate, Me.CureRate))
        ' These three ranges, like InputRRR, start below their own anchor at offsets (1, 0). They
        ' all end relative to the shared "CFI_DelinquencyMultiplesEnd" anchor, so moving that
        ' anchor moves every one of their end cells together.
        Me.shiftedLocs_.Add("CFI_CRTiers", New PcmTypes.CoordinatePair(Me.TieredCRStart, Me.TieredCREnd))
        Me.shiftedLocs_.Add("CFI_CuredRDR", New PcmTypes.CoordinatePair(Me.CuredRDRStart, Me.CuredRDREnd))
        Me.shiftedLocs_.Add("CFI_InputRDR", New PcmTypes.CoordinatePair(Me.InputRDRStart, Me.InputRDREnd))
        Me.shiftedLocs_.Add("CFI_InputRRR", New PcmTypes.CoordinatePair(Me.InputRRRStart, Me.InputRRREnd))
        ' The DTV table and its base and stress sub-ranges all close against the "CFI_DTVEnd"
        ' anchor. Their end offsets run from -1 to -6, as traced at the matching properties below.
        Me.shiftedLocs_.Add("CFI_DTVStart", New PcmTypes.CoordinatePair(Me.DTV_Start, Me.DTV_End))
        Me.shiftedLocs_.Add("CFI_DTV_Base", New PcmTypes.CoordinatePair(Me.CFI_DTV_BaseStart, Me.CFI_DTV_BaseEnd))
        Me.shiftedLocs_.Add("CFI_DTV_Stress1", New PcmTypes.CoordinatePair(Me.CFI_DTV_Stress1Start, Me.CFI_DTV_Stress1End))
        Me.shiftedLocs_.Add("CFI_DTV_Stress2", New PcmTypes.CoordinatePair(Me.CFI_DTV_Stress2Start, Me.CFI_DTV_Stress2End))
        ' The year-one cells for each stress are single cells, each taken at offsets (0, 1) from
        ' its own anchor.
        Me.shiftedLocs_.Add("CFI_DTVYearOneHC_Stress1", New PcmTypes.CoordinatePair(Me.DTVYearOneHC_Stress1, Me.DTVYearOneHC_Stress1))
        Me.shiftedLocs_.Add("CFI_DTVYearOneHC_Stress2", New PcmTypes.CoordinatePair(Me.DTVYearOneHC_Stress2, Me.DTVYearOneHC_Stress2))
        Me.shiftedLocs_.Add("CFI_DTV_BaseMonths", New PcmTypes.CoordinatePair(Me.CFI_DTV_BaseMonthsStart, Me.CFI_DTV_BaseMonthsEnd))
        Me.shiftedLocs_.Add("CFI_DTV_Stress1Months", New PcmTypes.CoordinatePair(Me.CFI_DTV_Stress1MonthsStart, Me.CFI_DTV_Stress1MonthsEnd))
        Me.shiftedLocs_.Add("CFI_DTV_Stress2Months", New PcmTypes.CoordinatePair(Me.CFI_DTV_Stress2MonthsStart, Me.CFI_DTV_Stress2MonthsEnd))
        Me.shiftedLocs_.Add("CFI_CPRAss_BaseCase", New PcmTypes.CoordinatePair(Me.CPRAss_BaseCase, Me.CPRAss_BaseCase))
        Me.shiftedLocs_.Add("CFI_CPRAss_StressedCase", New PcmTypes.CoordinatePair(Me.CPRAss_StressedCase, Me.CPRAss_StressedCase))
        ' The end of the high-prepayments range is computed from "CFI_PrepaymentsMultiplesEnd"
        ' with offsets (0, -1), not from an anchor of its own.
        Me.shiftedLocs_.Add("CFI_HighPrepayments", New PcmTypes.CoordinatePair(Me.HighPrepaymentsStart, Me.HighPrepaymentsEnd))
        Me.shiftedLocs_.Add("CFI_Time_To_Recovery", New PcmTypes.CoordinatePair(Me.CFI_Time_To_Recovery, Me.CFI_Time_To_Recovery))
        Me.shiftedLocs_.Add("CFI_RecLagStart", New PcmTypes.CoordinatePair(Me.RecLagStart, Me.RecLagEnd))
        Me.shiftedLocs_.Add("CFI_RecVectorStart", New PcmTypes.CoordinatePair(Me.RecVectorStart, Me.RecVectorEnd))
        Me.shiftedLocs_.Add("CFI_WAGrtr12m_Deli", New PcmTypes.CoordinatePair(Me.WAGrtr12m_Deli, Me.WAGrtr12m_Deli))
        Me.shiftedLocs_.Add("CFI_Foreclosed", New PcmTypes.CoordinatePair(Me.Foreclosed, Me.Foreclosed))
        Me.shiftedLocs_.Add("SimSumPerformingNotional", New PcmTypes.CoordinatePair(Me.SimSumPerformingNotional, Me.SimSumPerformingNotional))
        Me.shiftedLocs_.Add("SimSumForeclosedNotional", New PcmTypes.CoordinatePair(Me.SimSumForeclosedNotional, Me.SimSumForeclosedNotional))
        ' DelinquencyMultiplesEnd resolves to the same coordinate as CuredRDREnd, since both use
        ' "CFI_DelinquencyMultiplesEnd" with (0, -1).
        Me.shiftedLocs_.Add("CFI_DelinquencyMultiplesStart", New PcmTypes.CoordinatePair(Me.DelinquencyMultiplesStart, Me.DelinquencyMultiplesEnd))
    End Sub
#End Region

#Region "SimSummary locations"


    ''' <summary>
    ''' The first cell is the "SimSummaryFirstCell" anchor taken with zero offsets.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "SimSummaryFirstCell", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' This must stay equal to the key that FirstCell looks up in locs_, so that code working by
    ''' name and code working by coordinate agree.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCellName() As String
        Get
            Return "SimSummaryFirstCell"
        End Get
    End Property
    ''' <summary>
    ''' The last cell is the "SimSummaryLastCell" anchor, unshifted.
    ''' </summary>
    Public Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "SimSummaryLastCell", 0, 0)
        End Get
    End Property

    Public Overrides ReadOnly Property SheetName() As String
        Get
            Return "Simulation Summary"
        End Get
    End Property

    ''' <summary>
    ''' The reference cell reads the same anchor with the same zero offsets as FirstCell, so the two
    ''' always return equal coordinates.
    ''' </summary>
    Public Overrides ReadOnly Property RefCell() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "SimSummaryFirstCell", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' The start of the loss/default table lies at offsets (0, 1) from "Notes_RatingStart"; its
    ''' end, in the next property, lies at (0, -1) from "Notes_RatingEnd". Both anchors sit just
    ''' outside the range they bound.
    ''' </summary>
    Protected ReadOnly Property LossDefaultTableStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "Notes_RatingStart", 0, 1)
        End Get
    End Property
    Protected ReadOnly Property LossDefaultTableEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "Notes_RatingEnd", 0, -1)
        End Get
    End Property
    ''' <summary>
    ''' Same pattern as the loss/default table: the start at (0, 1) from its anchor and the end at
    ''' (0, -1) from the closing anchor.
    ''' </summary>
    Protected ReadOnly Property Foreclosed_Ratings_Start() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "Foreclosed_Ratings_Start", 0, 1)
        End Get
    End Property
    Protected ReadOnly Property Foreclosed_Ratings_End() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "Foreclosed_Ratings_End", 0, -1)
        End Get
    End Property
    Protected ReadOnly Property TimeStamp() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "SimSumTimeStamp", 0, 0)
        End Get
    End Property
    Protected ReadOnly Property PCMVersion() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "SimSumPCMversion", 0, 0)
        End Get
    End Property
    Protected ReadOnly Property ResiEMEAVersion() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "SimSumResiEMEAversion", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' The timing range shifts along the first offset instead: +1 from "DefaultTimingDist" for the
    ''' start, -1 from "DefaultTimingDistEnd" for the end.
    ''' </summary>
    Protected Overridable ReadOnly Property TimingStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "DefaultTimingDist", 1, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property TimingEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "DefaultTimingDistEnd", -1, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property CureRate() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_CureRate", 0, 1)
        End Get
    End Property
    ''' <summary>
    ''' Starts of the tables that share the delinquency end anchor use offsets (1, 0) from their own
    ''' anchor.
    ''' </summary>
    Protected Overridable ReadOnly Property TieredCRStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_CRTiers", 1, 0)
        End Get
    End Property
    ''' <summary>
    ''' Ends measured back from "CFI_DelinquencyMultiplesEnd" by the second offset are: -1 for
    ''' CuredRDR (and DelinquencyMultiplesEnd), -2 for TieredCR, -3 for InputRRR and -4 for
    ''' InputRDR. If the anchor's second coordinate were 20, these ends would fall at 19, 18, 17 and
    ''' 16.
    ''' </summary>
    Protected Overridable ReadOnly Property TieredCREnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DelinquencyMultiplesEnd", 0, -2)
        End Get
    End Property
    Protected Overridable ReadOnly Property CuredRDRStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_CuredRDR", 1, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property CuredRDREnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DelinquencyMultiplesEnd", 0, -1)
        End Get
    End Property
    Protected Overridable ReadOnly Property InputRDRStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_InputRDR", 1, 0)
        End Get
    End Property
    ''' <summary>
    ''' InputRDR ends furthest back from the shared anchor, at -4, one step before InputRRR's -3.
    ''' </summary>
    Protected Overridable ReadOnly Property InputRDREnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DelinquencyMultiplesEnd", 0, -4)
        End Get
    End Property
    Protected Overridable ReadOnly Property InputRRRStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_InputRRR", 1, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property InputRRREnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DelinquencyMultiplesEnd", 0, -3)
        End Get
    End Property
    ''' <summary>
    ''' The DTV block starts at (0, 1) from "CFI_DTVStart" and ends at (0, -1) from "CFI_DTVEnd".
    ''' </summary>
    Protected Overridable ReadOnly Property DTV_Start() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTVStart", 0, 1)
        End Get
    End Property
    Protected Overridable ReadOnly Property DTV_End() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTVEnd", 0, -1)
        End Get
    End Property
    Protected Overridable ReadOnly Property CFI_DTV_BaseStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTV_Base", 1, 0)
        End Get
    End Property
    ''' <summary>
    ''' Base, stress and month ranges all end relative to "CFI_DTVEnd". Second offsets: BaseMonths
    ''' -6, Base -5, Stress1Months -4, Stress1 -3, Stress2Months -2, Stress2 -1. With an anchor
    ''' second coordinate of 30, the ends fall at 24, 25, 26, 27, 28 and 29 respectively.
    ''' </summary>
    Protected Overridable ReadOnly Property CFI_DTV_BaseEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTVEnd", 0, -5)
        End Get
    End Property
    Protected Overridable ReadOnly Property CFI_DTV_Stress1Start() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTV_Stress1", 1, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property CFI_DTV_Stress1End() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTVEnd", 0, -3)
        End Get
    End Property
    Protected Overridable ReadOnly Property CFI_DTV_Stress2Start() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTV_Stress2", 1, 0)
        End Get
    End Property
    ''' <summary>
    ''' At -1 from "CFI_DTVEnd", this end is the same coordinate as DTV_End.
    ''' </summary>
    Protected Overridable ReadOnly Property CFI_DTV_Stress2End() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTVEnd", 0, -1)
        End Get
    End Property
    ''' <summary>
    ''' Each months range starts at (1, 0) from its own anchor, like the base and stress ranges.
    ''' </summary>
    Protected Overridable ReadOnly Property CFI_DTV_BaseMonthsStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTV_BaseMonths", 1, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property CFI_DTV_BaseMonthsEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTVEnd", 0, -6)
        End Get
    End Property
    Protected Overridable ReadOnly Property CFI_DTV_Stress1MonthsStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTV_Stress1Months", 1, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property CFI_DTV_Stress1MonthsEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTVEnd", 0, -4)
        End Get
    End Property
    Protected Overridable ReadOnly Property CFI_DTV_Stress2MonthsStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTV_Stress2Months", 1, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property CFI_DTV_Stress2MonthsEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTVEnd", 0, -2)
        End Get
    End Property
    Protected Overridable ReadOnly Property DTVYearOneHC_Stress1() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTVYearOneHC_Stress1", 0, 1)
        End Get
    End Property
    Protected Overridable ReadOnly Property DTVYearOneHC_Stress2() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DTVYearOneHC_Stress2", 0, 1)
        End Get
    End Property
    ''' <summary>
    ''' Both prepayment-rate assumption cells are single cells at (0, 1) from their labelled
    ''' anchors.
    ''' </summary>
    Protected Overridable ReadOnly Property CPRAss_BaseCase() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_CPRAss_BaseCase", 0, 1)
        End Get
    End Property
    Protected Overridable ReadOnly Property CPRAss_StressedCase() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_CPRAss_StressedCase", 0, 1)
        End Get
    End Property
    ''' <summary>
    ''' These ends are measured back from "CFI_PrepaymentsMultiplesEnd": -1 here and -2 for the
    ''' empirical end. HighPrepaymentsEnd also uses -1, so it returns the same coordinate as this
    ''' property.
    ''' </summary>
    Protected Overridable ReadOnly Property Prepayments_ABSEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_PrepaymentsMultiplesEnd", 0, -1)
        End Get
    End Property
    Protected Overridable ReadOnly Property Prepayments_EmpiricalEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_PrepaymentsMultiplesEnd", 0, -2)
        End Get
    End Property
    ''' <summary>
    ''' The high-prepayments range starts at (1, 0) from its own anchor but ends at the shared
    ''' prepayments end anchor.
    ''' </summary>
    Protected Overridable ReadOnly Property HighPrepaymentsStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_HighPrepayments", 1, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property HighPrepaymentsEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_PrepaymentsMultiplesEnd", 0, -1)
        End Get
    End Property
    ''' <summary>
    ''' The low-prepayments range keeps separate start and end anchors, with offsets (0, 1) and (0,
    ''' -1).
    ''' </summary>
    Protected Overridable ReadOnly Property LowPrepaymentsStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_LowPrepaymentsStart", 0, 1)
        End Get
    End Property
    Protected Overridable ReadOnly Property LowPrepaymentsEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_LowPrepaymentsEnd", 0, -1)
        End Get
    End Property
    Protected Overridable ReadOnly Property CFI_Time_To_Recovery() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_Time_To_Recovery", 0, 1)
        End Get
    End Property
    ''' <summary>
    ''' These two single cells sit at (0, 1) from their respective anchors.
    ''' </summary>
    Protected Overridable ReadOnly Property WACP() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "WAC_Comp_Prepayments", 0, 1)
        End Get
    End Property
    Protected Overridable ReadOnly Property WACD() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "WAC_Comp_Defaults", 0, 1)
        End Get
    End Property
    ''' <summary>
    ''' The recovery lag and recovery vector ranges each use their own start/end anchor pair, with
    ''' offsets (0, 1) and (0, -1).
    ''' </summary>
    Protected Overridable ReadOnly Property RecLagStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_RecLagStart", 0, 1)
        End Get
    End Property
    Protected Overridable ReadOnly Property RecLagEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_RecLagEnd", 0, -1)
        End Get
    End Property
    Protected Overridable ReadOnly Property RecVectorStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_RecVectorStart", 0, 1)
        End Get
    End Property
    Protected Overridable ReadOnly Property RecVectorEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_RecVectorEnd", 0, -1)
        End Get
    End Property
    Protected Overridable ReadOnly Property WAGrtr12m_Deli() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_WAGrtr12m_Deli", 0, 1)
        End Get
    End Property
    Protected Overridable ReadOnly Property Foreclosed() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_Foreclosed", 0, 1)
        End Get
    End Property
    ''' <summary>
    ''' The two notional cells are read at their anchor with zero offsets, so the registered pair
    ''' equals the locs_ entry itself.
    ''' </summary>
    Protected Overridable ReadOnly Property SimSumPerformingNotional() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "SimSumPerformingNotional", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property SimSumForeclosedNotional() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "SimSumForeclosedNotional", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' The delinquency multiples range runs from (0, 1) past its start anchor to (0, -1) before its
    ''' end anchor. That end anchor is the same one that bounds the RDR, RRR and tier ranges above.
    ''' </summary>
    Protected Overridable ReadOnly Property DelinquencyMultiplesStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DelinquencyMultiplesStart", 0, 1)
        End Get
    End Property
    Protected Overridable ReadOnly Property DelinquencyMultiplesEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CFI_DelinquencyMultiplesEnd", 0, -1)
        End Get
    End Property

#End Region

End Class
#End Region

#Region "Locations For Parameter ABS Tab"
''' <summary>
''' Cell map for the "ABS Parameters" sheet. The constructor registers the single cells of one group
''' first, then the correlation base, region and country ranges, and finally the sector ranges. All
''' of them are computed from locs_ through the properties below.
''' </summary>
Public Class LocationsParametersABS
    Inherits LocationsBase

    ''' <summary>
    ''' MyBase.New must fill locs_ before the Add calls, because every property evaluated here reads
    ''' from it.
    ''' </summary>
    Public Sub New(ByVal _el As ExcelLocation)

        MyBase.New(_el)
        ' Each of these is a single cell stored as a pair whose start and end are the same
        ' coordinate, which its property reads at zero offsets.
        Me.shiftedLocs_.Add("OCUCorrelStressABS", New PcmTypes.CoordinatePair(Me.OCUCorrelStress, Me.OCUCorrelStress))
        Me.shiftedLocs_.Add("OCURatingStressABS", New PcmTypes.CoordinatePair(Me.OCURatingStress, Me.OCURatingStress))
        Me.shiftedLocs_.Add("OCURRStressABS", New PcmTypes.CoordinatePair(Me.OCURRStress, Me.OCURRStress))
        Me.shiftedLocs_.Add("OCUMinNumIssuersABS", New PcmTypes.CoordinatePair(Me.OCUMinNumIssuers, Me.OCUMinNumIssuers))
        Me.shiftedLocs_.Add("OCUSelectionBasisABS", New PcmTypes.CoordinatePair(Me.OCUSelectionBasis, Me.OCUSelectionBasis))
        Me.shiftedLocs_.Add("OCUIssSizeThresABS", New PcmTypes.CoordinatePair(Me.OCUIssSizeThres, Me.OCUIssSizeThres))
        Me.shiftedLocs_.Add("OCUAggNtlThresholdABS", New PcmTypes.CoordinatePair(Me.OCUAggNtlThreshold, Me.OCUAggNtlThreshold))

        ' Each range's key is the start anchor name. The start uses that anchor unshifted (0, 0),
        ' while the end comes from the matching "End" anchor at (0, -1).
        Me.shiftedLocs_.Add("GlobalBaseABSStart", New PcmTypes.CoordinatePair(Me.GlobalBaseStart, Me.GlobalBaseEnd))
        Me.shiftedLocs_.Add("EmergingMarketBaseABSStart", New PcmTypes.CoordinatePair(Me.EmergingMarketBaseStart, Me.EmergingMarketBaseEnd))
        Me.shiftedLocs_.Add("RegionABSStart", New PcmTypes.CoordinatePair(Me.RegionStart, Me.RegionEnd))
        Me.shiftedLocs_.Add("CountryABSStart", New PcmTypes.CoordinatePair(Me.CountryStart, Me.CountryEnd))

        ' Sector and sub-sector ranges follow the same rule: start at the anchor, end one step
        ' back along the second offset from the end anchor.
        Me.shiftedLocs_.Add("ABSGlobSectorStart", New PcmTypes.CoordinatePair(Me.ABSGlobSectorStart, Me.ABSGlobSectorEnd))
        Me.shiftedLocs_.Add("ABSGlobSubSectorStart", New PcmTypes.CoordinatePair(Me.ABSGlobSubSectorStart, Me.ABSGlobSubSectorEnd))
        Me.shiftedLocs_.Add("ABSLocSectorStart", New PcmTypes.CoordinatePair(Me.ABSLocSectorStart, Me.ABSLocSectorEnd))
        Me.shiftedLocs_.Add("ABSLocSubSectorStart", New PcmTypes.CoordinatePair(Me.ABSLocSubSectorStart, Me.ABSLocSubSectorEnd))
        Me.shiftedLocs_.Add("ABSLocSubSectorVintStart", New PcmTypes.CoordinatePair(Me.ABSLocSubSectorVintStart, Me.ABSLocSubSectorVintEnd))

    End Sub

#Region " General "
    Public Overrides ReadOnly Property SheetName() As String
        Get
            Return "ABS Parameters"
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other sheet, this reads locs_ directly with no offset. A missing
    ''' "ABSCorrelationStart" key is caught and reported, and the getter then returns the initial
    ''' Nothing value instead of throwing. Exceptions of any other type still propagate.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
        Get
            Dim rVal As PcmTypes.XlCoordinate = Nothing
            Try
                rVal = Me.locs_.Item("ABSCorrelationStart")
            Catch ex As Collections.Generic.KeyNotFoundException
                pvUtilities.ReportException(ex)
            End Try
            Return rVal
        End Get
    End Property

    ''' <summary>
    ''' Must match the key that FirstCell and RefCell look up.
    ''' </summary>
    Public Overrides ReadOnly Property FirstCellName() As String
        Get
            Return "ABSCorrelationStart"
        End Get
    End Property

    ''' <summary>
    ''' Same lookup and error handling as FirstCell, using the "ABSCorrelationEnd" key.
    ''' </summary>
    Public Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
        Get
            Dim rVal As PcmTypes.XlCoordinate = Nothing
            Try
                rVal = Me.locs_.Item("ABSCorrelationEnd")
            Catch ex As Collections.Generic.KeyNotFoundException
                pvUtilities.ReportException(ex)
            End Try
            Return rVal
        End Get
    End Property
    ''' <summary>
    ''' Returns the same stored coordinate as FirstCell, with the same fallback to Nothing when the
    ''' key is absent.
    ''' </summary>
    Public Overrides ReadOnly Property RefCell() As PcmTypes.XlCoordinate
        Get
            Dim rVal As PcmTypes.XlCoordinate = Nothing
            Try
                rVal = Me.locs_.Item("ABSCorrelationStart")
            Catch ex As Collections.Generic.KeyNotFoundException
                pvUtilities.ReportException(ex)
            End Try
            Return rVal
        End Get
    End Property
#End Region

#Region " Correlation Option "
    ''' <summary>
    ''' The correlation base starts exactly at its anchor (0, 0). Its end, in the next property,
    ''' sits at (0, -1) from "GlobalBaseABSEnd".
    ''' </summary>
    Protected Overridable ReadOnly Property GlobalBaseStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "GlobalBaseABSStart", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property GlobalBaseEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "GlobalBaseABSEnd", 0, -1)
        End Get
    End Property

    Protected Overridable ReadOnly Property EmergingMarketBaseStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "EmergingMarketBaseABSStart", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property EmergingMarketBaseEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "EmergingMarketBaseABSEnd", 0, -1)
        End Get
    End Property

    ''' <summary>
    ''' The region and country ranges use the same start-at-anchor, end-one-back layout as the base
    ''' ranges.
    ''' </summary>
    Protected Overridable ReadOnly Property RegionStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "RegionABSStart", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property RegionEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "RegionABSEnd", 0, -1)
        End Get
    End Property
    Protected Overridable ReadOnly Property CountryStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CountryABSStart", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property CountryEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "CountryABSEnd", 0, -1)
        End Get
    End Property

    Protected Overridable ReadOnly Property ABSGlobSectorStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSGlobSectorStart", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property ABSGlobSectorEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSGlobSectorEnd", 0, -1)
        End Get
    End Property
    Protected Overridable ReadOnly Property ABSGlobSubSectorStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSGlobSubSectorStart", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property ABSGlobSubSectorEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSGlobSubSectorEnd", 0, -1)
        End Get
    End Property
    Protected Overridable ReadOnly Property ABSLocSectorStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSLocSectorStart", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property ABSLocSectorEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSLocSectorEnd", 0, -1)
        End Get
    End Property
    Protected Overridable ReadOnly Property ABSLocSubSectorStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSLocSubSectorStart", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property ABSLocSubSectorEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSLocSubSectorEnd", 0, -1)
        End Get
    End Property

    ''' <summary>
    ''' The vintage sub-sector range follows the same (0, 0) and (0, -1) offsets as the other sector
    ''' ranges.
    ''' </summary>
    Protected Overridable ReadOnly Property ABSLocSubSectorVintStart() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSLocSubSectorVintStart", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property ABSLocSubSectorVintEnd() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "ABSLocSubSectorVintEnd", 0, -1)
        End Get
    End Property
    ''' <summary>
    ''' Every single-cell property in this group reads its anchor at zero offsets, so what is
    ''' registered equals the stored locs_ coordinate.
    ''' </summary>
    Protected Overridable ReadOnly Property OCUCorrelStress() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OCUCorrelStressABS", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property OCURatingStress() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OCURatingStressABS", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property OCURRStress() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OCURRStressABS", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property OCUMinNumIssuers() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OCUMinNumIssuersABS", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property OCUSelectionBasis() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OCUSelectionBasisABS", 0, 0)
        End Get
    End Property
    Protected Overridable ReadOnly Property OCUIssSizeThres() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OCUIssSizeThresABS", 0, 0)
        End Get
    End Property
    ''' <summary>
    ''' This is the last single cell added to shiftedLocs_ by the constructor, under the key
    ''' "OCUAggNtlThresholdABS".
    ''' </summary>
    Protected Overridable ReadOnly Property OCUAggNtlThreshold() As PcmTypes.XlCoordinate
        Get
            Return pvUtilities.GetShiftedCoord(locs_, "OCUAggNtlThresholdABS", 0, 0)
        End Get
    End Property

#End Region

End Class
#End Region

#End Region
End Namespace
