' Writes simulation results into protected Excel worksheets and charts, and derives a few values
' along the way: recovery rates from default and loss rates, normalized monthly default timing,
' frequency tables from simulation counts, and percentiles looked up in a term-by-rating default
' probability map. The worksheet writers all follow one order. They check array bounds, lift
' protection with pvUtilities.ProtectSheet, clear named ranges, write columns one row below named
' header cells with pvUtilities.ArrayToRange, and restore protection in Finally. The distribution
' publishers instead pass tables built by pvUtilities.TrimTable to an ExcelLocation.
' getandWritePercentiles reads the notes ratings from the sheet, maps them to 1-based positions in
' the Fitch list through getNotesRatingNumber, and turns each position into a value with
' lookupDefaultProbability.
Imports Microsoft.Office.Interop

Namespace pvStandardInOut
Module pvStandardOut
    Public Sub setDefaultLossRecoveryRate(ByRef _Output As Excel.Worksheet, _
                                          ByVal _countryNames() As String, ByVal _agg_country_exp(,) As Double, ByVal _industryNames() As String, ByVal _industry_exp() As Double, _
                                          ByVal _RDR() As Double, ByVal _percentile() As Double, ByVal _RLR() As Double, ByVal _numOutputLevels As Integer, ByVal _FitchRatings() As String, ByVal _term As Integer)

        ' UBound on the 2-D _agg_country_exp gives the upper bound of its first dimension, so this
        ' compares the number of names with the number of rows.
        If (UBound(_countryNames) <> UBound(_agg_country_exp)) Then
            Throw New ArgumentException("_countryNames and _agg_country_exp wrong size")
        End If
        If (UBound(_RDR) < _numOutputLevels) Then
            Throw New ArgumentException("_RDR wrong size")
        End If
        If (UBound(_percentile) < _numOutputLevels) Then
            Throw New ArgumentException("_percentile wrong size")
        End If
        If (UBound(_RLR) < _numOutputLevels) Then
            Throw New ArgumentException("_RLR wrong size")
        End If
        Dim tempRange As Excel.Range = Nothing

        ' n comes from _RLR, and the loop indexes _RDR with the same i, so _RDR needs at least as
        ' many elements as _RLR.
        Dim n As Integer = UBound(_RLR)

        ' calculate recovery rate 
        Dim recoveryRate(n) As Double
        ' Both series are rounded before the ratio is taken, so the recovery rate comes from the
        ' same rounded values that are written to the sheet below.
        _RDR = pvUtilities.RoundResultsToOneDecimal(_RDR)
        _RLR = pvUtilities.RoundResultsToOneDecimal(_RLR)
        For i As Integer = 0 To n
            ' RDR = expected default rate
            ' RLR = expected default amount
            If (_RDR(i) > 0) Then
                recoveryRate(i) = 1 - CDbl(_RLR(i)) / _RDR(i)
            Else
                recoveryRate(i) = 0.0
            End If
        Next

        Try
            ' Protection is lifted with False before the writes. The True call in Finally
            ' re-applies it even when a named range is missing or a write throws.
            Call pvUtilities.ProtectSheet(_Output, "<sheet-password>", False)

            With _Output
                ' write RDR, RLR 
                Dim resultRange As Excel.Range = .Range("percentile").Offset(1, 0)
                pvUtilities.ArrayToRange(resultRange, _percentile, True)
                resultRange = .Range("RDR").Offset(1, 0)
                pvUtilities.ArrayToRange(resultRange, _RDR, True)
                resultRange = .Range("RRR").Offset(1, 0)
                pvUtilities.ArrayToRange(resultRange, recoveryRate, True)
                resultRange = .Range("RLR").Offset(1, 0)
                pvUtilities.ArrayToRange(resultRange, _RLR, True)

                .Range("Sim_term").Value = _term
            End With

        Finally
            Call pvUtilities.ProtectSheet(_Output, "<sheet-password>", True)
            Call pvUtilities.ReleaseAnyComObject(tempRange)
        End Try
    End Sub

    ''' <summary>
    ''' publishes the industry distribution to the target location
    ''' </summary>
    Public Sub industryDistribution(ByVal target As VBAdaptor.DataModel.Locations.ExcelLocation, ByVal _industryNames() As String, ByVal _industry_exp() As Double)
        ' Every error, the size mismatch included, is passed to pvUtilities.ReportException and
        ' then rethrown to the caller.
        Try
            If (UBound(_industryNames) <> UBound(_industry_exp)) Then
                Throw New ArgumentException("_industryNames and _industry_exp wrong size")
            End If
            ' Industries and countries pass True to TrimTable, while ratingDistribution passes
            ' False for the same parameter.
            Dim table As Object(,) = pvUtilities.TrimTable(_industryNames, _industry_exp, True)
            target.Publish(table)
        Catch Ex As Exception
            pvUtilities.ReportException(Ex)
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' publishes the country distribution to the target location
    ''' </summary>
    Public Sub countryDistribution(ByVal target As VBAdaptor.DataModel.Locations.ExcelLocation, ByVal _countryNames() As String, ByVal _country_exp(,) As Double)
        Try
            ' There is no size check here. The loop needs a row in _country_exp for every name,
            ' and only the second column (index 1) is published.
            Dim n As Integer = UBound(_countryNames)
            Dim countryExp(n) As Double
            Dim table As Object(,)
            For i As Integer = 0 To n
                countryExp(i) = _country_exp(i, 1)
            Next
            table = pvUtilities.TrimTable(_countryNames, countryExp, True)
            target.Publish(table)
        Catch Ex As Exception
            pvUtilities.ReportException(Ex)
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' publishes the rating distribution to the target location
    ''' </summary>
    Public Sub ratingDistribution(ByVal target As VBAdaptor.DataModel.Locations.ExcelLocation, ByVal _ratingNames() As String, ByVal _rating_exp() As Double)
        Try
            If (UBound(_ratingNames) <> UBound(_rating_exp)) Then
                Throw New ArgumentException("_industryNames and _industry_exp wrong size")
            End If
            Dim table As Object(,) = pvUtilities.TrimTable(_ratingNames, _rating_exp, False)
            target.Publish(table)
        Catch Ex As Exception
            pvUtilities.ReportException(Ex)
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' set default values in _default_timing
    ''' </summary>
    Public Sub setDefaultTimings(ByRef _defaultTimingSh As Excel.Worksheet, ByVal _default_timing() As Double, ByVal _numberMonths As Integer)

        ' Months are numbered 1 to _numberMonths but stored 0-based, so the upper bound must be at
        ' least _numberMonths - 1.
        If (UBound(_default_timing) < _numberMonths - 1) Then
            Throw New ArgumentException("_default_timing wrong size")
        End If
        Try
            Call pvUtilities.ProtectSheet(_defaultTimingSh, "<sheet-password>", False)

            With _defaultTimingSh
                ' Sized _numberMonths + 1, which is one element more than the months filled below,
                ' so the last slot stays 0.
                Dim probabilities(_numberMonths) As Double
                Dim sum_defaults As Double = 0
                For i As Integer = 1 To _numberMonths
                    sum_defaults = sum_defaults + _default_timing(i - 1)
                Next

                ' The weights are normalized to sum to 1: weights 2, 1, 1 sum to 4 and become 0.5,
                ' 0.25, 0.25. When the total is zero nothing is written and the sheet keeps its
                ' earlier values.
                If (sum_defaults > 0) Then
                    For i As Integer = 1 To _numberMonths
                        probabilities(i - 1) = _default_timing(i - 1) / sum_defaults
                    Next

                    ' Offset(1, 1) places the column one row below the default_timing header and
                    ' one column to its right.
                    Dim tempRange As Excel.Range = .Range("default_timing").Offset(1, 1)
                    pvUtilities.ArrayToRange(tempRange, probabilities, True)
                End If
            End With

        Finally
            Call pvUtilities.ProtectSheet(_defaultTimingSh, "<sheet-password>", True)

        End Try
    End Sub

    ''' <summary>
    ''' shows the simulation results for the AAA-losses
    ''' </summary>
    Public Sub refreshChart(ByRef _chart As Excel.Chart, _
                            ByVal _ind As Integer, ByVal xVals() As Double, ByVal yVals() As Double)
        ' Series indexes are 1-based. An index of 0 or one above the chart's series count is
        ' rejected before any series changes. Or evaluates both sides, so the count is read even
        ' when _ind is already out of range.
        If _ind <= 0 Or _ind > CType(_chart.SeriesCollection(), Excel.SeriesCollection).Count Then
            Throw New ArgumentException("No series number " & _ind.ToString)
        End If
        With _chart
            ' Assigning arrays stores fixed values in the series. The Range overload below makes
            ' the series refer to worksheet cells instead.
            CType(.SeriesCollection(_ind), Excel.Series).XValues = xVals
            CType(.SeriesCollection(_ind), Excel.Series).Values = yVals
        End With
    End Sub

    ''' <summary>
    ''' shows the simulation results for the AAA-losses
    ''' </summary>
    Public Sub refreshChart(ByRef _chart As Excel.Chart, _
                            ByVal _ind As Integer, ByVal xVals As Excel.Range, ByVal yVals As Excel.Range)

        If _ind <= 0 Or _ind > CType(_chart.SeriesCollection(), Excel.SeriesCollection).Count Then
            Throw New ArgumentException("No series number " & _ind.ToString)
        End If
        With _chart
            CType(.SeriesCollection(_ind), Excel.Series).XValues = xVals
            CType(.SeriesCollection(_ind), Excel.Series).Values = yVals
        End With
    End Sub

    ''' <summary>
    ''' refreshes the three distribution charts on _distributionsOut
    ''' </summary>
    Public Sub Distribution_Charts(ByVal _distributionsOut As Excel.Worksheet, _
                                   ByVal _probByNumberAmount() As Double, ByVal _probByNumberOfDefaulted() As Double, _
                                   ByVal _defaultAmount() As Double, ByVal _defaultPropor() As Double, _
                                   ByVal _WAR() As Double, ByVal _WAR_Propor() As Double)
        Try
            With _distributionsOut
                ' Charts are picked by their position in ChartObjects, so their order on the sheet
                ' decides which data each one receives.
                If CType(_distributionsOut.ChartObjects(), Excel.ChartObjects).Count < 3 Then
                    Throw New Exception("Distribution charts  not set up")
                End If
                Dim chart As Excel.Chart = CType(.ChartObjects(1), Excel.ChartObject).Chart
                ' Each of the three charts gets an x/y pair in its first series: default amounts,
                ' then number-of-defaults probabilities, then the WAR pair.
                refreshChart(chart, 1, _defaultAmount, _defaultPropor)
                chart = CType(.ChartObjects(2), Excel.ChartObject).Chart
                refreshChart(chart, 1, _probByNumberAmount, _probByNumberOfDefaulted)
                chart = CType(.ChartObjects(3), Excel.ChartObject).Chart
                refreshChart(chart, 1, _WAR, _WAR_Propor)
            End With
        Catch Ex As Exception
            ' The error is reported but not rethrown, so the caller carries on.
            ' Convergence_Charts, by contrast, lets its exceptions propagate.
            pvUtilities.ReportException(Ex)
        End Try
    End Sub

    ''' <summary>
    ''' refreshes the two convergence charts on _convergenceOut
    ''' </summary>
    Public Sub Convergence_Charts(ByVal _convergenceOut As Excel.Worksheet, _
                                  ByVal _AAAExpLossX() As Double, ByVal _AAAExpLossY() As Double, _
                                  ByVal _AAAStDevX() As Double, ByVal _AAAStDevY() As Double)
        With _convergenceOut
            ' Like Distribution_Charts, this depends on chart order on the sheet and does not
            ' touch sheet protection.
            If CType(_convergenceOut.ChartObjects(), Excel.ChartObjects).Count < 2 Then
                Throw New Exception("Convergence charts not set up")
            End If
            Dim chart As Excel.Chart = CType(.ChartObjects(1), Excel.ChartObject).Chart
            refreshChart(chart, 1, _AAAExpLossX, _AAAExpLossY)
            chart = CType(.ChartObjects(2), Excel.ChartObject).Chart
            refreshChart(chart, 1, _AAAStDevX, _AAAStDevY)
        End With
    End Sub

    ''' <summary>
    ''' set the distribution for _distributionsOut and _distributionsOut_Chart 
    ''' </summary>
    Public Sub setDistributions(ByRef _distributionsOut As Excel.Worksheet, _
                                ByRef _numberDefaultedAssets() As Double, ByRef _notionalout(,) As Double, ByRef _Lossout(,) As Double, _
                                ByVal _numOutputLevels As Integer, ByVal _numSims As Integer)
        ' The second dimension of both 2-D inputs holds the output levels, and the loop below
        ' reads columns 0 to _numOutputLevels - 1.
        If (UBound(_notionalout, 2) < _numOutputLevels) Then
            Throw New ArgumentException("_notionalout wrong size")
        End If
        If (UBound(_Lossout, 2) < _numOutputLevels) Then
            Throw New ArgumentException("_WAR_out wrong size")
        End If
        ' _numSims is the divisor that turns counts into frequencies, so zero or negative values
        ' are rejected before the sheet is touched.
        If _numSims <= 0 Then
            Throw New ArgumentException("_numSims <= 0")
        End If
        Try
            pvUtilities.ProtectSheet(_distributionsOut, "<sheet-password>", False)
            With _distributionsOut
                ' clear contents
                .Range("clear_Numberout").ClearContents()

                ' Finds the highest index with a positive count so trailing zero buckets are not
                ' written. For counts 5, 3, 0, 2, 0, 0, lastNonZero is 3 and rows 0 to 3 are
                ' written, the inner zero included. If every count is zero, only row 0 is written.
                Dim lastNonZero As Integer = 0
                For i As Integer = LBound(_numberDefaultedAssets) To UBound(_numberDefaultedAssets)
                    If _numberDefaultedAssets(i) > 0 Then
                        lastNonZero = i
                    End If
                Next

                Dim numberOut_idx(lastNonZero) As Double
                Dim numberOut(lastNonZero) As Double
                ' The loop starts at LBound but the output arrays are 0-based, so the input must
                ' start at index 0.
                For i As Integer = LBound(_numberDefaultedAssets) To lastNonZero
                    numberOut_idx(i) = i
                    numberOut(i) = _numberDefaultedAssets(i)
                Next
                ' The index column goes one row below out_number, and the counts go into the next
                ' column, so each count sits beside its index.
                Dim tempRange As Excel.Range = .Range("out_number").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, numberOut_idx, True)
                tempRange = .Range("out_number").Offset(1, 1)
                pvUtilities.ArrayToRange(tempRange, numberOut, True)


                ' All target blocks are cleared first, so a run with fewer output levels leaves no
                ' stale rows from an earlier run.
                .Range("clear_DefaultAmount").ClearContents()
                .Range("clear_AAALossOut").ClearContents()
                .Range("clear_AALossOut").ClearContents()
                .Range("clear_ALossOut").ClearContents()
                .Range("clear_BaseLossOut").ClearContents()

                'set notional distribution
                Dim notionalOutOut_AAA(_numOutputLevels - 1) As Double
                Dim notionalOutOut_AAchangeprobab(_numOutputLevels - 1) As Double

                Dim l_out_AAA(_numOutputLevels - 1) As Double
                Dim l_out_AAchangeprobab(_numOutputLevels - 1) As Double
                Dim l_out_Achange(_numOutputLevels - 1) As Double
                Dim l_out_BaseLossprobab(_numOutputLevels - 1) As Double
                Dim RDR(_numOutputLevels - 1) As Double

                ' Row 0 of each 2-D input is copied unchanged as x-values. The other rows are
                ' divided by _numSims, so 250 out of 1000 simulations becomes 0.25. _Lossout needs
                ' rows 0 to 4.
                For i As Integer = 0 To _numOutputLevels - 1
                    notionalOutOut_AAA(i) = _notionalout(0, i)
                    notionalOutOut_AAchangeprobab(i) = _notionalout(1, i) / _numSims

                    l_out_AAA(i) = _Lossout(0, i)
                    l_out_AAchangeprobab(i) = _Lossout(1, i) / _numSims
                    l_out_Achange(i) = _Lossout(2, i) / _numSims
                    l_out_BaseLossprobab(i) = _Lossout(3, i) / _numSims
                    RDR(i) = _Lossout(4, i) / _numSims
                Next

                tempRange = .Range("out_defaultAmount").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, notionalOutOut_AAA, True)

                tempRange = .Range("out_defaultAmount").Offset(1, 1)
                pvUtilities.ArrayToRange(tempRange, notionalOutOut_AAchangeprobab, True)


                ' The same l_out_AAA column is the first column of all four loss blocks; only the
                ' second column differs between them.
                tempRange = .Range("out_AAALoss").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, l_out_AAA, True)

                tempRange = .Range("out_AAALoss").Offset(1, 1)
                pvUtilities.ArrayToRange(tempRange, l_out_AAchangeprobab, True)

                tempRange = .Range("out_AALoss").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, l_out_AAA, True)

                tempRange = .Range("out_AALoss").Offset(1, 1)
                pvUtilities.ArrayToRange(tempRange, l_out_Achange, True)

                tempRange = .Range("out_ALoss").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, l_out_AAA, True)

                tempRange = .Range("out_ALoss").Offset(1, 1)
                pvUtilities.ArrayToRange(tempRange, l_out_BaseLossprobab, True)

                tempRange = .Range("out_BaseLoss").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, l_out_AAA, True)

                tempRange = .Range("out_BaseLoss").Offset(1, 1)
                pvUtilities.ArrayToRange(tempRange, RDR, True)
            End With

        Finally
            Call pvUtilities.ProtectSheet(_distributionsOut, "<sheet-password>", True)
        End Try

    End Sub

    ''' <summary>
    ''' stores convergence results in the _convergenceSh, in two columns so that these can be charted afterwards. 
    ''' </summary>
    Public Sub setAAALosses(ByRef _convergenceSh As Excel.Worksheet, _
                                ByRef _AAAExpLoss() As Double, ByRef _AAASTDev() As Double, ByVal _numOutputLevels As Integer)
        ' Only the first _numOutputLevels entries of each array are used, so an upper bound of
        ' _numOutputLevels - 1 is enough.
        If (UBound(_AAAExpLoss) < _numOutputLevels - 1) Then
            Throw New ArgumentException("_AAAExpLoss wrong size")
        End If
        If (UBound(_AAASTDev) < _numOutputLevels - 1) Then
            Throw New ArgumentException("_AAASTDev wrong size")
        End If
        Try
            pvUtilities.ProtectSheet(_convergenceSh, "<sheet-password>", False)

            ' re-size output, necessary to write 
            Dim temp_convergence_x(_numOutputLevels) As Double
            Dim temp_convergence_y As Object(,)

            ' now hive a full copy of the arrays AAAExpLoss, AAASTDev that can be charted
            Dim temp_AAA_ExpLoss(_numOutputLevels) As Double
            ' Array.Copy takes the first _numOutputLevels elements into arrays that are one
            ' element longer, so the final element of each copy stays 0.
            Array.Copy(_AAAExpLoss, temp_AAA_ExpLoss, _numOutputLevels)
            Dim temp_AAA_STDev(_numOutputLevels) As Double
            Array.Copy(_AAASTDev, temp_AAA_STDev, _numOutputLevels)

            With _convergenceSh
                ' clear contents
                .Range("clear_convergenz").ClearContents()

                Dim tempRange As Excel.Range = .Range("out_AAAExpLoss").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, temp_AAA_ExpLoss, True)

                ' export STDdevModule.
                tempRange = .Range("out_AAAStDev").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, temp_AAA_STDev, True)

                ' export Y-axis, simulation steps on the x-axis so that AAAExpLoss, 
                ' AAASTDev cane be charted afterwards
                temp_convergence_y = .Range("out_AAAExpLoss").Offset(1, -1).Resize(_numOutputLevels, 1).Value
                For i As Integer = LBound(temp_convergence_y) To UBound(temp_convergence_y)
                    temp_convergence_x(i - 1) = CDbl(temp_convergence_y(i, 1))
                Next
            End With
        Finally
            Call pvUtilities.ProtectSheet(_convergenceSh, "<sheet-password>", True)
        End Try

    End Sub

    ''' <summary>
    ''' set fields in _defaultCorrSh with the data from the simulation 
    ''' </summary>
    Public Sub setDefaultRateCorrelation(ByRef _defaultCorrSh As Excel.Worksheet, _
                                         ByVal _Sim_Default_Rate_Assets() As Double, ByVal _Sim_Default_Corr_Assets(,) As Double, _
                                         ByVal _Sim_Default_Rate_CDOS() As Double, ByVal _Sim_Default_Corr_CDOS(,) As Double, _
                                         ByVal _numOutputLevels As Integer)
        ' Each rate vector needs _numOutputLevels entries and each correlation matrix at least
        ' that many rows and columns, because the matrices fill a square block of that size.
        If (UBound(_Sim_Default_Rate_Assets) < _numOutputLevels - 1) Then
            Throw New ArgumentException("_Sim_Default_Rate_Assets data wrong size")
        End If
        If (UBound(_Sim_Default_Rate_CDOS) < _numOutputLevels - 1) Then
            Throw New ArgumentException("_Sim_Default_Rate_CDOS data wrong size")
        End If
        If (UBound(_Sim_Default_Corr_Assets, 1) < _numOutputLevels - 1) Then
            Throw New ArgumentException("_Sim_Default_Corr_Assets data wrong size")
        End If
        If (UBound(_Sim_Default_Corr_Assets, 2) < _numOutputLevels - 1) Then
            Throw New ArgumentException("_Sim_Default_Corr_Assets data wrong size")
        End If
        If (UBound(_Sim_Default_Corr_CDOS, 1) < _numOutputLevels - 1) Then
            Throw New ArgumentException("_Sim_Default_Corr_CDOS data wrong size")
        End If
        If (UBound(_Sim_Default_Corr_CDOS, 2) < _numOutputLevels - 1) Then
            Throw New ArgumentException("_Sim_Default_Corr_CDOS data wrong size")
        End If
        Try
            Call pvUtilities.ProtectSheet(_defaultCorrSh, "<sheet-password>", False)

            With _defaultCorrSh
                ' The sheet is recalculated before its clear ranges are emptied and the new values
                ' written.
                .Calculate()

                .Range("clear_Def_Prob_Corr_1").ClearContents()
                .Range("clear_Def_Prob_Corr_2").ClearContents()

                Dim tempRange As Excel.Range = .Range("Asset_Default_Rate").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, _Sim_Default_Rate_Assets, True)
                ' Resize fixes the target to _numOutputLevels by _numOutputLevels cells. A larger
                ' matrix is written only in its top-left part of that size.
                .Range("Asset_Default_Correlation").Resize(_numOutputLevels, _numOutputLevels).Value = _Sim_Default_Corr_Assets
                tempRange = .Range("CDO_Default_Rate").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, _Sim_Default_Rate_CDOS, True)
                .Range("CDO_Default_Correlation").Resize(_numOutputLevels, _numOutputLevels).Value = _Sim_Default_Corr_CDOS
            End With

        Finally
            Call pvUtilities.ProtectSheet(_defaultCorrSh, "<sheet-password>", True)
        End Try
    End Sub
    ''' <summary>
    ''' for each Notes rating in a_notesRating, identify the corresponding rating number in a_FitchRatings
    ''' </summary>
    Private Function getNotesRatingNumber(ByVal a_notesRating(,) As Object, ByVal a_FitchRatings() As String) As Integer()
        ' a_notesRating is either a range Value or a caller-built array with lower bounds 1, so
        ' rows 1 to m fill the 0-based notesIndex slots 0 to m - 1.
        Dim m As Integer = UBound(a_notesRating, 1)

        Dim notesIndex(m - 1) As Integer
        Try
            For i As Integer = 1 To m
                ' 200 is the not-found marker that getandWritePercentiles tests for. It stays when
                ' no Fitch entry equals the rating text.
                notesIndex(i - 1) = 200
                ' Every entry of a_FitchRatings is compared, and j is returned 1-based. The first
                ' match wins, so a duplicated rating maps to its lowest index. Example: a match at
                ' a_FitchRatings(1) gives 2.
                For j As Integer = 1 To UBound(a_FitchRatings) + 1
                    If (a_notesRating(i, 1).ToString = a_FitchRatings(j - 1)) Then
                        notesIndex(i - 1) = j
                        Exit For
                    End If
                Next
            Next

        Catch Ex As Exception
            ' On failure the partial result is dropped and the exception rethrown, so Return is
            ' never reached with a half-filled array.
            If notesIndex IsNot Nothing Then
                notesIndex = Nothing
            End If
            Throw Ex
        End Try
        Return notesIndex
    End Function

    ''' <summary>
    ''' lookup default probability in _default_prob_map corresponding to the given _term_M and _NotesRating_Num
    ''' </summary>
    ''' <param name="_term_M">the maturity of the portfolio (in months)</param>
    ''' <param name="_NotesRating_Num">the Fitch rating</param>
    ''' <param name="_Default_prob_map">2-dimensional array, maturity on the rows (all values), Fitch ratings on the columns</param>
    ''' <param name="_invertPercentile">True for high values of default probability as low percentile numbers (for defaults), FALSE for RDR (higher is better). Default False. </param>
    ''' <param name="_interpolate">True if linear interpolation for the values between the months should be used. FALSE otherwise (searches the closest month number</param>
    Public Function lookupDefaultProbability(ByVal _term_M As Integer, _
                                             ByVal _NotesRating_Num As Integer, _
                                             ByVal _Default_prob_map(,) As Double, _
                                             Optional ByVal _invertPercentile As Boolean = False, Optional ByVal _interpolate As Boolean = False) As Double
        Dim defaultProbability As Double = 0
        Try
            ' GetLength(0) is the row count of the map. The column is _NotesRating_Num - 1, so
            ' rating numbers are 1-based, as getNotesRatingNumber produces them.
            Dim maxTerm As Integer = _Default_prob_map.GetLength(0)

            If _interpolate Then

                ' In this branch rows stand for whole years: t1 counts full years and tdiff the
                ' leftover months. A 30-month term gives tdiff 6 and t1 2, so the result is 1
                ' minus the value halfway between rows 1 and 2 of the rating's column.
                Dim tdiff As Integer = _term_M Mod 12

                Dim t1 As Integer = CInt((_term_M - tdiff) / 12)

                ' Terms under a year scale row 0 by the fraction of the year, so a 6-month term
                ' gives 1 - 0.5 times row 0.
                If t1 = 0 Then
                    ' simple linear shape
                    defaultProbability = 1 - _Default_prob_map(0, _NotesRating_Num - 1) * tdiff / 12
                End If
                If (t1 < maxTerm And t1 > 0) Then
                    defaultProbability = 1 - (_Default_prob_map(t1 - 1, _NotesRating_Num - 1) + tdiff / 12 _
                                                                * (_Default_prob_map(t1, _NotesRating_Num - 1) - _Default_prob_map(t1 - 1, _NotesRating_Num - 1)))
                End If
                ' A term of maxTerm years or more uses the last row, with no extrapolation.
                If (t1 >= maxTerm) Then
                    defaultProbability = 1 - _Default_prob_map(maxTerm - 1, _NotesRating_Num - 1)
                End If
            Else
                ' Here rows stand for months: m months reads row m - 1, and a term past the row
                ' count is clamped to the last row. A term below 1 gives a negative row index, and
                ' the array access throws.
                If (_term_M > maxTerm) Then
                    _term_M = maxTerm
                End If
                defaultProbability = 1 - _Default_prob_map(_term_M - 1, _NotesRating_Num - 1)
            End If
            ' With _invertPercentile the two subtractions cancel and the raw map value is
            ' returned. Otherwise the result is one minus the map value.
            If (_invertPercentile) Then
                defaultProbability = 1 - defaultProbability
            End If

        Catch Ex As Exception
            defaultProbability = 0.0
            Throw Ex
        End Try
        Return defaultProbability
    End Function
    ''' <summary>
    ''' get and write percentiles into the _output sheet
    ''' </summary>
    Public Function getandWritePercentiles(ByRef _output As Excel.Worksheet, ByVal _term_M As Integer, ByVal _Fitch() As String, ByVal _Default_prob_map(,) As Double, _
                                           Optional ByVal _invertPercentile As Boolean = False, Optional ByVal _interpolate As Boolean = False) As Double()
        Dim percentile() As Double = Nothing
        Try
            pvUtilities.ProtectSheet(_output, "<sheet-password>", False)
            With _output
                ' The notes ratings are listed downward from the Notes_RatingStart cell, and that
                ' cell is included.
                Dim startCell As Excel.Range = .Range("Notes_RatingStart")
                Dim notesRatingList As Object(,)
                ' A single cell's Value is a scalar, and End(xlDown) from a cell followed by a
                ' blank jumps past the list. So for one rating a 1-by-1 array with lower bounds 1
                ' is built to match the multi-cell shape. Otherwise the block runs to the last
                ' cell before the first blank.
                If startCell.Offset(1, 0).Value Is Nothing Then
                    notesRatingList = CType(Array.CreateInstance(GetType(Object), New Integer() {1, 1}, New Integer() {1, 1}), Object(,))
                    notesRatingList(1, 1) = startCell.Value
                Else
                    notesRatingList = .Range(startCell, startCell.End(Excel.XlDirection.xlDown)).Value
                End If

                ' get list of all rating numbers, 200 if not found. 
                Dim NotesRatingNumber() As Integer = getNotesRatingNumber(notesRatingList, _Fitch)

                ' UBound of the 1-based list equals the rating count, so percentile gets one
                ' 0-based slot per rating.
                ReDim percentile(UBound(notesRatingList) - 1)

                ' set percentile for these calculations, 
                For i As Integer = 0 To UBound(notesRatingList) - 1
                    ' Ratings missing from _Fitch get 0.5. For the list AAA, XYZ against _Fitch
                    ' {"AAA", "AA"}, the numbers are 1 and 200, so AAA is looked up in column 0 of
                    ' the map and XYZ becomes 0.5.
                    If (NotesRatingNumber(i) <> 200) Then
                        percentile(i) = lookupDefaultProbability(_term_M, NotesRatingNumber(i), _Default_prob_map, _invertPercentile, _interpolate)
                    Else
                        percentile(i) = 0.5
                    End If
                Next
                ' write percentile to output
                Dim tempRange As Excel.Range = .Range("Percentile").Offset(1, 0)
                pvUtilities.ArrayToRange(tempRange, percentile, True)
                ' The term written here is the same _term_M used for every lookup above, so the
                ' sheet records which term the percentiles belong to.
                .Range("Sim_term").Value = _term_M
            End With

        Catch Ex As Exception
            If percentile IsNot Nothing Then
                percentile = Nothing
            End If
            Throw Ex
        Finally
            ' Protection is restored here whether the writes succeeded or an exception is being
            ' rethrown.
            Call pvUtilities.ProtectSheet(_output, "<sheet-password>", True)
        End Try

        Return percentile
    End Function

End Module
End Namespace
