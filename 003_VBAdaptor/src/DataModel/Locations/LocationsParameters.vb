' Records where parameter values sit on three worksheets, "Corporate Parameters", "PF Parameters"
' and "Simulation Parameters", with one class per sheet derived from LocationsBase. Each class
' reads named coordinates from the inherited locs_ lookup and moves them with
' pvUtilities.GetShiftedCoord. Its constructor stores the results in shiftedLocs_ as
' CoordinatePair entries keyed by name. A single-value entry pairs a coordinate with itself, while
' a block entry pairs a start coordinate with an end coordinate. The SheetName, FirstCell,
' FirstCellName, LastCell and RefCell overrides give LocationsBase the bounds and anchor of each
' sheet. Every Add call comes after MyBase.New, because each pair is computed from locs_ while the
' object is being constructed.
Imports VBAdaptor.PcmTypes

Namespace DataModel.Locations
#Region "Corporate"
    ''' <summary>
    ''' Corporate sheet. It registers seven single-value entries suffixed Corp, seven matching
    ''' entries suffixed SME, and seven blocks, 21 shifted locations in all.
    ''' </summary>
    Public Class LocationsParametersCorp
        Inherits LocationsBase

        ''' <summary>
        ''' The Add calls evaluate the Overridable properties below. A derived class that overrides
        ''' one of them therefore has that override run here, before its own constructor body runs.
        ''' Such an override must not depend on fields that the derived constructor sets.
        ''' </summary>
        Public Sub New(ByVal _el As ExcelLocation)
            ' Every property read by the Add calls below looks in locs_, so the coordinates see
            ' whatever state MyBase.New leaves behind.
            MyBase.New(_el)
            ' Each single-value key is the same name that its property looks up in locs_. The pair
            ' repeats the coordinate, so start and end denote one cell, and the (0, 0) shift keeps
            ' the named position unchanged.
            shiftedLocs_.Add("OCUCorrelStressCorp", New CoordinatePair(OCUCorrelStressCorp, OCUCorrelStressCorp))
            shiftedLocs_.Add("OCURatingStressCorp", New CoordinatePair(OCURatingStressCorp, OCURatingStressCorp))
            shiftedLocs_.Add("OCURRStressCorp", New CoordinatePair(OCURRStressCorp, OCURRStressCorp))
            shiftedLocs_.Add("OCUMinNumIssuersCorp", New CoordinatePair(OCUMinNumIssuersCorp, OCUMinNumIssuersCorp))
            shiftedLocs_.Add("OCUSelectionBasisCorp", New CoordinatePair(OCUSelectionBasisCorp, OCUSelectionBasisCorp))
            shiftedLocs_.Add("OCUIssSizeThresCorp", New CoordinatePair(OCUIssSizeThresCorp, OCUIssSizeThresCorp))
            ' The key text matches the name that OCUAggNtlthresholdCorp looks up in locs_, capital
            ' T included, even though the property itself is spelled with a lower-case t.
            shiftedLocs_.Add("OCUAggNtlThresholdCorp", New CoordinatePair(OCUAggNtlthresholdCorp, OCUAggNtlthresholdCorp))

            ' The SME entries mirror the Corp entries one for one, and each reads its own
            ' SME-named location.
            shiftedLocs_.Add("OCUCorrelStressSME", New CoordinatePair(OCUCorrelStressSME, OCUCorrelStressSME))
            shiftedLocs_.Add("OCURatingStressSME", New CoordinatePair(OCURatingStressSME, OCURatingStressSME))
            shiftedLocs_.Add("OCURRStressSME", New CoordinatePair(OCURRStressSME, OCURRStressSME))
            shiftedLocs_.Add("OCUMinNumIssuersSME", New CoordinatePair(OCUMinNumIssuersSME, OCUMinNumIssuersSME))
            shiftedLocs_.Add("OCUSelectionBasisSME", New CoordinatePair(OCUSelectionBasisSME, OCUSelectionBasisSME))
            shiftedLocs_.Add("OCUIssSizeThresSME", New CoordinatePair(OCUIssSizeThresSME, OCUIssSizeThresSME))
            shiftedLocs_.Add("OCUAggNtlThresholdSME", New CoordinatePair(OCUAggNtlthresholdSME, OCUAggNtlthresholdSME))

            ' A block entry is keyed by its start name only. The pair runs from the named start,
            ' unshifted, to the named end moved by (0, -1), so the block stops one step short of
            ' the end marker along the second offset argument.
            shiftedLocs_.Add("GlobalBaseCorpStart", New CoordinatePair(GlobalBaseStart, GlobalBaseEnd))
            shiftedLocs_.Add("EmergingMarketBaseCorpStart", New CoordinatePair(EmergingMarketBaseStart, EmergingMarketBaseEnd))
            shiftedLocs_.Add("RegionCorpStart", New CoordinatePair(RegionStart, RegionEnd))
            shiftedLocs_.Add("CountryCorpStart", New CoordinatePair(CountryStart, CountryEnd))
            ' These three keys carry no Corp suffix, unlike the four blocks above. They match the
            ' exact names their Start properties look up.
            shiftedLocs_.Add("IndustrySectorStart", New CoordinatePair(IndustrySectorStart, IndustrySectorEnd))
            shiftedLocs_.Add("IndustryStart", New CoordinatePair(IndustryStart, IndustryEnd))
            shiftedLocs_.Add("LocalIndustryStart", New CoordinatePair(LocalIndustryStart, LocalIndustryEnd))
        End Sub

        Public Overrides ReadOnly Property SheetName() As String
            Get
                ' This literal is the sheet name the class reports through the SheetName override.
                Return "Corporate Parameters"
            End Get
        End Property

        Public Overrides ReadOnly Property FirstCell() As XlCoordinate
            Get
                ' This uses the same lookup as RefCell, so the reference anchor and the first
                ' bound of the sheet are one cell.
                Return pvUtilities.GetShiftedCoord(locs_, "CorporateCorrelationStart", 0, 0)
            End Get
        End Property

        Public Overrides ReadOnly Property FirstCellName() As String
            Get
                ' This must stay the same as the key FirstCell looks up, because the name and the
                ' coordinate describe the same cell.
                Return "CorporateCorrelationStart"
            End Get
        End Property

        Public Overrides ReadOnly Property LastCell() As XlCoordinate
            Get
                ' The end marker is used unshifted here, unlike the block ends below, which are
                ' moved back by (0, -1).
                Return pvUtilities.GetShiftedCoord(locs_, "CorporateCorrelationEnd", 0, 0)
            End Get
        End Property

        Public Overrides ReadOnly Property RefCell() As XlCoordinate
            Get
                ' The reference cell is the same unshifted CorporateCorrelationStart coordinate
                ' that FirstCell returns.
                Return pvUtilities.GetShiftedCoord(locs_, "CorporateCorrelationStart", 0, 0)
            End Get
        End Property

#Region "Used to calculate shift coordinates"
        ''' <summary>
        ''' Each block has a Start and End getter pair. Start reads the named start with shift (0,
        ''' 0), and End reads the matching End name with shift (0, -1). Because the getters are
        ''' Protected Overridable, a derived class can move one block without touching the
        ''' constructor.
        ''' </summary>
        Protected Overridable ReadOnly Property GlobalBaseStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "GlobalBaseCorpStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property GlobalBaseEnd() As XlCoordinate
            Get
                ' The -1 in the second offset argument pulls the end back one step from the
                ' GlobalBaseCorpEnd marker. If the marker sits at p, the stored end is p moved by
                ' (0, -1).
                Return pvUtilities.GetShiftedCoord(locs_, "GlobalBaseCorpEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property EmergingMarketBaseStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "EmergingMarketBaseCorpStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property EmergingMarketBaseEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "EmergingMarketBaseCorpEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property RegionStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "RegionCorpStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property RegionEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "RegionCorpEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property CountryStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CountryCorpStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property CountryEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CountryCorpEnd", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' The three industry blocks look up unsuffixed names. Their keys in the constructor use
        ''' the same unsuffixed spelling.
        ''' </summary>
        Protected Overridable ReadOnly Property IndustrySectorStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "IndustrySectorStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property IndustrySectorEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "IndustrySectorEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property IndustryStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "IndustryStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property IndustryEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "IndustryEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property LocalIndustryStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "LocalIndustryStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property LocalIndustryEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "LocalIndustryEnd", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' The single-value getters read their named cell with no shift. The constructor then
        ''' stores each result as both start and end of a one-cell pair.
        ''' </summary>
        Protected Overridable ReadOnly Property OCUCorrelStressCorp() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUCorrelStressCorp", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCURatingStressCorp() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCURatingStressCorp", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCURRStressCorp() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCURRStressCorp", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUMinNumIssuersCorp() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUMinNumIssuersCorp", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUSelectionBasisCorp() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUSelectionBasisCorp", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUIssSizeThresCorp() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUIssSizeThresCorp", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUAggNtlthresholdCorp() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUAggNtlThresholdCorp", 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' These are the SME counterparts of the getters above. They have the same (0, 0) shift and
        ''' read separate SME-named locations.
        ''' </summary>
        Protected Overridable ReadOnly Property OCUCorrelStressSME() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUCorrelStressSME", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCURatingStressSME() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCURatingStressSME", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCURRStressSME() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCURRStressSME", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUMinNumIssuersSME() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUMinNumIssuersSME", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUSelectionBasisSME() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUSelectionBasisSME", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUIssSizeThresSME() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUIssSizeThresSME", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUAggNtlthresholdSME() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUAggNtlThresholdSME", 0, 0)
            End Get
        End Property

#End Region

    End Class
#End Region
#Region "PF"
    ''' <summary>
    ''' PF sheet. It registers seven single-value entries suffixed PF and five blocks. Unlike the
    ''' corporate class, its FirstCell, LastCell and RefCell read locs_ directly.
    ''' </summary>
    Public Class LocationsParametersPF
        Inherits LocationsBase

        ''' <summary>
        ''' As in the corporate class, these Add calls run the Overridable getters during
        ''' construction, so an override in a derived class runs before that class's own constructor
        ''' body.
        ''' </summary>
        Public Sub New(ByVal _el As ExcelLocation)
            ' The getters used below all read locs_, so base construction has to precede the Add
            ' calls.
            MyBase.New(_el)

            ' These keys carry the PF suffix, but the getters that fill them are unsuffixed
            ' (OCUCorrelStress and the rest). Each getter looks up the suffixed key, which keeps
            ' the two aligned.
            shiftedLocs_.Add("OCUCorrelStressPF", New CoordinatePair(OCUCorrelStress, OCUCorrelStress))
            shiftedLocs_.Add("OCURatingStressPF", New CoordinatePair(OCURatingStress, OCURatingStress))
            shiftedLocs_.Add("OCURRStressPF", New CoordinatePair(OCURRStress, OCURRStress))
            shiftedLocs_.Add("OCUMinNumIssuersPF", New CoordinatePair(OCUMinNumIssuers, OCUMinNumIssuers))
            shiftedLocs_.Add("OCUSelectionBasisPF", New CoordinatePair(OCUSelectionBasis, OCUSelectionBasis))
            shiftedLocs_.Add("OCUIssSizeThresPF", New CoordinatePair(OCUIssSizeThres, OCUIssSizeThres))
            shiftedLocs_.Add("OCUAggNtlThresholdPF", New CoordinatePair(OCUAggNtlThreshold, OCUAggNtlThreshold))

            ' Each block pair runs from the named start, unshifted, to the named end moved by (0,
            ' -1), the same rule the corporate blocks follow.
            shiftedLocs_.Add("GlobalBasePFStart", New CoordinatePair(GlobalBaseStart, GlobalBaseEnd))
            shiftedLocs_.Add("EmergingMarketBasePFStart", New CoordinatePair(EmergingMarketBaseStart, EmergingMarketBaseEnd))
            shiftedLocs_.Add("RegionPFStart", New CoordinatePair(RegionStart, RegionEnd))
            shiftedLocs_.Add("CountryPFStart", New CoordinatePair(CountryStart, CountryEnd))
            ' The key spells "REgion" with a capital E. RegionLocalStart and RegionLocalEnd look
            ' up that same spelling, so all three strings must stay identical.
            shiftedLocs_.Add("PFCorrelationREgionLocalStart", New CoordinatePair(RegionLocalStart, RegionLocalEnd))
        End Sub

        Public Overrides ReadOnly Property SheetName() As String
            Get
                Return "PF Parameters"
            End Get
        End Property

        Public Overrides ReadOnly Property FirstCell() As XlCoordinate
            Get
                ' The coordinate starts as Nothing, so a missing key leads to a Nothing return
                ' rather than an exception escaping the getter.
                Dim coord As XlCoordinate = Nothing
                Try
                    ' This reads locs_ directly, with no shift applied, instead of going through
                    ' GetShiftedCoord.
                    coord = locs_.Item("PFCorrelationStart")
                Catch ex As Collections.Generic.KeyNotFoundException
                    ' Only KeyNotFoundException is caught; it is passed to ReportException and
                    ' Nothing is returned. Callers of FirstCell therefore have to handle Nothing,
                    ' and any other exception type still propagates.
                    pvUtilities.ReportException(ex)
                End Try
                Return coord
            End Get
        End Property

        Public Overrides ReadOnly Property FirstCellName() As String
            Get
                Return "PFCorrelationStart"
            End Get
        End Property

        Public Overrides ReadOnly Property LastCell() As XlCoordinate
            Get
                Dim coord As XlCoordinate = Nothing
                Try
                    ' This uses the same lookup-and-report pattern as FirstCell. A missing
                    ' PFCorrelationEnd key gives a Nothing return after the exception is reported.
                    coord = locs_.Item("PFCorrelationEnd")
                Catch ex As Collections.Generic.KeyNotFoundException
                    pvUtilities.ReportException(ex)
                End Try
                Return coord
            End Get
        End Property

        Public Overrides ReadOnly Property RefCell() As XlCoordinate
            Get
                Dim coord As XlCoordinate = Nothing
                Try
                    ' RefCell reads the same PFCorrelationStart key as FirstCell, so on this sheet
                    ' the anchor and the first bound are one cell, or both are Nothing.
                    coord = locs_.Item("PFCorrelationStart")
                Catch ex As Collections.Generic.KeyNotFoundException
                    pvUtilities.ReportException(ex)
                End Try
                Return coord
            End Get
        End Property

#Region "Used to calculate shift coordinates"
        ''' <summary>
        ''' Each block has a Start and End getter pair. Start reads the named PF start with (0, 0),
        ''' and End reads the matching End name with (0, -1), one step short of the marker.
        ''' </summary>
        Protected Overridable ReadOnly Property GlobalBaseStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "GlobalBasePFStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property GlobalBaseEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "GlobalBasePFEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property EmergingMarketBaseStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "EmergingMarketBasePFStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property EmergingMarketBaseEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "EmergingMarketBasePFEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property RegionStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "RegionPFStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property RegionEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "RegionPFEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property CountryStart() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CountryPFStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property CountryEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "CountryPFEnd", 0, -1)
            End Get
        End Property

        Protected Overridable ReadOnly Property RegionLocalStart() As XlCoordinate
            Get
                ' This lookup string must match the constructor key
                ' "PFCorrelationREgionLocalStart" exactly, mixed case included.
                Return pvUtilities.GetShiftedCoord(locs_, "PFCorrelationREgionLocalStart", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property RegionLocalEnd() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "PFCorrelationREgionLocalEnd", 0, -1)
            End Get
        End Property

        ''' <summary>
        ''' These single-value getters read their PF-suffixed names with no shift. The constructor
        ''' stores each result as both ends of a one-cell pair.
        ''' </summary>
        Protected Overridable ReadOnly Property OCUCorrelStress() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUCorrelStressPF", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCURatingStress() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCURatingStressPF", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCURRStress() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCURRStressPF", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUMinNumIssuers() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUMinNumIssuersPF", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUSelectionBasis() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUSelectionBasisPF", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUIssSizeThres() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUIssSizeThresPF", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property OCUAggNtlThreshold() As XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "OCUAggNtlThresholdPF", 0, 0)
            End Get
        End Property

#End Region
    End Class
#End Region
#Region "Simulation"
    ''' <summary>
    ''' Simulation sheet. It registers eight single-value entries and one block. Unlike the other
    ''' two sheets, most of its coordinates are moved by a fixed offset rather than used at the
    ''' named position.
    ''' </summary>
    Public Class LocationsParametersSimulation
        Inherits LocationsBase

        ''' <summary>
        ''' The offset is the second shift argument for every single-value getter and for
        ''' MainParametersStart. Each of those coordinates is taken one step from its named
        ''' location, so a name at p gives p moved by (0, 1).
        ''' </summary>
        Const offset As Integer = 1

        Public Sub New(ByVal _el As ExcelLocation)
            MyBase.New(_el)
            ' Single-value pairs repeat the offset coordinate as start and end. The key stays the
            ' unshifted name that the getter looks up.
            shiftedLocs_.Add("SimParamDealMode", New CoordinatePair(DealMode, DealMode))
            shiftedLocs_.Add("SimParamEvaluationDate", New CoordinatePair(EvaluationDate, EvaluationDate))
            shiftedLocs_.Add("SimParamLoadCorrelations", New CoordinatePair(LoadCorrelations, LoadCorrelations))
            shiftedLocs_.Add("SimParamLoadSimParams", New CoordinatePair(LoadSimParams, LoadSimParams))
            ' The key is SimParamNumberOfThreads while the getter is NumberThreads. The getter
            ' looks up the key spelling, so that string is the one to keep in step.
            shiftedLocs_.Add("SimParamNumberOfThreads", New CoordinatePair(NumberThreads, NumberThreads))
            shiftedLocs_.Add("SimParamNumberSimulations", New CoordinatePair(NumberSimulations, NumberSimulations))
            shiftedLocs_.Add("SimParamPortfolioName", New CoordinatePair(PortfolioName, PortfolioName))
            shiftedLocs_.Add("SimParamShowPortfolioDefaultTiming", New CoordinatePair(ShowPortfolioDefaultTiming, ShowPortfolioDefaultTiming))
            ' Unlike the corporate and PF blocks, this block shifts its start by (0, offset) and
            ' leaves its end unshifted. With offset 1, a start name at s and an end name at e give
            ' the pair (s moved by (0, 1), e).
            shiftedLocs_.Add("SimParamLoadSimParamsStart", New CoordinatePair(MainParametersStart, MainParametersEnd))

        End Sub

        Public Overrides ReadOnly Property FirstCell() As PcmTypes.XlCoordinate
            Get
                ' The bounds use SimParamFirstCell and SimParamLastCell with no shift, so the
                ' offset applied to the values does not move the sheet's bounds.
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamFirstCell", 0, 0)
            End Get
        End Property
        Public Overrides ReadOnly Property FirstCellName() As String
            Get
                ' This must stay the same as the key FirstCell looks up.
                Return "SimParamFirstCell"
            End Get
        End Property

        Public Overrides ReadOnly Property LastCell() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamLastCell", 0, 0)
            End Get
        End Property

        Public Overrides ReadOnly Property SheetName() As String
            Get
                Return "Simulation Parameters"
            End Get
        End Property

        Public Overrides ReadOnly Property RefCell() As PcmTypes.XlCoordinate
            Get
                ' RefCell resolves the same unshifted SimParamFirstCell coordinate as FirstCell.
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamFirstCell", 0, 0)
            End Get
        End Property

#Region "Used to calculate shift coordinates"
        Protected Overridable ReadOnly Property MainParametersStart() As PcmTypes.XlCoordinate
            Get
                ' Only the start of the main-parameters block takes the offset. The matching end
                ' below is read at its named position.
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamLoadSimParamsStart", 0, offset)
            End Get
        End Property
        Protected Overridable ReadOnly Property MainParametersEnd() As PcmTypes.XlCoordinate
            Get
                ' With (0, 0), the end coordinate is the SimParamLoadSimParamsEnd location itself,
                ' not one step before it as in the corporate and PF blocks.
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamLoadSimParamsEnd", 0, 0)
            End Get
        End Property
        Protected Overridable ReadOnly Property PortfolioName() As PcmTypes.XlCoordinate
            Get
                ' Each getter from here on reads its named location moved by (0, offset). Changing
                ' the offset constant moves all of these getters and MainParametersStart together.
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamPortfolioName", 0, offset)
            End Get
        End Property
        Protected Overridable ReadOnly Property EvaluationDate() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamEvaluationDate", 0, offset)
            End Get
        End Property
        Protected Overridable ReadOnly Property NumberSimulations() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamNumberSimulations", 0, offset)
            End Get
        End Property
        Protected Overridable ReadOnly Property NumberThreads() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamNumberOfThreads", 0, offset)
            End Get
        End Property
        Protected Overridable ReadOnly Property DealMode() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamDealMode", 0, offset)
            End Get
        End Property
        Protected Overridable ReadOnly Property LoadCorrelations() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamLoadCorrelations", 0, offset)
            End Get
        End Property
        Protected Overridable ReadOnly Property LoadSimParams() As PcmTypes.XlCoordinate
            Get
                ' This key, SimParamLoadSimParams, is separate from the block key
                ' SimParamLoadSimParamsStart, and the two are looked up independently in locs_.
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamLoadSimParams", 0, offset)
            End Get
        End Property
        Protected Overridable ReadOnly Property ShowPortfolioDefaultTiming() As PcmTypes.XlCoordinate
            Get
                Return pvUtilities.GetShiftedCoord(locs_, "SimParamShowPortfolioDefaultTiming", 0, offset)
            End Get
        End Property
#End Region
    End Class
#End Region
End Namespace
