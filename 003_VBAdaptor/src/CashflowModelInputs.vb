' Builds the cashflow model's input vectors for a CLO or SME portfolio and pushes them back into
' the simulation summary wrapper. The constructor writes the summary, and optionally the corporate
' portfolio stats, into one pvXML.IOData that lives as long as the object. RunCLO or RunSME reads
' rating-level RDR/RRR results and parameters from that XML. It builds SISPair arrays for cure
' rate tiering, recovery timing, default timing and prepayments, overwrites the matching
' OutCashflowModel fields, then calls ReadFromXML and Publish on the wrapper. Both methods edit
' the same XML in place, so a second call starts from what the first one wrote.
Imports VBAdaptor.DataModel.Wrappers.OutputSimulationSummary
Imports VBAdaptor.DataModel.Wrappers.OutputCorpPortStats

Public Class CashflowModelInputs : Implements IDisposable
    Private _cfModelInputs As pvWrapperOutputSimulationSummary
    Private _outputCorpStats As pvWrapperOutputPortCorpStats
    ''' <summary>
    ''' Working copy of the model inputs, filled in the constructor and edited by the Run methods.
    ''' RunSME reads CFIn_CRTiers and CFIn_DTVStress from it, so those values must already be
    ''' present in the XML.
    ''' </summary>
    Private _xmlInput As pvXML.IOData


    ''' <summary>
    ''' Both wrappers write into the same IOData. The corporate stats are written second, and only
    ''' when they are supplied.
    ''' </summary>
    Public Sub New(ByRef outputSimSum As pvWrapperOutputSimulationSummary, Optional ByRef outputCorpStats As pvWrapperOutputPortCorpStats = Nothing)
        _cfModelInputs = outputSimSum
        _outputCorpStats = outputCorpStats
        _xmlInput = New pvXML.IOData
        _cfModelInputs.WriteToXML(_xmlInput)
        If Not outputCorpStats Is Nothing Then
            _outputCorpStats.WriteToXML(_xmlInput)
        End If
    End Sub

    Private disposedValue As Boolean   'to detect redundant calls

    Public Sub RunCLO(ByVal isUS As Boolean)
        ' Clearing the wrapper is safe here because the data needed below was already copied into
        ' _xmlInput by the constructor.
        _cfModelInputs.Clear()
        Dim ratingMap As New Dictionary(Of String, Integer)
        ratingMap = globalData.ValidationData.Instance.GetMapRatingToIndex()

        Dim cureRateTiering As Dictionary(Of String, List(Of Decimal)) = globalData.AssumptionsData.Instance.GetDictStrListDec("CFM_INPUTS_RECOVERY_TIMING_CORP.csv")

        If Not _xmlInput.OutRiskMeasures Is Nothing Then

            ' Arrays are sized to the smaller of the rating map and the scenario list. Every
            ' rating index from the map that matches a scenario must fall below this count, or the
            ' indexed assignments below throw.
            Dim nRatingBuckets As Long = System.Math.Min(ratingMap.Count, _xmlInput.OutRiskMeasures.RatScenOut.Count)
            Dim inputCuredRDR As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(nRatingBuckets - 1) {}
            Dim inputInputRRR As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(nRatingBuckets - 1) {}
            Dim inputInputRDR As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(nRatingBuckets - 1) {}
            Dim inputCRTiers As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(nRatingBuckets - 1) {}

            Dim euusval As String = "eu"
            If isUS Then
                euusval = "us"
            End If

            Dim test As List(Of Decimal) = Nothing
            Dim num_recovTimingBuckets As Long = 0
            ' The AAA entry for the region sets the tier count for every rating. When it is
            ' missing, the count stays 0 and the recovery arrays below are empty.
            If Not cureRateTiering.TryGetValue("cfi_rt_ll_clo_" & euusval & "_" & "aaa", test) Then
                ' not found
            Else
                num_recovTimingBuckets = test.Count
            End If

            ' Recovery arrays are flattened tier-major, holding nRatingBuckets entries for each
            ' timing tier.
            Dim inputRecoveryTime As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair((nRatingBuckets * num_recovTimingBuckets) - 1) {}
            Dim inputWrr As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair((nRatingBuckets * num_recovTimingBuckets) - 1) {}

            Dim level_num As Long = 0

            For Each result In _xmlInput.OutRiskMeasures.RatScenOut

                If Not result.Rat Is Nothing Then
                    ' Ratings are matched after trimming and lower-casing. Scenarios whose rating
                    ' is not in the map are skipped, and their slots stay Nothing.
                    If ratingMap.TryGetValue(Trim(result.Rat.ToLower()), level_num) Then
                        inputCuredRDR(level_num) = New Global.VBAdaptor.pvXML.SISPair()
                        inputCuredRDR(level_num).v = result.RDR
                        inputCuredRDR(level_num).s = result.Rat


                        inputInputRDR(level_num) = New Global.VBAdaptor.pvXML.SISPair()
                        inputInputRDR(level_num).v = result.RDR
                        inputInputRDR(level_num).s = result.Rat


                        inputInputRRR(level_num) = New Global.VBAdaptor.pvXML.SISPair()
                        inputInputRRR(level_num).v = result.RRR
                        inputInputRRR(level_num).s = result.Rat


                        inputCRTiers(level_num) = New Global.VBAdaptor.pvXML.SISPair()
                        ' For CLO, the cured RDR equals the input RDR and every tier value is 0,
                        ' so no cure adjustment is applied.
                        inputCRTiers(level_num).v = 0
                        inputCRTiers(level_num).s = result.Rat


                        Dim result_value As List(Of Decimal) = Nothing
                        If cureRateTiering.TryGetValue("cfi_rt_ll_clo_" & euusval & "_" & Trim(result.Rat.ToLower()), result_value) Then
                            For i As Integer = 0 To result_value.Count - 1
                                ' Slot = tier * nRatingBuckets + rating index. For example, with
                                ' 10 buckets, rating index 3 in tier 2 goes to slot 23.
                                inputRecoveryTime(i * nRatingBuckets + level_num) = New Global.VBAdaptor.pvXML.SISPair()
                                inputRecoveryTime(i * nRatingBuckets + level_num).v = result_value(i)
                                inputRecoveryTime(i * nRatingBuckets + level_num).s = result.Rat
                                inputRecoveryTime(i * nRatingBuckets + level_num).ss = i

                                Dim value As Double = 0.0
                                ' All recovery weight goes into the first timing tier, with weight
                                ' 1 on tier 0 and 0 on every later tier.
                                If i = 0 Then
                                    value = 1.0
                                End If
                                inputWrr(i * nRatingBuckets + level_num) = New Global.VBAdaptor.pvXML.SISPair()
                                inputWrr(i * nRatingBuckets + level_num).v = value
                                inputWrr(i * nRatingBuckets + level_num).s = result.Rat
                                inputWrr(i * nRatingBuckets + level_num).ss = i

                            Next
                        End If
                    End If
                End If

            Next

            _xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_CuredRDR = inputCuredRDR
            _xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_InputRDR = inputInputRDR
            _xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_CRTiers = inputCRTiers

            _xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_InputRRR = inputInputRRR
            _xmlInput.OutCashflowModel.CFIn_RecoveryVector.CFIn_Time = inputRecoveryTime
            _xmlInput.OutCashflowModel.CFIn_RecoveryVector.CFIn_WARR = inputWrr

        End If

        'Prepayment vector starts
        Dim inputPrepayments As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(ratingMap.Count - 1) {}
        ' CLO prepayments are 0 for every rating in the map, each placed at that rating's index.
        For Each item2 As KeyValuePair(Of String, Integer) In ratingMap
            inputPrepayments(item2.Value) = New Global.VBAdaptor.pvXML.SISPair()
            inputPrepayments(item2.Value).v = 0
            inputPrepayments(item2.Value).s = item2.Key


        Next item2
        _xmlInput.OutCashflowModel.CFIn_PrepaymentsHigh = inputPrepayments
        With _xmlInput.OutCashflowModel


            Dim defaultTimingVectorFrontLoadedAssumption As Dictionary(Of Long, List(Of Decimal)) = globalData.AssumptionsData.Instance.GetDictDecListDec("CFM_INPUTS_DEFAULT_FRONT_TIMING_CORP.csv")
            Dim defaultTimingVectorMidLoadedAssumption As Dictionary(Of Long, List(Of Decimal)) = globalData.AssumptionsData.Instance.GetDictDecListDec("CFM_INPUTS_DEFAULT_MID_TIMING_CORP.csv")
            Dim defaultTimingVectorBackLoadedAssumption As Dictionary(Of Long, List(Of Decimal)) = globalData.AssumptionsData.Instance.GetDictDecListDec("CFM_INPUTS_DEFAULT_BACK_TIMING_CORP.csv")

            ' Converts WAL to a key by dividing by 12, rounding to the nearest half and
            ' multiplying by 10. For example, WAL 55 gives 4.583, doubled 9.17, rounded 9, halved
            ' 4.5, so key 45. Math.Round uses banker's rounding here.
            Dim wal As Integer = Math.Round(Math.Round(_xmlInput.OutPortfolioProps.PtflCorp.WAL / 12 * 2) / 2 * 10)
            ' Clamps the key to the 10..140 range used to look up the timing tables.
            If wal < 10 Then
                wal = 10
            ElseIf wal > 140 Then
                wal = 140
            End If
            If .CFIn_DefaultTimingVector Is Nothing Then
                .CFIn_DefaultTimingVector = New Global.VBAdaptor.pvXML.IODataOutCashflowModelCFIn_DefaultTimingVector()
            End If
            ' Item(wal) throws KeyNotFoundException when the table has no row for the rounded key.
            Dim result_front_loaded As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(defaultTimingVectorFrontLoadedAssumption.Item(wal).Count - 1) {}
            Dim result_mid_loaded As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(defaultTimingVectorFrontLoadedAssumption.Item(wal).Count - 1) {}
            Dim result_back_loaded As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(defaultTimingVectorFrontLoadedAssumption.Item(wal).Count - 1) {}

            ' The front, mid and back rows become the base, stress 1 and stress 2 default timing
            ' vectors. Each SISPair is labelled with its period index.
            For i = 0 To defaultTimingVectorFrontLoadedAssumption.Item(wal).Count - 1

                result_front_loaded(i) = New Global.VBAdaptor.pvXML.SISPair()
                result_front_loaded(i).v = defaultTimingVectorFrontLoadedAssumption(wal).Item(i)
                result_front_loaded(i).s = i

                result_mid_loaded(i) = New Global.VBAdaptor.pvXML.SISPair()
                result_mid_loaded(i).v = defaultTimingVectorMidLoadedAssumption(wal).Item(i)
                result_mid_loaded(i).s = i

                result_back_loaded(i) = New Global.VBAdaptor.pvXML.SISPair()
                result_back_loaded(i).v = defaultTimingVectorBackLoadedAssumption(wal).Item(i)
                result_back_loaded(i).s = i
            Next

            .CFIn_DefaultTimingVector.CFIn_DTVStress = result_front_loaded
            .CFIn_DefaultTimingVector.CFIn_DTVStress1 = result_mid_loaded
            .CFIn_DefaultTimingVector.CFIn_DTVStress2 = result_back_loaded
        End With


        ' CLO switches off both WAC compression flags, while RunSME turns on the defaults flag.
        _xmlInput.OutCashflowModel.CFI_Para.WACCompressionPrepayment.v = 0
        _xmlInput.OutCashflowModel.CFI_Para.WACCompressionDefaults.v = 0

        _cfModelInputs.ReadFromXML(_xmlInput)
        _cfModelInputs.Publish()
    End Sub

    ''' <summary>
    ''' SME variant. It derives cured RDRs, an evenly weighted five-tier recovery vector, stressed
    ''' default timing vectors and a linear prepayment ladder, all from parameters already stored in
    ''' the XML.
    ''' </summary>
    Public Sub RunSME()
        _cfModelInputs.Clear()
        Dim ratingMap As New Dictionary(Of String, Integer)
        ratingMap = globalData.ValidationData.Instance.GetMapRatingToIndex()

        If Not _xmlInput.OutRiskMeasures Is Nothing Then

            Dim nRatingBuckets As Long = System.Math.Min(ratingMap.Count, _xmlInput.OutRiskMeasures.RatScenOut.Count)
            Dim inputCuredRDR As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(nRatingBuckets - 1) {}
            Dim inputInputRRR As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(nRatingBuckets - 1) {}
            Dim inputInputRDR As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(nRatingBuckets - 1) {}
            Dim cureRate As Double = _xmlInput.OutCashflowModel.CFI_Para.CFI_CuredRDRMult.CFI_CureRate.v 'Global value of cureRate
            ' Tier factors come from the existing CFIn_CRTiers, keyed by the rating text exactly
            ' as stored there.
            Dim cure_rate_tiers As Dictionary(Of String, Double) = getcureRateTiersDic(_xmlInput)

            Dim level_num As Long = 0

            For Each result In _xmlInput.OutRiskMeasures.RatScenOut

                If Not result.Rat Is Nothing Then
                    If ratingMap.TryGetValue(Trim(result.Rat.ToLower()), level_num) Then

                        inputInputRDR(level_num) = New Global.VBAdaptor.pvXML.SISPair()
                        inputInputRDR(level_num).v = result.RDR
                        inputInputRDR(level_num).s = result.Rat

                        Dim curetier_value As Double
                        ' This lookup uses the untrimmed, original-case rating. When no tier
                        ' matches, the cured RDR slot stays Nothing.
                        If cure_rate_tiers.TryGetValue(result.Rat, curetier_value) Then
                            inputCuredRDR(level_num) = New Global.VBAdaptor.pvXML.SISPair()
                            ' Cured RDR = RDR × (1 − cureRate × tier). For example, RDR 0.10 with
                            ' cure rate 0.5 and tier 0.4 gives 0.10 × 0.8 = 0.08.
                            inputCuredRDR(level_num).v = Math.Round(CDbl(result.RDR) * (1.0 - cureRate * curetier_value), 6)

                            inputCuredRDR(level_num).s = result.Rat

                        End If


                        inputInputRRR(level_num) = New Global.VBAdaptor.pvXML.SISPair()
                        inputInputRRR(level_num).v = result.RRR
                        inputInputRRR(level_num).s = result.Rat


                    End If

                End If

            Next

            _xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_InputRDR = inputInputRDR
            _xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_CuredRDR = inputCuredRDR
            _xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_InputRRR = inputInputRRR
        End If

        If Not _xmlInput.OutRiskMeasures Is Nothing Then

            ' Unlike the first block, this block covers every rating in the map, regardless of how
            ' many scenarios exist.
            Dim nRatingBuckets As Long = ratingMap.Count
            Dim nTiers As Long = 5
            Dim inputRecoveryTime As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(nRatingBuckets * nTiers - 1) {}
            Dim inputWrr As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(nRatingBuckets * nTiers - 1) {}
            ' Spreads the recovery time, multiplied by 12, evenly over five tiers. For example, a
            ' value of 3 gives a step of 7.2, so the tier times round to 7, 14, 22, 29 and 36.
            Dim timetoRecovery As Double = _xmlInput.OutCashflowModel.CFI_Para.CFI_Recovery.CFI_Time_To_Recovery.v * 12 / nTiers
            For Each item2 As KeyValuePair(Of String, Integer) In ratingMap

                For i As Integer = 0 To nTiers - 1
                    inputRecoveryTime(i * nRatingBuckets + item2.Value) = New Global.VBAdaptor.pvXML.SISPair()
                    inputRecoveryTime(i * nRatingBuckets + item2.Value).v = Math.Round(CDbl(timetoRecovery) * (i + 1), 0)
                    inputRecoveryTime(i * nRatingBuckets + item2.Value).s = item2.Key
                    inputRecoveryTime(i * nRatingBuckets + item2.Value).ss = i

                    inputWrr(i * nRatingBuckets + item2.Value) = New Global.VBAdaptor.pvXML.SISPair()
                    ' Each of the five tiers gets equal weight 0.2, so the weights sum to 1 for
                    ' every rating.
                    inputWrr(i * nRatingBuckets + item2.Value).v = 0.2
                    inputWrr(i * nRatingBuckets + item2.Value).s = item2.Key
                    inputWrr(i * nRatingBuckets + item2.Value).ss = i

                Next

            Next
            _xmlInput.OutCashflowModel.CFIn_RecoveryVector.CFIn_Time = inputRecoveryTime
            _xmlInput.OutCashflowModel.CFIn_RecoveryVector.CFIn_WARR = inputWrr

        End If

        'Default Timing Vector
        With _xmlInput.OutCashflowModel
            ' The base vector CFIn_DTVStress is kept as it is in the XML. Only the two stressed
            ' vectors are rebuilt from it.
            getDefaultTimingBase(_xmlInput)
            Dim stress1 As Double = .CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress1.v
            Dim stress2 As Double = .CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress2.v

            If .CFIn_DefaultTimingVector Is Nothing Then
                .CFIn_DefaultTimingVector = New Global.VBAdaptor.pvXML.IODataOutCashflowModelCFIn_DefaultTimingVector()
            End If

            ' Each stressed vector cuts year-one defaults by its haircut and shifts the removed
            ' share onto later periods.
            .CFIn_DefaultTimingVector.CFIn_DTVStress1 = getDefaultTimingVector(stress1, _xmlInput)
            .CFIn_DefaultTimingVector.CFIn_DTVStress2 = getDefaultTimingVector(stress2, _xmlInput)
        End With

        With _xmlInput.OutCashflowModel
            ' The four ratings handled separately below are excluded from the ladder's step count.
            Dim nTiers As Long = ratingMap.Count - 4 'aaa to bb
            ' Step per rating index from base to stressed CPR. For example, with 20 ratings, base
            ' 0.05 and stressed 0.21, nTiers is 16 and the step is 0.01. Index 0 then gets 0.21
            ' and index 10 gets 0.11.
            Dim stepResult As Double = CDbl((.CFI_Para.CFI_CPRAssumptions.CFI_Stressed_Case.v - .CFI_Para.CFI_CPRAssumptions.CFI_Base_Case.v) / nTiers)
            Dim prepayment_result As Global.VBAdaptor.pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(ratingMap.Count - 1) {}
            For Each item2 As KeyValuePair(Of String, Integer) In ratingMap
                ' Keys are compared exactly, so these four lower-case labels get the base case
                ' CPR.
                If item2.Key = "mean" Or item2.Key = "ccc" Or item2.Key = "b-" Or item2.Key = "b" Then
                    prepayment_result(item2.Value) = New Global.VBAdaptor.pvXML.SISPair()
                    prepayment_result(item2.Value).v = Math.Round(.CFI_Para.CFI_CPRAssumptions.CFI_Base_Case.v, 6)
                    prepayment_result(item2.Value).s = item2.Key
                Else
                    prepayment_result(item2.Value) = New Global.VBAdaptor.pvXML.SISPair()

                    prepayment_result(item2.Value).v = Math.Round(CDbl(((nTiers - item2.Value) * stepResult + CDbl(.CFI_Para.CFI_CPRAssumptions.CFI_Base_Case.v))), 6)
                    prepayment_result(item2.Value).s = item2.Key

                End If
            Next
            .CFIn_PrepaymentsHigh = prepayment_result

        End With

        _xmlInput.OutCashflowModel.CFI_Para.WACCompressionPrepayment.v = 0
        ' SME turns on WAC compression for defaults only.
        _xmlInput.OutCashflowModel.CFI_Para.WACCompressionDefaults.v = 1

        ' The edited XML is loaded back into the cleared wrapper and then published.
        _cfModelInputs.ReadFromXML(_xmlInput)
        _cfModelInputs.Publish()
    End Sub

    ''' <summary>
    ''' Reads the base vector from the instance's XML as a map from period to fraction. It returns a
    ''' stressed copy in which year one is reduced by the stress and later periods are scaled up, so
    ''' the total stays at 1. Period 0 must be processed before the others, because later periods
    ''' use its values.
    ''' </summary>
    Private Function getDefaultTimingVector(ByVal stress As Double, ByRef xmlInput As pvXML.IOData) As pvXML.SISPair()
        Dim outputCFMData As pvXML.IODataOutCashflowModel = xmlInput.OutCashflowModel
        Dim baseResult As Dictionary(Of Long, Double) = getDefaultTimingBase(_xmlInput)

        Dim returnResult As pvXML.SISPair() = New Global.VBAdaptor.pvXML.SISPair(baseResult.Count - 1) {}
        Dim baseVectorYearOnePCM As Double
        Dim stressVectorYearOne As Double
        Dim tempZZZ As Double
        Dim yearTDefaults As Double
        For Each dtv In baseResult
            If dtv.Key = 0 Then
                baseVectorYearOnePCM = dtv.Value
                ' Year one is scaled by (1 − stress) and floored at 0. For example, base 0.3 with
                ' stress 0.5 gives 0.15.
                stressVectorYearOne = Math.Round(Math.Max(dtv.Value * (1 - stress), 0), 6)
                tempZZZ = stressVectorYearOne
                yearTDefaults = tempZZZ
            Else
                ' When the base year one already holds everything, the later scaling would divide
                ' by zero. Each later period instead takes whatever is left of 1.
                If 1 - baseVectorYearOnePCM <= 0 Then
                    tempZZZ = 1 - yearTDefaults
                Else
                    ' Later periods are scaled by (1 − stressed y1)/(1 − base y1). For example,
                    ' with base [0.3, 0.4, 0.3] and stress 0.5, the factor is 0.85/0.7, so period
                    ' 1 becomes 0.485714.
                    tempZZZ = Math.Round(Math.Max((1 - stressVectorYearOne) / (1 - baseVectorYearOnePCM) * dtv.Value, 0), 6)
                End If
                ' Once less than 0.0001 would remain, the period takes the exact remainder. In the
                ' example, period 2 gets 1 − 0.635714 = 0.364286, and any period after that gets
                ' 0.
                If 1 - yearTDefaults - tempZZZ < 0.0001 Then
                    tempZZZ = Math.Max(1 - yearTDefaults, 0)
                End If
                yearTDefaults = yearTDefaults + tempZZZ
            End If
            ' Period keys are used as array positions, so they must run contiguously from 0.
            returnResult(dtv.Key) = New Global.VBAdaptor.pvXML.SISPair()
            returnResult(dtv.Key).v = tempZZZ
            returnResult(dtv.Key).s = dtv.Key
        Next

        Return returnResult
    End Function

    ''' <summary>
    ''' Builds a matrix whose row 0 is the base vector and whose rows 1..n are stressed by
    ''' stresses(i − 1). Column 0 is year one and later columns are the following periods.
    ''' </summary>
    Private Function defaultTimingVector(ByVal defaultTimingCF As Integer, ByVal stresses() As Double, ByVal defaultTimingPCM() As Double) As Double(,)

        Dim result(stresses.GetUpperBound(0) + 1, defaultTimingPCM.GetUpperBound(0)) As Double
        Dim yearTDefaults As Double = 0

        For i As Integer = result.GetLowerBound(1) + 1 To result.GetUpperBound(1)
            ' Base entries below 0.01 are zeroed. Element 0 of defaultTimingPCM is never read,
            ' because year one is derived next.
            If defaultTimingPCM(i) < 0.01 Then
                result(0, i) = 0
            Else
                result(0, i) = defaultTimingPCM(i)
            End If
            yearTDefaults += result(0, i)
        Next


        ' Year one takes whatever the later periods leave. For example, later PCM values 0.3,
        ' 0.005 and 0.2 give 0.3, 0 and 0.2, so year one is 0.5.
        result(0, 0) = 1 - yearTDefaults
        For i As Integer = result.GetLowerBound(0) + 1 To result.GetUpperBound(0)
            ' Same year-one haircut as getDefaultTimingVector, applied to one stress per row.
            result(i, 0) = Math.Round(Math.Max(result(0, 0) * (1 - stresses(i - 1)), 0), 6)
            yearTDefaults = result(i, 0)
            Dim tempZZZ As Double
            For j As Integer = result.GetLowerBound(1) + 1 To result.GetUpperBound(1)
                If 1 - result(0, 0) <= 0 Then
                    tempZZZ = 1 - yearTDefaults
                Else
                    tempZZZ = Math.Round(Math.Max((1 - result(i, 0)) / (1 - result(0, 0)) * result(0, j), 0), 6)
                End If
                ' When the remainder drops under 0.0001, the column takes it and the row stops.
                ' The remaining columns keep their default of 0.
                If 1 - yearTDefaults - tempZZZ < 0.0001 Then
                    result(i, j) = Math.Max(1 - yearTDefaults, 0)
                    Exit For
                Else
                    yearTDefaults = yearTDefaults + tempZZZ
                    result(i, j) = tempZZZ
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Converts CFIn_DTVStress into a map from period to fraction. It throws when that vector is
    ''' Nothing.
    ''' </summary>
    Private Function getDefaultTimingBase(ByRef xmlInput As pvXML.IOData) As Dictionary(Of Long, Double)
        Dim outputCFMData As pvXML.IODataOutCashflowModel = xmlInput.OutCashflowModel

        Dim result As New Dictionary(Of Long, Double)
        For Each item In outputCFMData.CFIn_DefaultTimingVector.CFIn_DTVStress
            ' The label is converted with CInt, and a repeated period makes Add throw
            ' ArgumentException.
            result.Add(CInt(item.s), item.v)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Maps each CFIn_CRTiers label to its tier value, and throws if the tier array is Nothing.
    ''' </summary>
    Private Function getcureRateTiersDic(ByRef xmlInput As pvXML.IOData) As Dictionary(Of String, Double)
        Dim outputCFMData As pvXML.IODataOutCashflowModel = xmlInput.OutCashflowModel

        Dim result As New Dictionary(Of String, Double)
        For Each item In outputCFMData.CFIn_CureRateTiering.CFIn_CRTiers
            ' Labels are kept exactly as stored, and a duplicate label makes Add throw.
            result.Add(item.s, item.v)
        Next

        Return result
    End Function
#Region " IDisposable Support "

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' No managed or unmanaged resources are held, so the disposing branch has nothing to
        ' release.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        ' The flag is set on every call, so repeated calls have no further effect.
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Standard pattern that delegates to Dispose(True) and skips finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
