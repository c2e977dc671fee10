' Applies a portfolio edit requested from a worksheet to the simulation process. PerformEdit
' either applies the edit to everything, or maps the sheet name to the data components it holds
' and edits those. The mapping uses GetAssetTypeAndComponent for portfolio, parameter and stats
' sheets and GetOutputComponent for result sheets. Both mapping functions return an empty list for
' a sheet name they do not know, and then nothing is changed.
Imports VBAdaptor.Processes
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.Collections
Imports VBAdaptor.DataModel.Wrappers.WrapperFactory

Public Module utils
    ''' <summary>
    ''' When the all-assets flag is set, the edit runs once on the whole process and the method
    ''' returns. ClearPortfolios and ExamplePortfolios are acted on only in that branch, and any
    ''' other edit type does nothing there.
    ''' </summary>
    Public Sub PerformEdit(ByRef _simProcess As SimulationProcess, _sheetName As String, _allAssetsFlag As Boolean, _editType As PortfolioEditing)

        If _allAssetsFlag Then

            Select Case _editType
                Case PortfolioEditing.ClearData
                    _simProcess.Clear()

                Case PortfolioEditing.ResetData
                    _simProcess.Reset()

                Case PortfolioEditing.ClearColours
                    _simProcess.ClearColours()

                Case PortfolioEditing.setZero
                    _simProcess.setZero()

                Case PortfolioEditing.ClearPortfolios
                    _simProcess.ClearPortfolios(False)

                Case PortfolioEditing.ExamplePortfolios
                    _simProcess.ResetPortfolios()

                Case Else
            End Select

            Return

        End If


        ' Only the first entry is used, and GetAssetTypeAndComponent adds at most one.
        Dim AssetTypes As List(Of ExcelWrappers) = GetAssetTypeAndComponent(_sheetName)

        If AssetTypes.Count > 0 Then

            Dim assetType As ExcelWrappers = AssetTypes(0)

            ' ClearPortfolios and ExamplePortfolios fall to Case Else here, so a single-sheet
            ' request of either kind changes nothing.
            Select Case _editType
                Case PortfolioEditing.ClearData
                    _simProcess.Clear(assetType)

                Case PortfolioEditing.ResetData
                    _simProcess.Reset(assetType)

                Case PortfolioEditing.ClearColours
                    _simProcess.ClearColours(assetType)

                Case PortfolioEditing.setZero
                    _simProcess.setZero(assetType)

                Case Else

            End Select
        End If

        ' Runs even when an asset component was found above. Only ClearData acts on output
        ' components, clearing each one returned.
        Dim OutputTypes As List(Of ExcelWrappers) = GetOutputComponent(_sheetName)

        If OutputTypes.Count > 0 Then
            Select Case _editType
                Case PortfolioEditing.ClearData

                    For Each assetType As ExcelWrappers In OutputTypes
                        _simProcess.Clear(assetType)
                    Next

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Compares the sheet name with fixed captions using the = operator and returns at most one
    ''' component. It returns an empty list when no caption matches, so a renamed sheet maps to
    ''' nothing.
    ''' </summary>
    Public Function GetAssetTypeAndComponent(_sheetName As String) As List(Of ExcelWrappers)

        Dim me2 As New List(Of ExcelWrappers)

        If _sheetName = "Corporate Portfolio" Then
            me2.Add(ExcelWrappers.PortfolioCorp)
        ElseIf _sheetName = "ABS Portfolio" Then
            me2.Add(ExcelWrappers.PortfolioABS)
        ElseIf _sheetName = "Corporate Parameters" Then
            me2.Add(ExcelWrappers.ParametersCorp)
        ElseIf _sheetName = "ABS Parameters" Then
            me2.Add(ExcelWrappers.ParametersABS)
        ElseIf _sheetName = "Simulation Parameters" Then
            me2.Add(ExcelWrappers.ParametersSimulation)
        ElseIf _sheetName = "Corporate SME Portfolio" Then
            me2.Add(ExcelWrappers.PortfolioSME)
        ElseIf _sheetName = "PF Portfolio" Then
            me2.Add(ExcelWrappers.PortfolioPF)
        ElseIf _sheetName = "PF Parameters" Then
            me2.Add(ExcelWrappers.ParametersPF)
        ElseIf _sheetName = "SME Ptfl Mapping" Then
            me2.Add(ExcelWrappers.MappingSME)
        ElseIf _sheetName = "Simulation Summary" Then
            me2.Add(ExcelWrappers.OutputSimulationSummary)
        ElseIf _sheetName = "Corp Stats" Then
            me2.Add(ExcelWrappers.OutputCorpPortStats)
        ElseIf _sheetName = "ABS Stats" Then
            me2.Add(ExcelWrappers.OutputABSPortStats)
        ElseIf _sheetName = "Corp SME Stats" Then
            me2.Add(ExcelWrappers.OutputSMEPortStats)
        ElseIf _sheetName = "PF Stats" Then
            me2.Add(ExcelWrappers.OutputPFPortStats)
        ElseIf _sheetName = "Portfolio Stats" Then
            me2.Add(ExcelWrappers.OutputPortfolioStats)
        ElseIf _sheetName = "Structural Analysis" Then
            me2.Add(ExcelWrappers.SMEStructureAnalysis)
        End If

        Return me2

    End Function

    ''' <summary>
    ''' Unlike GetAssetTypeAndComponent, takes its captions from the SheetNames indexer, so it
    ''' follows whatever names SheetNames returns. At most one of the three output components is
    ''' returned.
    ''' </summary>
    Public Function GetOutputComponent(_sheetName As String) As List(Of ExcelWrappers)

        Dim rtList As New List(Of ExcelWrappers)
        Dim rtName As New SheetNames

        If _sheetName = rtName(SheetNames.AllSheets.SimulationSummary) Then
            rtList.Add(ExcelWrappers.OutputSimulationSummary)

        ElseIf _sheetName = rtName(SheetNames.AllSheets.DistributionsOutput) Then
            rtList.Add(ExcelWrappers.OutputLossDistributions)

        ElseIf _sheetName = rtName(SheetNames.AllSheets.SimulationConvergence) Then
            rtList.Add(ExcelWrappers.OutputConvergence)

        End If

        Return rtList

    End Function
End Module
