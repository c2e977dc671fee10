Namespace DataModel.Wrappers

    Partial Public Module ABSPortfolio

        Partial Public Class pvWrapperPortfolioABS

            ''' <summary>
            ''' Checks the asset input columns of every asset row. Required: asset ID (unique across the
            ''' portfolios of this validation), issuer ID, notional (not negative), maturity, Fitch
            ''' rating, country, sub-sector and seniority. A REIT (sub-sector "REIT") takes a REIT
            ''' seniority, and its seniority cell goes into _REITCoords for the drop-down writer. The
            ''' other columns may be blank, and must hold a listed value or a number in range when filled.
            ''' </summary>
            Private Sub ValidateAssets(ByRef _data As Object(,), ByRef _badCoords As Collection, ByRef _REITCoords As Collection)
                Dim vd As globalData.ValidationData = globalData.ValidationData.Instance()
                Dim _country As List(Of String) = vd.GetCountryList().ConvertAll(makeLowerCase)
                Dim _subsector As List(Of String) = vd.GetABSSubSectorList().ConvertAll(makeLowerCase)
                Dim _assetIDs As List(Of String) = vd.GetAssetIDList()
                Dim _cpds As Dictionary(Of String, PcmTypes.CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)
                Dim _sub As PcmTypes.CoordinatePair = Nothing
                _cpds.TryGetValue("ABSSubSector", _sub)
                Dim _nAss As Integer = NumberAssets()
                For Each _area As KeyValuePair(Of String, PcmTypes.CoordinatePair) In _cpds
                    For c As Integer = _area.Value.TopLeft.Col To _area.Value.BottomRight.Col
                        For _ast As Integer = 0 To _nAss - 1
                            Dim r As Integer = _area.Value.TopLeft.Row + _ast
                            Dim _xlc As New PcmTypes.XlCoordinate(r, c)
                            Select Case _area.Key
                                Case "ABSAssetId" : BadPortfolioStringID(_data(r, c), _xlc, _badCoords, False, _assetIDs)
                                Case "ABSIssuerId" : BadPortfolioCheckStringInput(_data(r, c), _xlc, False, _badCoords)
                                Case "ABSMasterNotional" : BadPortfolioNumericInput(_data(r, c), _xlc, _badCoords, False, 0)
                                Case "ABSMaturity" : BadPortfolioDateInput(_data(r, c), _xlc, _badCoords, False)
                                Case "ABSCurrentBalDate" : BadPortfolioDateInput(_data(r, c), _xlc, _badCoords, True)
                                Case "ABSFitchRating" : BadPortfolioStringInput(_data(r, c), _xlc, vd.GetFitchRatingsList(), False, _badCoords)
                                Case "ABSAlternativeRating2" : BadPortfolioStringInput(_data(r, c), _xlc, vd.GetFitchRatingsList(), True, _badCoords)
                                Case "ABSAlternativeRating1" : BadPortfolioStringInput(_data(r, c), _xlc, vd.GetMoodysRatingsList(), True, _badCoords)
                                Case "ABSFitchRatingStatus", "ABSAlternativeRatingStatus1", "ABSAlternativeRatingStatus2"
                                    BadPortfolioStringInput(_data(r, c), _xlc, vd.GetRatingStatusList(), True, _badCoords)
                                Case "ABSZeroRRRating" : BadPortfolioStringInput(_data(r, c), _xlc, vd.GetZeroRRRatingList(), True, _badCoords)
                                Case "ABSCountry" : BadPortfolioStringInput(_data(r, c), _xlc, _country, False, _badCoords)
                                Case "ABSSubSector" : BadPortfolioStringInput(_data(r, c), _xlc, _subsector, False, _badCoords)
                                Case "ABSVintage" : BadPortfolioStringInput(_data(r, c), _xlc, vd.GetABSVintageList(), True, _badCoords)
                                Case "ABSStatic" : BadPortfolioStringInput(_data(r, c), _xlc, vd.GetYesNoBlankList(), True, _badCoords)
                                Case "ABSSeniority"
                                    If _sub IsNot Nothing AndAlso LCase(Trim(CStr(_data(_sub.TopLeft.Row + _ast, _sub.TopLeft.Col)))) = "reit" Then
                                        _REITCoords.Add(_xlc)
                                        BadPortfolioStringInput(_data(r, c), _xlc, vd.GetREITSeniorityList(), False, _badCoords)
                                    Else
                                        BadPortfolioStringInput(_data(r, c), _xlc, vd.GetABSSeniorityList(), False, _badCoords)
                                    End If
                                Case "ABSDPMultiplier", "ABSRRMultiplier", "ABSTrancheSize" : BadPortfolioNumericInput(_data(r, c), _xlc, _badCoords, True, 0)
                                Case "ABSAssetSpecificRRStart" : BadPortfolioNumericInput(_data(r, c), _xlc, _badCoords, True, 0, 1)
                            End Select
                        Next
                    Next
                Next
            End Sub

            ''' <summary>
            ''' Checks the result columns: the final and zero recovery ratings are listed ratings, PDs
            ''' and recovery rates lie between 0 and 1, the weighted average life and the expected loss
            ''' are not negative. Blank cells (no run yet) pass.
            ''' </summary>
            Private Sub ValidateAssetOutputs(ByRef _data As Object(,), ByRef _badCoords As Collection)
                pvUtilities.ValidateAssetOutputsHelper(_data, InnerBlocksPresentHelper(coords_, 0), "ABS", NumberAssets(), _badCoords)
            End Sub

        End Class

    End Module
End Namespace
