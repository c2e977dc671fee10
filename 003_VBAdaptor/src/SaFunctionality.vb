' Runs a structural analysis over a note structure held by an SA wrapper. The constructor copies
' the wrapper's data into an IOData tree, groups notes into payment-order classes and sizes
' per-scenario, per-class shortfall tables. Run then works in a fixed order. It adjusts scenario
' default and loss rates, computes asset credit enhancement per note, fills _optimal and _defer
' from cost tables, and lets bestPass turn those into a best-passing scenario label and a rounded
' coverage figure per note. Results then go back to the wrapper. Every step reads and writes the
' shared StructuralAnalysis section of _xmlInput, so each depends on values an earlier step
' stored.
Imports VBAdaptor.pvXML
Imports VBAdaptor.DataModel.GlobalParameters
Imports VBAdaptor.DataModel
Imports VBAdaptor.DataModel.VarianceAssumptions
Imports VBAdaptor.DataModel.Wrappers.SA
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.Convenience

Public Class SaFunctionality
    Implements System.IDisposable

    Private Dim _saWrapper As pvWrapperSA
    Private Dim _xmlInput As pvXML.IOData
    Private Dim _numberOfNotes As Integer
    ''' <summary>
    ''' Per-class arrays keyed by "Current Balance", "WA Fixed Rate", "Fixed Class Ratio" and
    ''' "Defers?", indexed by PaymentOrder minus one and built once in the constructor.
    ''' </summary>
    Private Dim _classes As Dictionary(Of String, Double())
    Private Dim _WAL As Double
    ''' <summary>
    ''' One flag per assumption scenario: 1 where ServicerDefault is "yes", otherwise 0.
    ''' </summary>
    Private Dim _serDefBool As Integer()
    ''' <summary>
    ''' Uncovered amount per scenario and class as a fraction of total risky assets, filled by
    ''' populateCostTables2; bestPass treats an exact zero as the class passing that scenario, and
    ''' _defer holds the same measure under FIFO deferral.
    ''' </summary>
    Private Dim _optimal As Double(,) '[scen,class]
    Private Dim _defer As Double(,) '[scen,class]

    Public Sub New(ByRef smesaWrapper As VBAdaptor.DataModel.Wrappers.SA.pvWrapperSA)
        _saWrapper = smesaWrapper
        _numberOfNotes = _saWrapper.NumberOfNotes()
        _xmlInput = New pvXML.IOData()
        ' The wrapper must fill _xmlInput before the servicer flags and class table are built,
        ' because both read from it.
        _saWrapper.WriteToXML(_xmlInput)
        _serDefBool = servicerDefaultToInt()
        _classes = buildclassTable()
        With _xmlInput.StructuralAnalysis
            ' Rows are scenarios and columns are indexed by class (PaymentOrder minus one), sized
            ' here by the number of notes.
            ReDim _optimal(.Assumptions.Count() - 1, .Structure.Count() - 1)
            ReDim _defer(.Assumptions.Count() - 1, .Structure.Count() - 1)
        End With
    End Sub
    Private Sub writeSimXML(ByRef xmlInput As pvXML.IOData)
        Dim cp As CoordinatePair = Nothing
        Dim cols As Integer
        Dim rows As Integer
        cp = _saWrapper.DataBlock.InnerCoordinates("SA_Notes_RatingStart")
        cols = cp.BottomRight.Col - cp.TopLeft.Col + 1
        rows = cp.BottomRight.Row - cp.TopLeft.Row + 1
        ReDim xmlInput.OutRiskMeasures.RatScenOut(rows - 1)
        With cp.TopLeft
            For i As Integer = 0 To rows - 1
                xmlInput.OutRiskMeasures.RatScenOut(i) = New pvXML.RatScenOut
                xmlInput.OutRiskMeasures.RatScenOut(i).Rat = _saWrapper.DataBlock.AllData(.Row + i, .Col - 1)
                xmlInput.OutRiskMeasures.RatScenOut(i).RDR = _saWrapper.DataBlock.AllData(.Row + i, .Col)
                xmlInput.OutRiskMeasures.RatScenOut(i).RRR = _saWrapper.DataBlock.AllData(.Row + i, .Col + 1)
                xmlInput.OutRiskMeasures.RatScenOut(i).RLR = _saWrapper.DataBlock.AllData(.Row + i, .Col + 2)
            Next
        End With
        cp = _saWrapper.DataBlock.InnerCoordinates("SA_WAL")
        _WAL = _saWrapper.DataBlock.AllData(cp.TopLeft.Row, cp.TopLeft.Col)
    End Sub

    Public Sub Run()
        _saWrapper.Clear()
        ' Order matters: calculateAssumptions sets the RDR_PC and RLR_PC that populateCostTables2
        ' and bestPass read, and bestPass needs the _optimal and _defer tables that
        ' populateCostTables2 fills.
        calculateAssumptions()
        calculateAssetCE()
        populateCostTables2()
        bestPass()
        _saWrapper.ReadFromXML(_xmlInput)
        _saWrapper.Publish()
    End Sub
    Private Sub bestPass()
        Dim scen As String
        With _xmlInput.StructuralAnalysis
            ' Notes are walked from last to first so a note sharing its PaymentOrder with the
            ' following note reuses that note's already computed labels; this relies on notes of
            ' one class sitting next to each other.
            For ind As Integer = .Structure.Count() - 1 To 0 Step -1
                ' CC/C is the label kept when no scenario leaves the class with a zero shortfall.
                Dim scen1 As String = "CC/C"
                Dim scen2 As String = "CC/C"
                Dim skipFlag As Boolean = False

                If ind <> .Structure.Count() - 1 AndAlso .Structure(ind).PaymentOrder.v = .Structure(ind + 1).PaymentOrder.v Then
                    scen1 = .Structure(ind + 1).BestPassOptimal.v
                    scen2 = .Structure(ind + 1).BestPassDeferred.v
                    skipFlag = True
                End If
                If Not skipFlag Then
                    ' Scenarios are scanned from last to first and each zero-shortfall hit
                    ' overwrites the label, so the result is the lowest-index scenario with no
                    ' shortfall; scenarios rated MEAN are never chosen.
                    For s As Integer = .Assumptions.Count() - 1 To 0 Step -1
                        Dim b As Integer = .Structure(ind).PaymentOrder.v - 1
                        With .SimSum(s)
                            If _optimal(s, b) = 0 And .Rat <> "MEAN" Then
                                scen1 = .Rat
                            End If
                            If _defer(s, b) = 0 And .Rat <> "MEAN" Then
                                scen2 = .Rat
                            End If
                        End With
                    Next
                End If
                If .Structure(ind).BestPassOptimal Is Nothing Then
                    .Structure(ind).BestPassOptimal = New pvXML.TyStr
                End If
                If .Structure(ind).BestPassDeferred Is Nothing Then
                    .Structure(ind).BestPassDeferred = New pvXML.TyStr
                End If
                .Structure(ind).BestPassOptimal.v = scen1
                .Structure(ind).BestPassDeferred.v = scen2

                Dim allRisk As Double
                Dim groupBalance As Double
                Dim groupALLOC As Double = .Assumptions(14).RLR_PC.v

                ' Risky assets left after the loss rate of assumption index 14, which must
                ' therefore exist.
                allRisk = .SAPara.TotalRiskyAssets.v * (1 - .Assumptions(14).RLR_PC.v)
                groupBalance = .Structure(ind).CurrentBalance.v

                'New Method
                If .Structure(ind).RE Is Nothing Then
                    .Structure(ind).RE = New TyDec
                End If
                ' Share of this note's balance covered by what remains after all more senior
                ' classes, clamped to 0..1 and rounded down to a 5% step; e.g. allRisk 900, senior
                ' 800, balance 300 gives 0.333, floored to 0.30.
                .Structure(ind).RE.v = (Math.Floor(Math.Max(Math.Min((allRisk - sumSeniorNotes(.Structure(ind).PaymentOrder.v - 1, _classes)) / groupBalance, 1), 0) / 0.05) * 0.05)
                'End new method.
            Next
        End With
    End Sub
    Private Sub populateCostTables2()
        With _xmlInput.StructuralAnalysis
            Dim RDR() As Double
            Dim RLR() As Double
            Dim TSAR() As Double
            Dim CDRRSDD() As Double
            Dim TSARPB As Double
            Dim ONPSRDR As Double
            Dim SUMTSAR As Double
            Dim rdri As Double = 0
            Dim rlri As Double = 0
            Dim CC As Double = 0
            Dim TSARi As Double = 0
            Dim currBal As Double = 0
            ' FIFO starts at the last class and moves at most once, to the class just before the
            ' first deferring class; it is not reset between scenarios, and a deferring first
            ' class gives -1.
            Dim FIFO As Integer = _classes("Current Balance").Count() - 1

            ' Each t is a scenario; TSAR is expected to have one entry per assumption and one slot
            ' per class.
            For t As Integer = 0 To .TSAR.Count() - 1 'number of tranches for 1 scenario
                rdri = .Assumptions(t).RDR_PC.v
                rlri = .Assumptions(t).RLR_PC.v
                ' TSARi and currBal are running sums over classes within one scenario.
                TSARi = 0
                currBal = 0
                For i As Integer = 0 To _classes("Current Balance").Count() - 1 'number of classes
                    '--------Deferred Trancheing----------
                    'Does the payment structure preserve the ratio based on FIFO
                    If ((LCase(_classes("Defers?")(i)))) And (FIFO = _classes("Current Balance").Count() - 1) Then
                        FIFO = i - 1
                    End If

                    If .TSAR(t)(i) Is Nothing Then
                        .TSAR(t)(i) = New TyDec
                    End If
                    ' Used reserve, min(ReserveFund, RDR x total risky assets), first absorbs
                    ' senior class balances and only the excess reduces this class; e.g. assets
                    ' 1000, reserve 50, RDR 0.1: class 0 of 30 gives 0, class 1 of 200 gives
                    ' (200-20)/1000 = 0.18.
                    .TSAR(t)(i).v = Math.Max(0, _classes("Current Balance")(i) - Math.Max(0, Math.Min(.SAPara.ReserveFund.v, rdri * .SAPara.TotalRiskyAssets.v) - sumSeniorNotes(i, _classes))) / .SAPara.TotalRiskyAssets.v '.TSAR is denoted in percentages, not $ value
                    If .PerformingBalance(t) Is Nothing Then
                        .PerformingBalance(t) = New TyDec
                    End If
                    ' Non-defaulted assets plus any unused reserve, as a fraction of total risky
                    ' assets; the value is the same for every class in a scenario.
                    .PerformingBalance(t).v = 1 - rdri + Math.Max(0, .SAPara.ReserveFund.v - rdri * .SAPara.TotalRiskyAssets.v) / .SAPara.TotalRiskyAssets.v
                    TSARi = TSARi + .TSAR(t)(i).v
                    currBal = currBal + _classes("Current Balance")(i)
                    If .CDRRSDD(t)(i) Is Nothing Then
                        .CDRRSDD(t)(i) = New TyDec
                    End If
                    ' Part of the class lying beyond the performing balance in the cumulative
                    ' stack, times recovery lag and the class's blended rate, then accumulated
                    ' over senior classes so each entry is a running total.
                    .CDRRSDD(t)(i).v = Math.Max(0, Math.Min(.TSAR(t)(i).v, TSARi - .PerformingBalance(t).v)) * .SAPara.WeightedAverageRecoveryLag.v
                    .CDRRSDD(t)(i).v *= irHelper(i, t, _classes)
                    If Not (i = 0) Then
                        .CDRRSDD(t)(i).v += .CDRRSDD(t)(i - 1).v
                    End If
                    If .Recoveries(t) Is Nothing Then
                        .Recoveries(t) = New TyDec
                    End If
                    ' Recovered fraction is the default rate less the loss rate.
                    .Recoveries(t).v = rdri - rlri

                    If .ONPSRDR(t)(i) Is Nothing Then
                        .ONPSRDR(t)(i) = New TyDec
                    End If
                    ' Cumulative class size not met by recoveries net of the accumulated carry
                    ' cost.
                    .ONPSRDR(t)(i).v = Math.Max(0, TSARi - (.Recoveries(t).v - .CDRRSDD(t)(i).v))
                Next
            Next
            If .SAPara.TotalBalance Is Nothing Then
                .SAPara.TotalBalance = New TyDec
            End If
            ' currBal is reset per scenario, so this ends as the sum of all class balances.
            .SAPara.TotalBalance.v = currBal
            For t As Integer = 0 To .TSAR.Count() - 1
                For i As Integer = 0 To _classes("Current Balance").Count() - 1 'number of classes
                    If .CRNSNERPB(t)(i) Is Nothing Then
                        .CRNSNERPB(t)(i) = New TyDec
                    End If
                    ' Shortfall beyond the performing balance is assigned from class i upward:
                    ' this class takes up to its own size, then each senior class j takes what
                    ' remains after the classes between j and i, capped at its size, each weighted
                    ' by its blended rate.
                    Dim adjustedONPSRDR As Double = Math.Max(0, .ONPSRDR(t)(i).v - .PerformingBalance(t).v)
                    .CRNSNERPB(t)(i).v = Math.Min(.TSAR(t)(i).v, adjustedONPSRDR) * irHelper(i, t, _classes)
                    For j As Integer = i - 1 To 0 Step -1
                        .CRNSNERPB(t)(i).v += Math.Min(.TSAR(t)(j).v, Math.Max(0, adjustedONPSRDR - sumTSARBetween(j, i, t))) * irHelper(j, t, _classes)
                    Next
                    ' Scaled by the gap between SAWal x WALMultiplier and the recovery lag, never
                    ' negative.
                    .CRNSNERPB(t)(i).v = .CRNSNERPB(t)(i).v * Math.Max(0, (.SAPara.SAWal.v * .SAPara.WALMultiplier.v) - .SAPara.WeightedAverageRecoveryLag.v)
                Next
            Next
            'For each tranch
            For t As Integer = 0 To .TSAR.Count() - 1
                For i As Integer = 0 To _classes("Current Balance").Count() - 1 'number of classes
                    _optimal(t, i) = Math.Max(0, .ONPSRDR(t)(i).v - (.PerformingBalance(t).v - .CRNSNERPB(t)(i).v))
                    ' Classes at or after FIFO use their own figures, since sumTSARBetween(i,
                    ' FIFO) is then zero; classes senior to FIFO are measured at the FIFO class,
                    ' less the TSAR of the classes between them.
                    Dim j = Math.Max(FIFO, i)
                    _defer(t, i) = Math.Max(0, Math.Max(0, .ONPSRDR(t)(j).v - sumTSARBetween(i, FIFO, t)) - Math.Max(0, .PerformingBalance(t).v - .CRNSNERPB(t)(j).v))
                Next
            Next

        End With
    End Sub
    ''' <summary>
    ''' Sums Current Balance of classes 0 to tranche-1, the classes ranked ahead; tranche 0 gives 0.
    ''' </summary>
    Private Function sumSeniorNotes(ByVal tranche As Integer, ByVal classes As Dictionary(Of String, Double())) As Double
        Dim retVal As Double = 0
        With _xmlInput.StructuralAnalysis
            For i As Integer = tranche - 1 To 0 Step -1
                retVal += classes("Current Balance")(i)
            Next
        End With
        Return retVal
    End Function
    ''' <summary>
    ''' Sums TSAR of classes j+1 through t in the given scenario, excluding j; returns 0 when t is
    ''' not above j.
    ''' </summary>
    Private Function sumTSARBetween(ByVal j As Integer, ByVal t As Integer, ByVal scenario As Integer) As Double
        Dim retVal As Double = 0
        With _xmlInput.StructuralAnalysis
            For i As Integer = j + 1 To t
                retVal += .TSAR(scenario)(i).v
            Next
        End With
        Return retVal
    End Function
    ''' <summary>
    ''' Blended coupon: fixed share at the class's weighted fixed rate plus floating share at the
    ''' scenario IR; e.g. ratio 0.25, fixed 0.04, IR 0.02 gives 0.025.
    ''' </summary>
    Private Function irHelper(ByVal note As Integer, ByVal scenario As Integer, ByRef classes As Dictionary(Of String, Double())) As Double
        With _xmlInput.StructuralAnalysis
            Return classes("Fixed Class Ratio")(note) * classes("WA Fixed Rate")(note) + (1 - classes("Fixed Class Ratio")(note)) * .Assumptions(scenario).IR.v
        End With
    End Function
    Private Sub calculateAssetCE()
        With _xmlInput.StructuralAnalysis
            ' Reserve counts as enhancement alongside risky assets, but the result is divided by
            ' risky assets alone.
            Dim TRa As Double = .SAPara.TotalRiskyAssets.v + .SAPara.ReserveFund.v
            For i As Integer = 0 To .Structure.Count - 1
                Dim sumBal As Double = 0
                For j As Integer = 0 To .Structure.Count - 1
                    ' Includes the note itself and every note of equal or earlier payment order,
                    ' so notes in one class get the same value; e.g. assets 1000, reserve 20, 700
                    ' at or ahead gives 0.32.
                    If (.Structure(i).PaymentOrder.v >= .Structure(j).PaymentOrder.v) Then
                        sumBal += .Structure(j).CurrentBalance.v
                    End If
                Next
                If .Structure(i).AssetCE Is Nothing Then
                    .Structure(i).AssetCE = New TyDec
                End If
                .Structure(i).AssetCE.v = (TRa - sumBal) / .SAPara.TotalRiskyAssets.v
            Next
        End With
    End Sub
    Private Sub calculateAssumptions()
        With _xmlInput.StructuralAnalysis
            For s As Integer = 0 To .Assumptions.Count() - 1
                '--------Tiered Recovery Rate------------
                If .Assumptions(s).TieredCRs Is Nothing Then
                    .Assumptions(s).TieredCRs = New TyDec
                End If
                .Assumptions(s).TieredCRs.v = .Assumptions(s).CRTier.v * .SAPara.CureRate.v

                '--------Define and tie RDR_PC, RLR_PC and Loss---
                If .Assumptions(s).RDR_PC Is Nothing Then
                    .Assumptions(s).RDR_PC = New TyDec
                End If
                If .Assumptions(s).RLR_PC Is Nothing Then
                    .Assumptions(s).RLR_PC = New TyDec
                End If

                ' SimSum is read in parallel with Assumptions, one entry per scenario in the same
                ' order.
                Dim sim As pvXML.RatScenOut = .SimSum(s)
                ' Cure reduces only the part of the rate above DefaultedAssetsPCM; with servicer
                ' default the set-off plus commingling loss L is added and the rest scaled by 1-L.
                ' E.g. RDR 0.3, PCM 0.05, tiered cure 0.2, L 0.1: (0.25x0.8+0.05)x0.9+0.1 = 0.325.
                .Assumptions(s).RDR_PC.v = (((sim.RDR - .SAPara.DefaultedAssetsPCM.v) * (1 - .Assumptions(s).TieredCRs.v) + .SAPara.DefaultedAssetsPCM.v) * (Math.Max(0D, (1D - (.SAPara.SetOffLoss.v + .SAPara.ComminglingLoss.v) * servicerDefaultToInt()(s)))) + Math.Min(1D, (.SAPara.SetOffLoss.v + .SAPara.ComminglingLoss.v) * servicerDefaultToInt()(s)))
                .Assumptions(s).RLR_PC.v = (((sim.RLR - .SAPara.DefaultedAssetsPCM.v) * (1 - .Assumptions(s).TieredCRs.v) + .SAPara.DefaultedAssetsPCM.v) * (Math.Max(0D, (1D - (.SAPara.SetOffLoss.v + .SAPara.ComminglingLoss.v) * servicerDefaultToInt()(s)))) + Math.Min(1D, (.SAPara.SetOffLoss.v + .SAPara.ComminglingLoss.v) * servicerDefaultToInt()(s)))
                Dim RepairFunction = Function(ByVal x As Double)
                                         Return Math.Max(Math.Min(1.0, x), 0.0)
                                     End Function
                ' Both rates are clamped to 0..1 after the adjustment.
                .Assumptions(s).RDR_PC.v = RepairFunction(.Assumptions(s).RDR_PC.v)
                .Assumptions(s).RLR_PC.v = RepairFunction(.Assumptions(s).RLR_PC.v)

            Next
        End With

    End Sub
    Private Function buildclassTable() As Dictionary(Of String, Double())
        With _xmlInput.StructuralAnalysis
            Dim retVal As Dictionary(Of String, Double())
            ' Class count comes from the last note's PaymentOrder, so Structure must end with the
            ' highest payment order; classes with no notes stay zero.
            Dim lastClass As Integer = .Structure.Last().PaymentOrder.v - 1
            Dim fixedBalance As Double = 0
            retVal = New Dictionary(Of String, Double()) From {
                {"Current Balance", New Double(lastClass) {}},
                {"WA Fixed Rate", New Double(lastClass) {}},
                {"Fixed Class Ratio", New Double(lastClass) {}},
                {"Defers?", New Double(lastClass) {}}
            }
            For c As Integer = 0 To lastClass
                fixedBalance = 0
                For n As Integer = 0 To .Structure.Length - 1
                    If .Structure(n).PaymentOrder.v - 1 = c Then
                        retVal("Current Balance")(c) += .Structure(n).CurrentBalance.v
                        If LCase(.Structure(n).FixedOrFloating.v) = "fixed" Then
                            ' Accumulates balance x coupon for fixed notes only; dividing by fixed
                            ' balance later gives a balance-weighted average.
                            retVal("WA Fixed Rate")(c) += .Structure(n).CurrentBalance.v * .Structure(n).SpreadOrCoupon.v
                            retVal("Fixed Class Ratio")(c) += .Structure(n).CurrentBalance.v
                            fixedBalance += .Structure(n).CurrentBalance.v
                        End If
                        ' Once any note in the class has a Defers value other than "no", the class
                        ' stays marked 1.
                        If retVal("Defers?")(c) <> 1 Then
                            If LCase(.Structure(n).Defers.v) = "no" Then
                                retVal("Defers?")(c) = 0
                            Else
                                retVal("Defers?")(c) = 1
                            End If
                        End If
                    End If
                Next
                ' Guards skip division for classes with no fixed notes or no balance, leaving
                ' those entries 0; e.g. fixed 100 at 0.05 plus floating 300 gives rate 0.05 and
                ' ratio 0.25.
                If fixedBalance <> 0 Then
                    retVal("WA Fixed Rate")(c) /= fixedBalance
                End If
                If retVal("Current Balance")(c) <> 0 Then
                    retVal("Fixed Class Ratio")(c) /= retVal("Current Balance")(c)
                End If
            Next
            Return retVal
        End With
    End Function
    ''' <summary>
    ''' Case-insensitive yes/no to 1/0; any other text leaves the array's default 0.
    ''' </summary>
    Private Function servicerDefaultToInt() As Integer()
        Dim retVal(_xmlInput.StructuralAnalysis.Assumptions.Count() - 1) As Integer
        With _xmlInput.StructuralAnalysis
            For i As Integer = 0 To .Assumptions.Count() - 1
                If (LCase(.Assumptions(i).ServicerDefault.v) = "yes") Then
                    retVal(i) = 1
                ElseIf (LCase(.Assumptions(i).ServicerDefault.v) = "no") Then
                    retVal(i) = 0
                End If
            Next
        End With
        Return retVal
    End Function
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' No resources are held, so disposal only records that it has run.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
