Namespace DataModel.Wrappers

    Partial Public Module SMEMapping

        Partial Public Class pvWrapperMappingSME

            ''' <summary>
            ''' Checks the mapping tables: each lender label (the IN column) stands once, since
            ''' WriteToSingleton keys a map by it, and maps to a listed value (industry, collateral
            ''' type, amortisation method, payment frequency, interest basis) or, for a bank internal
            ''' rating, to a one-year PD between 0 and 1. Bad cells go into _badCoords, the collection
            ''' Validate reports. The sheet holds no RMBS location tables, so the location collections
            ''' stay empty.
            ''' </summary>
            Private Sub ValidateMappingTables(ByRef _data As Object(,), ByRef _badCoords As Collection, _
                                              ByRef _coordsRMBSLocsDefITA As Collection, ByRef _coordsRMBSLocsESP As Collection, _
                                              ByRef _coordsRMBSLocsIRL As Collection, ByRef _coordsRMBSLocsNED As Collection, _
                                              ByRef _coordsRMBSLocsDefIRL As Collection)
                Dim vd As globalData.ValidationData = globalData.ValidationData.Instance()
                Dim tables As New Dictionary(Of String, Tuple(Of String, List(Of String))) From {
                    {"MapIndustryIN", Tuple.Create("MapIndustryGallemex", vd.GetCorpIndustryList().ConvertAll(makeLowerCase))},
                    {"MapCltTypeIN", Tuple.Create("MapCltTypeGallemex", vd.GetSMECollateralTypeList().ConvertAll(makeLowerCase))},
                    {"MapAmoMethodIN", Tuple.Create("MapAmoMethodGallemex", vd.GetSMEAmoProfileList())},
                    {"MapPayFrequIN", Tuple.Create("MapPayFrequGallemex", vd.GetSMEPayFreqList())},
                    {"MapSMEIRBasisIN", Tuple.Create("MapSMEIRBasisGallemex", vd.GetSAbasisRateList())},
                    {"MapBankIRIN", Tuple.Create("MapBankIRPD", CType(Nothing, List(Of String)))}}
                Dim present As Dictionary(Of String, PcmTypes.CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)
                Dim labels As PcmTypes.CoordinatePair = Nothing
                Dim targets As PcmTypes.CoordinatePair = Nothing
                For Each table As KeyValuePair(Of String, Tuple(Of String, List(Of String))) In tables
                    If Not (present.TryGetValue(table.Key, labels) AndAlso present.TryGetValue(table.Value.Item1, targets)) Then Continue For
                    Dim seen As New List(Of String)
                    For i As Integer = 0 To NumberRows(_data, table.Key) - 1
                        Dim lc As New PcmTypes.XlCoordinate(labels.TopLeft.Row + i, labels.TopLeft.Col)
                        Dim tc As New PcmTypes.XlCoordinate(targets.TopLeft.Row + i, targets.TopLeft.Col)
                        pvUtilities.BadPortfolioStringID(_data(lc.Row, lc.Col), lc, _badCoords, False, seen)
                        If table.Value.Item2 Is Nothing Then
                            pvUtilities.BadPortfolioNumericInput(_data(tc.Row, tc.Col), tc, _badCoords, False, 0, 1)
                        Else
                            pvUtilities.BadPortfolioStringInput(_data(tc.Row, tc.Col), tc, table.Value.Item2, False, _badCoords)
                        End If
                    Next
                Next
                HasResiCollateral(NumberRows(_data, "MapCltTypeIN"))
            End Sub

        End Class

    End Module

End Namespace
