Namespace DataModel.Wrappers
Partial Public Module CorporatePortfolio

    Partial Public Class pvWrapperPortfolioCorp

        ''' <summary>
        ''' Checks the asset input columns of every asset row. Required: asset ID (unique across the
        ''' portfolios of this validation), issuer ID, notional (not negative), maturity, Fitch rating,
        ''' country, industry and seniority. The other columns may be blank, and must hold a listed
        ''' value or a number in range when filled.
        ''' </summary>
        Private Sub ValidateAssets(ByRef _data As Object(,), ByRef _badCoords As Collection)
            Dim vd As globalData.ValidationData = globalData.ValidationData.Instance
            Dim countries As List(Of String) = vd.GetCountryList.ConvertAll(makeLowerCase)
            Dim industries As List(Of String) = vd.GetCorpIndustryList.ConvertAll(makeLowerCase)
            Dim assetIDs As List(Of String) = vd.GetAssetIDList
            Dim numAssets As Integer = NumberAssets()
            For Each area As KeyValuePair(Of String, PCMTypes.CoordinatePair) In InnerBlocksPresentHelper(coords_, 0)
                For c As Integer = area.Value.TopLeft.Col To area.Value.BottomRight.Col
                    For ast As Integer = 0 To numAssets - 1
                        Dim r As Integer = area.Value.TopLeft.Row + ast
                        Dim coord As New PCMTypes.XlCoordinate(r, c)
                        Select Case area.Key
                            Case "CorpAssetId" : pvUtilities.BadPortfolioStringID(_data(r, c), coord, _badCoords, False, assetIDs)
                            Case "CorpIssuerId" : pvUtilities.BadPortfolioCheckStringInput(_data(r, c), coord, False, _badCoords)
                            Case "CorpMasterNotional" : pvUtilities.BadPortfolioNumericInput(_data(r, c), coord, _badCoords, False, 0)
                            Case "CorpMaturity" : pvUtilities.BadPortfolioDateInput(_data(r, c), coord, _badCoords, False)
                            Case "CorpCurrentBalDate" : pvUtilities.BadPortfolioDateInput(_data(r, c), coord, _badCoords, True)
                            Case "CorpFitchRating" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, vd.GetFitchRatingsList, False, _badCoords)
                            Case "CorpMIR", "CorpAlternativeRating2" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, vd.GetFitchRatingsList, True, _badCoords)
                            Case "CorpAlternativeRating1" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, vd.GetMoodysRatingsList, True, _badCoords)
                            Case "CorpFitchRatingStatus", "CorpAlternativeRatingStatus1", "CorpAlternativeRatingStatus2"
                                pvUtilities.BadPortfolioStringInput(_data(r, c), coord, vd.GetRatingStatusList, True, _badCoords)
                            Case "CorpCountry" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, countries, False, _badCoords)
                            Case "CorpIndustry" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, industries, False, _badCoords)
                            Case "CorpSeniority" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, vd.GetCorpSeniorityList, False, _badCoords)
                            Case "CorpOcuSelection" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, vd.GetYesList, True, _badCoords)
                            Case "CORPIRBasis" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, vd.GetSAbasisRateList, True, _badCoords)
                            Case "CorpDPMultiplier", "CorpRRMultiplier", "CorpRE", "CorpRT"
                                pvUtilities.BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True, 0)
                            Case "CORPIRFloor", "CORPIRMargin" : pvUtilities.BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True)
                            Case "CorpAssetSpecificRRStart" : pvUtilities.BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True, 0, 1)
                        End Select
                    Next
                Next
            Next
        End Sub

        ''' <summary>
        ''' Checks the result columns: the final rating is a listed rating, PDs and recovery rates lie
        ''' between 0 and 1, the weighted average life and the expected loss are not negative. Blank
        ''' cells (no run yet) pass.
        ''' </summary>
        Private Sub ValidateAssetOutputs(ByRef _data As Object(,), ByRef _badCoords As Collection)
            pvUtilities.ValidateAssetOutputsHelper(_data, InnerBlocksPresentHelper(coords_, 0), "Corp", NumberAssets(), _badCoords)
        End Sub

        ''' <summary>
        ''' An asset's notional in an inner CDO is a number, not negative, and needs that inner CDO's
        ''' maturity, attachment and detachment (the same column of the inner properties), without
        ''' which WriteToXML writes no inner CDO for it.
        ''' </summary>
        Private Sub ValidateInnerCdoNotionals(ByRef _data As Object(,), ByRef _badCoords As Collection)
            Dim blocks As Dictionary(Of String, PCMTypes.CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)
            Dim notionals As PCMTypes.CoordinatePair = Nothing
            If Not blocks.TryGetValue("CorpInnerCdoNotionalStart", notionals) Then Exit Sub
            Dim numAssets As Integer = NumberAssets()
            For i As Integer = 0 To notionals.BottomRight.Col - notionals.TopLeft.Col
                Dim c As Integer = notionals.TopLeft.Col + i
                Dim cdoDefined As Boolean = True
                For Each key As String In New String() {"CDOTerm", "CDOattachpoint", "CDOdetachpoint"}
                    Dim prop As PCMTypes.CoordinatePair = Nothing
                    If Not blocks.TryGetValue(key, prop) OrElse CStr(_data(prop.TopLeft.Row, prop.TopLeft.Col + i)) = "" Then cdoDefined = False
                Next
                For ast As Integer = 0 To numAssets - 1
                    Dim r As Integer = notionals.TopLeft.Row + ast
                    If CStr(_data(r, c)) = "" Then Continue For
                    If Not pvUtilities.BadPortfolioNumericInput(_data(r, c), New PCMTypes.XlCoordinate(r, c), _badCoords, False, 0) AndAlso Not cdoDefined Then
                        _badCoords.Add(New PCMTypes.XlCoordinate(r, c))
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Each inner CDO (a column of the inner properties) is blank or complete: a maturity date,
        ''' and attachment below detachment, both between 0 and 1.
        ''' </summary>
        Private Sub ValidateInnerCdoProperties(ByRef _data As Object(,), ByRef _badCoords As Collection)
            Dim blocks As Dictionary(Of String, PCMTypes.CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)
            Dim term As PCMTypes.CoordinatePair = Nothing
            Dim attach As PCMTypes.CoordinatePair = Nothing
            Dim detach As PCMTypes.CoordinatePair = Nothing
            If Not (blocks.TryGetValue("CDOTerm", term) AndAlso blocks.TryGetValue("CDOattachpoint", attach) AndAlso blocks.TryGetValue("CDOdetachpoint", detach)) Then Exit Sub
            For i As Integer = 0 To term.BottomRight.Col - term.TopLeft.Col
                Dim tc As New PCMTypes.XlCoordinate(term.TopLeft.Row, term.TopLeft.Col + i)
                Dim ac As New PCMTypes.XlCoordinate(attach.TopLeft.Row, attach.TopLeft.Col + i)
                Dim dc As New PCMTypes.XlCoordinate(detach.TopLeft.Row, detach.TopLeft.Col + i)
                If CStr(_data(tc.Row, tc.Col)) = "" AndAlso CStr(_data(ac.Row, ac.Col)) = "" AndAlso CStr(_data(dc.Row, dc.Col)) = "" Then Continue For
                pvUtilities.BadInnerCdoDateInput(_data(tc.Row, tc.Col), tc, _badCoords, False)
                Dim badAttach As Boolean = pvUtilities.BadPortfolioNumericInput(_data(ac.Row, ac.Col), ac, _badCoords, False, 0, 1)
                Dim badDetach As Boolean = pvUtilities.BadPortfolioNumericInput(_data(dc.Row, dc.Col), dc, _badCoords, False, 0, 1)
                If Not badAttach AndAlso Not badDetach AndAlso CDbl(_data(ac.Row, ac.Col)) >= CDbl(_data(dc.Row, dc.Col)) Then
                    _badCoords.Add(dc)
                End If
            Next
        End Sub

    End Class

End Module
End Namespace
