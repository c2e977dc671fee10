Namespace DataModel.Wrappers

    Partial Public Module PFPortfolio

        Partial Public Class pvWrapperPortfolioPF

            ''' <summary>
            '''   validate asset, issuer and sovereign rows. Required: asset ID (unique across the
            '''   portfolios of this validation) with an issuer ID of the issuer table, notional (not
            '''   negative), maturity, Fitch rating and seniority; issuer ID (unique) and local region;
            '''   sovereign name. The other columns may be blank, and must hold a listed value or a
            '''   number in range when filled.
            ''' </summary>
            ''' <param name="_data">data to validate</param>
            ''' <param name="_badCoords">bad locations</param>
            Private Sub ValidateAssets(ByRef _data(,) As Object, ByRef _badCoords As Collection)
                Dim vd As globalData.ValidationData = globalData.ValidationData.Instance
                Dim regions As List(Of String) = vd.GetPFLocalRegionList.ConvertAll(makeLowerCase)
                Dim countries As List(Of String) = vd.GetCountryList.ConvertAll(makeLowerCase)
                Dim assetIDs As List(Of String) = vd.GetAssetIDList
                Dim blocks As Dictionary(Of String, PcmTypes.CoordinatePair) = Me.InnerBlocksPresentHelper(Me.coords_, 0)
                Dim numIssuers As Integer = Me.NumberIssuers
                Dim issuerIDs As New List(Of String)
                Dim issuerIDsSeen As New List(Of String)
                Dim idPair As PcmTypes.CoordinatePair = Nothing
                If blocks.TryGetValue("PFIssuerId", idPair) Then
                    For i As Integer = 0 To numIssuers - 1
                        If CStr(_data(idPair.TopLeft.Row + i, idPair.TopLeft.Col)) <> "" Then issuerIDs.Add(CStr(_data(idPair.TopLeft.Row + i, idPair.TopLeft.Col)))
                    Next
                End If
                For Each area As KeyValuePair(Of String, PcmTypes.CoordinatePair) In blocks
                    ' issuer and sovereign columns have their own row counts
                    Dim numRows As Integer = Me.NumberAssets
                    Select Case area.Key
                        Case "PFIssuerName", "PFIssuerId", "PFIssuerType", "PFOcuSelection", "PFRegionLocal" : numRows = numIssuers
                        Case "PFSovName", "PFSovFRat", "PFSovFRatStatus" : numRows = Me.NumberSovereigns
                    End Select
                    For c As Integer = area.Value.TopLeft.Col To area.Value.BottomRight.Col
                        For row As Integer = 0 To numRows - 1
                            Dim r As Integer = area.Value.TopLeft.Row + row
                            Dim coord As New PcmTypes.XlCoordinate(r, c)
                            Select Case area.Key
                                Case "PFAssetId" : BadPortfolioStringID(_data(r, c), coord, _badCoords, False, assetIDs)
                                Case "PFAssetIssuerID" : BadPortfolioStringIDList(_data(r, c), coord, _badCoords, False, issuerIDs)
                                Case "PFMasterNotional" : BadPortfolioNumericInput(_data(r, c), coord, _badCoords, False, 0)
                                Case "PFMaturity" : BadPortfolioDateInput(_data(r, c), coord, _badCoords, False)
                                Case "PFCurrentBalDate" : BadPortfolioDateInput(_data(r, c), coord, _badCoords, True)
                                Case "PFFitchRating" : BadPortfolioStringInput(_data(r, c), coord, vd.GetFitchRatingsList, False, _badCoords)
                                Case "PFAlternativeRating2", "PFSovFRat" : BadPortfolioStringInput(_data(r, c), coord, vd.GetFitchRatingsList, True, _badCoords)
                                Case "PFAlternativeRating1" : BadPortfolioStringInput(_data(r, c), coord, vd.GetMoodysRatingsList, True, _badCoords)
                                Case "PFFitchRatingStatus", "PFAlternativeRatingStatus1", "PFAlternativeRatingStatus2", "PFSovFRatStatus"
                                    BadPortfolioStringInput(_data(r, c), coord, vd.GetRatingStatusList, True, _badCoords)
                                Case "PFSeniority" : BadPortfolioStringInput(_data(r, c), coord, vd.GetPFSeniorityList, False, _badCoords)
                                Case "PFDPMultiplier", "PFRRMultiplier", "PFEASD" : BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True, 0)
                                Case "PFAssetSpecificRRStart" : BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True, 0, 1)
                                Case "PFIssuerId" : BadPortfolioStringID(_data(r, c), coord, _badCoords, False, issuerIDsSeen)
                                Case "PFOcuSelection" : BadPortfolioStringInput(_data(r, c), coord, vd.GetYesList, True, _badCoords)
                                Case "PFRegionLocal" : BadPortfolioStringInput(_data(r, c), coord, regions, False, _badCoords)
                                Case "PFSovName" : BadPortfolioStringInput(_data(r, c), coord, countries, False, _badCoords)
                            End Select
                        Next
                    Next
                Next
            End Sub

            ''' <summary>
            '''   validate the result columns: the final rating is a listed rating, PDs and recovery
            '''   rates lie between 0 and 1, the weighted average life and the expected loss are not
            '''   negative. Blank cells (no run yet) pass.
            ''' </summary>
            ''' <param name="_data">data to validate</param>
            ''' <param name="_badCoords">bad locations</param>
            Private Sub ValidateAssetOutputs(ByRef _data(,) As Object, ByRef _badCoords As Collection)
                pvUtilities.ValidateAssetOutputsHelper(_data, InnerBlocksPresentHelper(coords_, 0), "PF", NumberAssets(), _badCoords)
            End Sub

        End Class

    End Module

End Namespace
