''' <summary>
''' Maps each member of the AllSheets enum to the exact tab caption of a workbook sheet, and maps
''' captions back to members. A shared constructor fills one dictionary that all instances read, so
''' every property works as soon as the class is touched and needs no setup call. Forward lookups go
''' through the default property. Reverse lookups scan the dictionary's values. A fixed subset of
''' six sheets is marked as goto targets, and the goto properties filter both directions through
''' that subset.
''' </summary>
Public Class SheetNames
    ''' <summary>
    ''' Caption text is compared exactly, so any change to a constant's spelling or spacing changes
    ''' which workbook tab is matched.
    ''' </summary>
    Private Const FrontSheet As String = "Home"
    Private Const SimulationParameters As String = "Simulation Parameters"
    Private Const Correlation As String = "Correlation"
    Private Const CorpCorrelation As String = "Corporate Correlation"
    Private Const AbsCorrelation As String = "ABS Correlation"
    Private Const CorpPortfolio As String = "Corporate Portfolio"
    Private Const PFCorrelation As String = "PF Correlation"
    Private Const SMEPtflMapping As String = "SME Ptfl Mapping"
    Private Const AbsPortfolio As String = "ABS Portfolio"
    Private Const SMEPortfolio As String = "Corporate SME Portfolio"
    Private Const PFPortfolio As String = "PF Portfolio"

    Private Const Input_PD As String = "Input_PD"
    Private Const Input_RR As String = "Input_RR"
    Private Const Input_NaceCodes As String = "Input_NaceCodes"

    Private Const SimulationSummary As String = "Simulation Summary"
    Private Const DistributionsOutput As String = "Distribution Outputs"
    Private Const DefaultTimings As String = "Default Timings"
    Private Const SimulationConvergence As String = "Simulation Convergence"
    Private Const IndustryDistribution As String = "Industry Distribution"
    Private Const CountryDistribution As String = "Country Distribution"
    Private Const RatingDistribution As String = "Rating Distribution"
    Private Const WamDistribution As String = "WAM Distribution"
    Private Const CorporateSMEPortfolioStats As String = "Corporate SME Portfolio Stats"
    Private Const CorporateStats As String = "Corporate  Stats"
    Private Const ABSStats As String = "ABS Stats"
    Private Const PFStats As String = "PF Stats"
    Private Const PortfolioStats As String = "Portfolio Stats"
    Private Const SMEStructureAnalysis As String = "Structural Analysis"
    Private Const Cover As String = "Cover"

    Private Const InputDefaultRates As String = "In_DefaultRates"
    Private Const InputRecoveryRates As String = "In_RecoveryRates"

    ''' <summary>
    ''' Every member from 0 to 29 gets exactly one caption in the shared constructor, so a new
    ''' member needs its own Add call there, or lookups for it return Nothing.
    ''' </summary>
    Public Enum AllSheets
        FrontSheet = 0
        SimulationParameters = 1
        CorpParameters = 2
        AbsParameters = 3
        PFParameters = 4
        CorpPortfolio = 5
        AbsPortfolio = 6
        SMEPortfolio = 7
        PFPortfolio = 8
        SMEPtflMapping = 9

        Input_PD = 10
        Input_RR = 11
        Input_NaceCodes = 12

        SimulationSummary = 13

        DistributionsOutput = 14

        DefaultTimings = 15

        SimulationConvergence = 16

        IndustryDistribution = 17
        CountryDistribution = 18
        RatingDistribution = 19
        WamDistribution = 20

        CorporateSMEPortfolioStats = 21
        CorporateStats = 22
        ABSStats = 23
        PFStats = 24
        PortfolioStats = 25

        SMEStructureAnalysis = 26

        Cover = 27

        InputDefaultRates = 28
        InputRecoveryRates = 29
    End Enum

    ''' <summary>
    ''' Shared by all instances; its values are distinct, which the reverse lookups rely on to find
    ''' at most one key per caption.
    ''' </summary>
    Private Shared allSheetNames_ As Dictionary(Of AllSheets, String)
    ''' <summary>
    ''' Runs once before first use; Add throws on a duplicate key, so each member can be registered
    ''' only once.
    ''' </summary>
    Shared Sub New()
        allSheetNames_ = New Dictionary(Of AllSheets, String)
        With allSheetNames_
            .Add(AllSheets.FrontSheet, FrontSheet)

            .Add(AllSheets.SimulationParameters, SimulationParameters)
            ' The three parameter members resolve to the correlation captions, so for example
            ' AbsParameters yields "ABS Correlation".
            .Add(AllSheets.CorpParameters, CorpCorrelation)
            .Add(AllSheets.AbsParameters, AbsCorrelation)
            .Add(AllSheets.PFParameters, PFCorrelation)
            .Add(AllSheets.SMEPtflMapping, SMEPtflMapping)

            .Add(AllSheets.CorpPortfolio, CorpPortfolio)
            .Add(AllSheets.AbsPortfolio, AbsPortfolio)
            .Add(AllSheets.SMEPortfolio, SMEPortfolio)
            .Add(AllSheets.PFPortfolio, PFPortfolio)

            .Add(AllSheets.Input_PD, Input_PD)
            .Add(AllSheets.Input_RR, Input_RR)
            .Add(AllSheets.Input_NaceCodes, Input_NaceCodes)

            .Add(AllSheets.SimulationSummary, SimulationSummary)
            .Add(AllSheets.DistributionsOutput, DistributionsOutput)
            .Add(AllSheets.DefaultTimings, DefaultTimings)
            .Add(AllSheets.SimulationConvergence, SimulationConvergence)
            .Add(AllSheets.IndustryDistribution, IndustryDistribution)
            .Add(AllSheets.CountryDistribution, CountryDistribution)
            .Add(AllSheets.RatingDistribution, RatingDistribution)
            .Add(AllSheets.WamDistribution, WamDistribution)

            .Add(AllSheets.CorporateSMEPortfolioStats, CorporateSMEPortfolioStats)
            .Add(AllSheets.CorporateStats, CorporateStats)
            .Add(AllSheets.ABSStats, ABSStats)
            .Add(AllSheets.PFStats, PFStats)
            .Add(AllSheets.PortfolioStats, PortfolioStats)
            .Add(AllSheets.SMEStructureAnalysis, SMEStructureAnalysis)
            .Add(AllSheets.Cover, Cover)

            .Add(AllSheets.InputDefaultRates, InputDefaultRates)
            .Add(AllSheets.InputRecoveryRates, InputRecoveryRates)

        End With
    End Sub

    ''' <summary>
    ''' As the default property, an instance can be indexed directly, as in names(AllSheets.Cover),
    ''' which gives "Cover".
    ''' </summary>
    Default Public ReadOnly Property SheetName(_id As AllSheets) As String
        Get
            Dim ret As String = Nothing
            ' TryGetValue leaves ret as Nothing when the key is absent, for example an integer
            ' cast to AllSheets outside 0 to 29, so no exception reaches the caller.
            allSheetNames_.TryGetValue(_id, ret)
            Return ret
        End Get
    End Property

    Public ReadOnly Property SheetNameForGotoButton(_id As AllSheets) As String
        Get
            Dim ret As String = Nothing
            Select Case _id
                ' Only these six ids produce a caption; every other id, including FrontSheet,
                ' returns Nothing, which callers use as "not a goto target".
                Case AllSheets.SimulationParameters, AllSheets.CorpPortfolio, AllSheets.AbsPortfolio, AllSheets.SMEPortfolio, AllSheets.SimulationSummary, AllSheets.SMEStructureAnalysis
                    ret = SheetName(_id)
            End Select
            Return ret
        End Get
    End Property

    Public ReadOnly Property IsSheetName(_sheetName As String) As Boolean
        Get
            ' ContainsValue scans all values linearly, so the cost grows with the sheet count.
            Return allSheetNames_.ContainsValue(_sheetName)
        End Get
    End Property
    ''' <summary>
    ''' "ABS Portfolio" maps to AbsPortfolio, which is in the goto list, so the result is True; "PF
    ''' Portfolio" is a known caption but not listed, so the result is False.
    ''' </summary>
    Public ReadOnly Property IsSheetNameForGotoButton(_sheetName As String) As Boolean
        Get
            Dim ret As Boolean = False
            If IsSheetName(_sheetName) Then
                ' Because the captions are distinct, at most one entry matches, so the last
                ' assignment inside the loop is the only one.
                For Each kvp As KeyValuePair(Of AllSheets, String) In allSheetNames_
                    If kvp.Value = _sheetName Then
                        ret = SheetNameForGotoButton(kvp.Key) IsNot Nothing
                    End If
                Next
            End If
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' An unknown caption and "Home" both return FrontSheet, so callers must check IsSheetName
    ''' first to tell the two apart.
    ''' </summary>
    Public ReadOnly Property SheetNameId(_sheetName As String) As AllSheets
        Get
            ' FrontSheet is the fallback when no caption matches.
            Dim ret As AllSheets = AllSheets.FrontSheet
            If IsSheetName(_sheetName) Then
                For Each kvp As KeyValuePair(Of AllSheets, String) In allSheetNames_
                    If kvp.Value = _sheetName Then
                        ret = kvp.Key
                    End If
                Next
            End If
            Return ret
        End Get
    End Property
    ''' <summary>
    ''' FrontSheet is never a goto target, so a FrontSheet result here always means the caption is
    ''' unknown or is not one of the six goto sheets.
    ''' </summary>
    Public ReadOnly Property SheetNameForGotoButtonId(_sheetName As String) As AllSheets
        Get
            Dim ret As AllSheets = AllSheets.FrontSheet
            If IsSheetNameForGotoButton(_sheetName) Then
                ret = SheetNameId(_sheetName)
            End If
            Return ret
        End Get
    End Property

End Class
