' Connects a workbook's named worksheets to a native simulation library and moves data between
' them through XML. The constructor loads static XML for the PF or STANDARD model. Initialise then
' binds each recognised sheet to a wrapper and files the sheet's key into one of five category
' lists, and every bulk operation walks those lists: refresh, clear, reset, publish, validate, and
' XML read or write. A run serialises the sheet inputs to a temporary XML file and calls one
' native entry point. It then clears the affected sheets and fills them from the XML the library
' wrote back. Other methods validate inputs and outputs, build a CSV block of risk measures and
' portfolio statistics, drive the SME, CLO and Structural Analysis steps, and pass populated
' statistics sheets to the chart report generator.
Imports System.IO
Imports System.Collections.Specialized
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports VBAdaptor.DataModel.Wrappers
Imports VBAdaptor.DataModel.Wrappers.WrapperFactory
Imports VBAdaptor.DataModel.Wrappers.SimulationParams
Imports VBAdaptor.DataModel.Wrappers.CriteriaSME
Imports VBAdaptor.DataModel.Wrappers.CriteriaRR
Imports VBAdaptor.DataModel.Wrappers.SA
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.pvXML
Imports System.Text
Namespace Processes

    ''' <summary>
    ''' An instance stays tied to one workbook for its whole life. Keys recorded by Initialise are
    ''' never removed, and every bulk method reaches sheets only through those keys.
    ''' </summary>
    Public Class SimulationProcess


#Region "DLL Imports"


        ''' <summary>
        ''' The four native entry points share one signature: the working folder, the input file
        ''' stem and the output file stem, each passed ByRef as an ANSI character pointer, plus a
        ''' progress callback. Run calls exactly one of them per invocation and passes the same stem
        ''' for input and output, so results are read back from the path that held the inputs.
        ''' </summary>
        Protected Declare Ansi Sub FPCM_RunSimulation Lib "GallemexPCM.dll" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFilePath As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFileNameInput As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFileNameOutput As String, ByVal pct As ProgressReportingCallBack)

        ''' <summary>
        ''' Statistics-only counterpart of FPCM_RunSimulation. Run calls it when runFlag is False
        ''' and the model choice is anything other than PF.
        ''' </summary>
        Protected Declare Ansi Sub FPCM_CalculateStats Lib "GallemexPCM.dll" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFilePath As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFileNameInput As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFileNameOutput As String, ByVal pct As ProgressReportingCallBack)

        ''' <summary>
        ''' PF variant of the simulation call, used only when SimPara's model choice is PF and
        ''' runFlag is True.
        ''' </summary>
        Protected Declare Ansi Sub FPCMPF_RunSimulation Lib "GallemexPCM.dll" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFilePath As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFileNameInput As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFileNameOutput As String, ByVal pct As ProgressReportingCallBack)

        ''' <summary>
        ''' PF statistics-only call, used when the model choice is PF and runFlag is False.
        ''' </summary>
        Protected Declare Ansi Sub FPCMPF_CalculateStats Lib "GallemexPCM.dll" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFilePath As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFileNameInput As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByRef xmlFileNameOutput As String, ByVal pct As ProgressReportingCallBack)

#End Region

        ''' <summary>
        ''' Sheets are bound only when the model choice is PF or STANDARD. For any other
        ''' choice Initialise is never called, wrappers_ stays empty and every bulk operation below
        ''' does nothing.
        ''' </summary>
        Public Sub New(ByRef wkbkGui As Workbook, ByVal dllPath As String)

            ' Kept for the CSV criteria loads in Initialise and the SME criteria reload in
            ' Validate, which build their static data folder from this path.
            dllPath_ = dllPath

            ' The workbook whose worksheets Initialise scans; every wrapper the factory creates is
            ' bound to it.
            wkbkGui_ = wkbkGui

            ' pcmIODataXML_ starts empty and is replaced on every save by InitialiseIOData.
            ' pcmIODataXMLStatic_ receives the static XML below and is handed to every wrapper
            ' created in Initialise.
            pcmIODataXML_ = New IOData()
            pcmIODataXMLStatic_ = New IOData()

            portfolioWrappers_ = New List(Of ExcelWrappers)()
            resultsWrappers_ = New List(Of ExcelWrappers)()
            correlationWrappers_ = New List(Of ExcelWrappers)()
            parameterWrappers_ = New List(Of ExcelWrappers)()
            mappingWrappers_ = New List(Of ExcelWrappers)()
            wrappers_ = New Dictionary(Of ExcelWrappers, WrapperBase)()
            statReportSheetList = New List(Of Worksheet)()

            RegisterStandardWrappers()

            'Global data should be loaded before static XML and only outer static XML because
            'Inner loading will otherwise check global data and fail to bind to anything
            If SimPara.Instance().ModelChoice = pvModels.PF Then
                'Setting the list of industries here for PF only
                ValidationData.Instance().SetPFIndustryList()
                ' The PF static file is found in staticdata\XML, reached from the DLL folder
                ' through a parent step. It is loaded before Initialise because the factory and
                ' criteria wrappers are given pcmIODataXMLStatic_ when they are created.
                Dim staticDataPFXML As String = CombinePaths(New String() {dllPath_, "..", "staticdata\XML", "StaticDataPF.xml"})
                xmlUtils.UnserialiseMe(pcmIODataXMLStatic_, staticDataPFXML)
                Initialise()
            Else
                If (SimPara.Instance().ModelChoice = pvModels.STANDARD) Then
                    ' STANDARD reads StaticData.xml from the same folder, with the same
                    ' load-then-Initialise order as PF.
                    Dim staticDataXML As String = CombinePaths(New String() {dllPath_, "..", "staticdata\XML", "StaticData.xml"})
                    xmlUtils.UnserialiseMe(pcmIODataXMLStatic_, staticDataXML)
                    Initialise()
                End If
            End If
        End Sub


        ''' <summary>
        ''' Walks every worksheet once and compares names case-insensitively, so a sheet named "corp
        ''' stats" binds like "Corp Stats". A matching sheet gets a wrapper from the factory, its
        ''' key goes into one category list and into wrappers_, and sheets meant for the report are
        ''' queued in statReportSheetList in workbook order. A second call on the same instance
        ''' would add existing keys again, and Dictionary.Add throws ArgumentException on a
        ''' duplicate key, so this must run once per instance.
        ''' </summary>
        Public Sub Initialise()

            For Each ws As Worksheet In wkbkGui_.Worksheets

                Dim name As String = ws.Name.ToString()

                ' Portfolio sheets are cleared, refreshed, read from XML and written to XML as one
                ' group through portfolioWrappers_. LoadResultsFromXML also refills them after a
                ' native call.
                If (String.Compare(name, "Corporate Portfolio", True) = 0) Then
                    portfolioWrappers_.Add(ExcelWrappers.PortfolioCorp)
                    wrappers_.Add(ExcelWrappers.PortfolioCorp, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.PortfolioCorp, wkbkGui_, pcmIODataXMLStatic_))
                End If

                If (String.Compare(name, "PF Portfolio", True) = 0) Then
                    portfolioWrappers_.Add(ExcelWrappers.PortfolioPF)
                    wrappers_.Add(ExcelWrappers.PortfolioPF, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.PortfolioPF, wkbkGui_, pcmIODataXMLStatic_))
                End If

                ' Parameters sheets go into correlationWrappers_, not parameterWrappers_. They
                ' therefore follow the correlation path: they are read from a loaded file only
                ' when SimPara allows loading correlations, and setZero and HideRegion reach them.
                If (String.Compare(name, "PF Parameters", True) = 0) Then
                    correlationWrappers_.Add(ExcelWrappers.ParametersPF)
                    wrappers_.Add(ExcelWrappers.ParametersPF, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.ParametersPF, wkbkGui_, pcmIODataXMLStatic_))
                    statReportSheetList.Add(ws)
                End If

                If (String.Compare(name, "ABS Portfolio", True) = 0) Then
                    portfolioWrappers_.Add(ExcelWrappers.PortfolioABS)
                    wrappers_.Add(ExcelWrappers.PortfolioABS, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.PortfolioABS, wkbkGui_, pcmIODataXMLStatic_))
                End If

                If (String.Compare(name, "Corporate SME Portfolio", True) = 0) Then
                    portfolioWrappers_.Add(ExcelWrappers.PortfolioSME)
                    wrappers_.Add(ExcelWrappers.PortfolioSME, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.PortfolioSME, wkbkGui_, pcmIODataXMLStatic_))
                End If

                If (String.Compare(name, "ABS Parameters", True) = 0) Then
                    correlationWrappers_.Add(ExcelWrappers.ParametersABS)
                    wrappers_.Add(ExcelWrappers.ParametersABS, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.ParametersABS, wkbkGui_, pcmIODataXMLStatic_))
                    statReportSheetList.Add(ws)
                End If

                If (String.Compare(name, "Corporate Parameters", True) = 0) Then
                    correlationWrappers_.Add(ExcelWrappers.ParametersCorp)
                    wrappers_.Add(ExcelWrappers.ParametersCorp, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.ParametersCorp, wkbkGui_, pcmIODataXMLStatic_))
                    statReportSheetList.Add(ws)
                End If

                ' The SME mapping sheet is the only mapping wrapper. Validate checks it twice
                ' around a singleton round trip, and LoadResultsFromXML reads output back into it.
                If (String.Compare(name, "SME Ptfl Mapping", True) = 0) Then
                    mappingWrappers_.Add(ExcelWrappers.MappingSME)
                    wrappers_.Add(ExcelWrappers.MappingSME, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.MappingSME, wkbkGui_, pcmIODataXMLStatic_))
                End If

                ' Besides the dictionary entry, a typed reference is kept in simParaWrapper_ for
                ' ValidateSimParaLoadingFlags. Without this sheet that field stays Nothing.
                If (String.Compare(name, "Simulation Parameters", True) = 0) Then
                    parameterWrappers_.Add(ExcelWrappers.ParametersSimulation)
                    simParaWrapper_ = TheExcelWrapperFactory().GetWrapper(ExcelWrappers.ParametersSimulation, wkbkGui_, pcmIODataXMLStatic_)
                    wrappers_.Add(ExcelWrappers.ParametersSimulation, simParaWrapper_)
                    statReportSheetList.Add(ws)
                End If

                ' Criteria sheets are not entered in wrappers_ or in any list. Each is filled once
                ' here from the staticdata\CSV folder (clear, load, publish), and no bulk
                ' operation touches it afterwards.
                If (String.Compare(name, "Criteria_RR", True) = 0) Then
                    Dim wkRR = New pvWrapperCriteriaRR(wkbkGui_)
                    wkRR.Initialise(pcmIODataXMLStatic_)
                    wkRR.Clear()
                    wkRR.LoadData(CombinePaths(New String() {dllPath_, "..", "staticdata\CSV"}))
                    wkRR.Publish()
                End If

                ' Same clear, load and publish sequence as the RR criteria, using a local wrapper
                ' that goes out of scope after publishing.
                If (String.Compare(name, "Criteria_PD", True) = 0) Then
                    Dim wk = New CriteriaPD.pvWrapperCriteriaPD(wkbkGui_)
                    wk.Initialise(pcmIODataXMLStatic_)
                    wk.Clear()
                    wk.LoadData(CombinePaths(New String() {dllPath_, "..", "staticdata\CSV"}))
                    wk.Publish()
                End If

                ' Unlike the other criteria sheets, the SME wrapper is kept in a field. Validate
                ' uses it to clear, reload and republish the sheet from CSV on every validation.
                If (String.Compare(name, "Criteria_SME", True) = 0) Then
                    wrapperStaticDataSME_ = New pvWrapperCriteriaSME(wkbkGui_)
                    wrapperStaticDataSME_.Initialise(pcmIODataXMLStatic_)
                    wrapperStaticDataSME_.Clear()
                    wrapperStaticDataSME_.LoadData(CombinePaths(New String() {dllPath_, "..", "staticdata\CSV"}))
                    wrapperStaticDataSME_.Publish()
                End If


                ' Output sheets go into resultsWrappers_. LoadResultsFromXML clears and refills
                ' this list after each native call, and ClearOutputs empties only this list.
                If (String.Compare(name, "Distribution Outputs", True) = 0) Then
                    resultsWrappers_.Add(ExcelWrappers.OutputLossDistributions)
                    wrappers_.Add(ExcelWrappers.OutputLossDistributions, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.OutputLossDistributions, wkbkGui_, pcmIODataXMLStatic_))
                End If


                If (String.Compare(name, "Simulation Summary", True) = 0) Then
                    resultsWrappers_.Add(ExcelWrappers.OutputSimulationSummary)
                    wrappers_.Add(ExcelWrappers.OutputSimulationSummary, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.OutputSimulationSummary, wkbkGui_, pcmIODataXMLStatic_))
                    statReportSheetList.Add(ws)
                End If

                ' Each stats sheet is also queued for the report. GenerateReport later leaves it
                ' out when the cell beside its named start range is empty.
                If (String.Compare(name, "Corp SME Stats", True) = 0) Then
                    wrappers_.Add(ExcelWrappers.OutputSMEPortStats, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.OutputSMEPortStats, wkbkGui_, pcmIODataXMLStatic_))
                    resultsWrappers_.Add(ExcelWrappers.OutputSMEPortStats)
                    statReportSheetList.Add(ws)
                End If

                If (String.Compare(name, "Corp Stats", True) = 0) Then
                    wrappers_.Add(ExcelWrappers.OutputCorpPortStats, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.OutputCorpPortStats, wkbkGui_, pcmIODataXMLStatic_))
                    resultsWrappers_.Add(ExcelWrappers.OutputCorpPortStats)
                    statReportSheetList.Add(ws)
                End If

                If (String.Compare(name, "PF Stats", True) = 0) Then
                    wrappers_.Add(ExcelWrappers.OutputPFPortStats, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.OutputPFPortStats, wkbkGui_, pcmIODataXMLStatic_))
                    resultsWrappers_.Add(ExcelWrappers.OutputPFPortStats)
                    statReportSheetList.Add(ws)
                End If

                If (String.Compare(name, "ABS Stats", True) = 0) Then
                    wrappers_.Add(ExcelWrappers.OutputABSPortStats, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.OutputABSPortStats, wkbkGui_, pcmIODataXMLStatic_))
                    resultsWrappers_.Add(ExcelWrappers.OutputABSPortStats)
                    statReportSheetList.Add(ws)
                End If

                If (String.Compare(name, "Portfolio Stats", True) = 0) Then
                    wrappers_.Add(ExcelWrappers.OutputPortfolioStats, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.OutputPortfolioStats, wkbkGui_, pcmIODataXMLStatic_))
                    resultsWrappers_.Add(ExcelWrappers.OutputPortfolioStats)
                    statReportSheetList.Add(ws)
                End If

                ' The Structural Analysis wrapper is a results entry and also the source of
                ' smesaWrapper_, which RunSMESA and LoadAssumptionsSA use. TryGetValue assigns the
                ' dictionary's WrapperBase to the typed field through VB's ByRef conversion, so
                ' the factory must return that wrapper type for this key.
                If (String.Compare(name, "Structural Analysis", True) = 0) Then
                    wrappers_.Add(ExcelWrappers.SMEStructureAnalysis, TheExcelWrapperFactory().GetWrapper(ExcelWrappers.SMEStructureAnalysis, wkbkGui_, pcmIODataXMLStatic_))
                    resultsWrappers_.Add(ExcelWrappers.SMEStructureAnalysis)
                    statReportSheetList.Add(ws)
                    wrappers_.TryGetValue(ExcelWrappers.SMEStructureAnalysis, smesaWrapper_)
                End If

            Next

        End Sub


        ''' <summary>
        ''' The dllPath argument sets the working directory for the native call; the path given to
        ''' the constructor is not used here. The steps run in a fixed order: inputs are serialised
        ''' before the sheets are cleared, the native call reads and rewrites the XML, and results
        ''' are loaded before both temporary files are deleted. An exception before the deletions
        ''' leaves both files on disk.
        ''' </summary>
        Public Overridable Sub Run(dllPath As String, runFlag As Boolean, ByVal percentageComplete As ProgressReportingCallBack)

            'Setting the directory so that the dll can find external reference data 
            Dim vbapath As String = Directory.GetCurrentDirectory
            ' This changes the process-wide current directory. It is restored in the Finally block
            ' at the end of the method, also when the DLL call or the XML load throws.
            Directory.SetCurrentDirectory(dllPath)
            Try

            'create temp named xml for processing
            Dim xmlFN As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            ' The folder handed to the DLL has every backslash doubled and ends with a doubled
            ' separator, while local file operations use the single-backslash form. For a folder
            ' C:\Data, the DLL receives C:\\Data\\ and the stem xmlData, and the inputs are
            ' written to C:\Data\xmlData.xml.
            Dim xmlFolder As String = Replace(xmlFN, "\", "\\")
            xmlFolder = xmlFolder + "\\"
            Dim xmlPureFN As String = "xmlData"
            Dim xmlFileEx As String = ".xml"
            ' Serialises the current sheet inputs. This also rebuilds pcmIODataXML_ through
            ' InitialiseIOData, just before the line below replaces it with an empty IOData.
            saveDataToXML((xmlFN & "\" & xmlPureFN & xmlFileEx))

            'Reset pcmIODataXML_
            pcmIODataXML_ = New IOData

            'Reset all portfolios 
            ClearPortfolios(False)

            ' get the latest stuff if end user milked the automation bindings
            RefreshCache()

            ' PF uses the FPCMPF entry points; every other model choice, STANDARD included, uses
            ' the FPCM ones. Within each pair, runFlag True selects RunSimulation and False
            ' selects CalculateStats.
            If (SimPara.Instance().ModelChoice = pvModels.PF) Then
                If runFlag Then
                    FPCMPF_RunSimulation(xmlFolder, xmlPureFN, xmlPureFN, percentageComplete)
                Else
                    FPCMPF_CalculateStats(xmlFolder, xmlPureFN, xmlPureFN, percentageComplete)
                End If
            Else
                If (runFlag) Then
                    FPCM_RunSimulation(xmlFolder, xmlPureFN, xmlPureFN, percentageComplete)
                Else
                    FPCM_CalculateStats(xmlFolder, xmlPureFN, xmlPureFN, percentageComplete)
                End If
            End If

            'Reading the results from the DataCache. The gallemex PCM dll is dumping its output and transaction results into the dll's path (dllPath: coming through the button)
            LoadResultsFromXML((xmlFN & "\" & xmlPureFN & xmlFileEx))

            ' The shared input and output XML is removed only after LoadResultsFromXML has
            ' published its contents to the sheets.
            Dim fi1 As New FileInfo((xmlFN & "\" & xmlPureFN & xmlFileEx))
            fi1.Delete()

            ' aResult.csv is expected in the same local application data folder. FileInfo.Delete
            ' does nothing when the file is absent, so a run that produced no such file still
            ' completes.
            Dim fi2 As New FileInfo((xmlFN & "\" & "aResult.csv"))
            fi2.Delete()

            Finally
            'Resetting the directory to the original state before launching dll
            Directory.SetCurrentDirectory(vbapath)
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes every bound category, then the Structural Analysis key directly. RefreshHelper
        ''' skips keys with no wrapper, so missing sheets are ignored. Run, Validate,
        ''' ValidateOutputs and ValidateSimParaLoadingFlags all begin with this call.
        ''' </summary>
        Public Sub RefreshCache()

            correlationWrappers_.ForEach(Function(e) RefreshHelper(e))

            resultsWrappers_.ForEach(Function(e) RefreshHelper(e))

            portfolioWrappers_.ForEach(Function(e) RefreshHelper(e))

            parameterWrappers_.ForEach(Function(e) RefreshHelper(e))

            mappingWrappers_.ForEach(Function(e) RefreshHelper(e))

            RefreshHelper(ExcelWrappers.SMEStructureAnalysis)
        End Sub

        ''' <summary>
        ''' Empties all five categories plus Structural Analysis through ClearHelper, which
        ''' refreshes each wrapper before clearing it.
        ''' </summary>
        Public Sub Clear()

            correlationWrappers_.ForEach(Function(e) ClearHelper(e))

            resultsWrappers_.ForEach(Function(e) ClearHelper(e))

            portfolioWrappers_.ForEach(Function(e) ClearHelper(e))

            parameterWrappers_.ForEach(Function(e) ClearHelper(e))

            mappingWrappers_.ForEach(Function(e) ClearHelper(e))

            ClearHelper(ExcelWrappers.SMEStructureAnalysis)


        End Sub

        ''' <summary>
        ''' Clears only the results category. Portfolio and mapping sheets, which LoadResultsFromXML
        ''' also fills, are left alone.
        ''' </summary>
        Public Sub ClearOutputs()
            resultsWrappers_.ForEach(Function(e) ClearHelper(e))
        End Sub


        ''' <summary>
        ''' Clears the portfolio and mapping sheets, the two input categories that also receive
        ''' results. With clearEval True it also clears the evaluation date on Simulation
        ''' Parameters. That sheet must then be bound: casting a missing wrapper yields Nothing, and
        ''' the call on it throws.
        ''' </summary>
        Public Sub ClearPortfolios(Optional ByVal clearEval As Boolean = False)

            portfolioWrappers_.ForEach(Function(e) ClearHelper(e))

            mappingWrappers_.ForEach(Function(e) ClearHelper(e))

            If (clearEval) Then
                CType(GetWrapper(ExcelWrappers.ParametersSimulation), pvWrapperParametersSimulation).ClearEvalDate()
            End If
        End Sub

        'Dont think overrideable works in vba world
        Public Sub Clear(ByVal key As WrapperFactory.ExcelWrappers)
            ' Clears one sheet by key; a key with no bound wrapper is ignored.
            ClearHelper(key)
        End Sub


        ''' <summary>
        ''' Runs refresh, clear and reset, in that order, on the portfolio and mapping wrappers
        ''' only.
        ''' </summary>
        Public Sub ResetPortfolios()

            portfolioWrappers_.ForEach(Function(e) ResetHelper(e))

            mappingWrappers_.ForEach(Function(e) ResetHelper(e))

        End Sub

        ''' <summary>
        ''' Resets the correlation, results, portfolio and parameter wrappers, then Structural
        ''' Analysis through the single-key overload. The mapping category is reset by
        ''' ResetPortfolios.
        ''' </summary>
        Public Sub Reset()

            correlationWrappers_.ForEach(Function(e) ResetHelper(e))

            resultsWrappers_.ForEach(Function(e) ResetHelper(e))

            portfolioWrappers_.ForEach(Function(e) ResetHelper(e))

            parameterWrappers_.ForEach(Function(e) ResetHelper(e))

            Reset(ExcelWrappers.SMEStructureAnalysis)

        End Sub

        ''' <summary>
        ''' A key with no bound wrapper is ignored by ResetHelper.
        ''' </summary>
        Sub Reset(ByVal key As WrapperFactory.ExcelWrappers)
            ResetHelper(key)
        End Sub

        ''' <summary>
        ''' Zeroes only the correlation category, which holds the Parameters sheets bound in
        ''' Initialise. setZeroHelper zeroes each wrapper, moves it to cache and publishes it, in
        ''' that order.
        ''' </summary>
        Sub setZero()
            correlationWrappers_.ForEach(Function(e) setZeroHelper(e))
        End Sub

        Sub setZero(ByVal key As WrapperFactory.ExcelWrappers)
            setZeroHelper(key)
        End Sub

        ''' <summary>
        ''' Clears highlight colours on all five categories. Structural Analysis is reached through
        ''' the results list when its sheet is bound.
        ''' </summary>
        Public Sub ClearColours()

            correlationWrappers_.ForEach(Function(e) ClearColoursHelper(e))

            resultsWrappers_.ForEach(Function(e) ClearColoursHelper(e))

            portfolioWrappers_.ForEach(Function(e) ClearColoursHelper(e))

            parameterWrappers_.ForEach(Function(e) ClearColoursHelper(e))

            mappingWrappers_.ForEach(Function(e) ClearColoursHelper(e))

        End Sub

        Public Sub ClearColours(ByVal key As WrapperFactory.ExcelWrappers)
            ClearColoursHelper(key)
        End Sub

        ''' <summary>
        ''' Shows or hides a region on correlation and portfolio sheets only; results, parameter and
        ''' mapping sheets are not touched.
        ''' </summary>
        Public Sub HideRegion(ByVal region As HidableRegions, ByVal hide As Boolean)
            correlationWrappers_.ForEach(Function(e) HideRegionHelper(e, region, hide))
            portfolioWrappers_.ForEach(Function(e) HideRegionHelper(e, region, hide))
        End Sub
#Region "Juices"

        ''' <summary>
        ''' Builds the input document for the DLL. It starts from a fresh pcmIODataXML_ and
        ''' refreshes the correlation, portfolio and parameter wrappers. Every input category plus
        ''' Structural Analysis then writes into the document, which is serialised to pathFileName.
        ''' Mapping wrappers are written without a refresh in this method. Results are not written,
        ''' so the file carries inputs only; Structural Analysis is named explicitly because
        ''' otherwise it is reached only through the results list.
        ''' </summary>
        Public Overridable Sub saveDataToXML(ByRef pathFileName As String)

            ' make sure pvXML is fresh then copy in
            InitialiseIOData()

            ' Refresh cache so that we always going with the most recent inputs
            correlationWrappers_.ForEach(Function(e) RefreshHelper(e))

            portfolioWrappers_.ForEach(Function(e) RefreshHelper(e))

            parameterWrappers_.ForEach(Function(e) RefreshHelper(e))


            'Refresh the mirror pvXML
            correlationWrappers_.ForEach(Function(e) WriteToXMLHelper(e, pcmIODataXML_))

            portfolioWrappers_.ForEach(Function(e) WriteToXMLHelper(e, pcmIODataXML_))

            parameterWrappers_.ForEach(Function(e) WriteToXMLHelper(e, pcmIODataXML_))

            mappingWrappers_.ForEach(Function(e) WriteToXMLHelper(e, pcmIODataXML_))

            WriteToXMLHelper(ExcelWrappers.SMEStructureAnalysis, pcmIODataXML_)

            'end of refresh mirror pvXML

            ' output xml of inputs data for processing by DLL
            xmlUtils.SerialiseMe(pcmIODataXML_, pathFileName)
        End Sub


        ''' <summary>
        ''' Writes the same input document as saveDataToXML, then refreshes and writes the results
        ''' category before serialising. The results category covers Structural Analysis when its
        ''' sheet is bound. The file produced holds every category that LoadDataFromXML reads back.
        ''' </summary>
        Public Overridable Sub saveDataResultsToXML(ByRef pathFileName As String)

            ' make sure pvXML is fresh then copy in
            InitialiseIOData()

            ' Refresh cache so that we always going with the most recent inputs
            correlationWrappers_.ForEach(Function(e) RefreshHelper(e))

            portfolioWrappers_.ForEach(Function(e) RefreshHelper(e))

            parameterWrappers_.ForEach(Function(e) RefreshHelper(e))

            'Refresh the mirror pvXML
            correlationWrappers_.ForEach(Function(e) WriteToXMLHelper(e, pcmIODataXML_))

            portfolioWrappers_.ForEach(Function(e) WriteToXMLHelper(e, pcmIODataXML_))

            parameterWrappers_.ForEach(Function(e) WriteToXMLHelper(e, pcmIODataXML_))

            mappingWrappers_.ForEach(Function(e) WriteToXMLHelper(e, pcmIODataXML_))

            'end of refresh mirror pvXML

            'Save out results
            resultsWrappers_.ForEach(Function(e) RefreshHelper(e))

            ' Results are written after the inputs into the same pcmIODataXML_ instance, so the
            ' single serialised file holds both.
            resultsWrappers_.ForEach(Function(e) WriteToXMLHelper(e, pcmIODataXML_))

            ' output xml of inputs data for processing by DLL
            xmlUtils.SerialiseMe(pcmIODataXML_, pathFileName)
        End Sub

        ''' <summary>
        ''' Loads a saved file into the sheets only if every asset type it contains has a bound
        ''' portfolio sheet. Otherwise it shows a warning and changes no sheet. The file is parsed
        ''' into a local IOData, so pcmIODataXML_ and the static data are untouched.
        ''' </summary>
        Public Overridable Sub LoadDataFromXML(ByRef pathFileName As String)

            Dim pcmIODataXML As New IOData
            'Opening the XML
            xmlUtils.UnserialiseMe(pcmIODataXML, pathFileName)

            Dim containsCorp As Boolean = False
            Dim containsAbs As Boolean = False
            Dim containsCorpSME As Boolean = False
            Dim containsPf As Boolean = False

            'Pre-checking whether the input xml contains asset types 
            If (Not pcmIODataXML.Ptfl Is Nothing) Then

                ' Asset types can appear in two shapes: Ptfl.Asset entries carry AType directly,
                ' and Ptfl.Asst entries nest it inside Ain. Both are scanned, and either array may
                ' be absent.
                Dim assetBlocks As IODataPtflAsset() = pcmIODataXML.Ptfl.Asset

                If (Not assetBlocks Is Nothing) Then

                    For Each asstb As IODataPtflAsset In assetBlocks
                        If (Not asstb.AType Is Nothing) Then
                            ' Matching lower-cases the value and strips leading spaces only. "
                            ' Corporate" sets containsCorp, while "Corporate " or any unlisted
                            ' type matches nothing and blocks nothing.
                            If LTrim(LCase(asstb.AType.v)) = "corporate" Then containsCorp = True
                            If LTrim(LCase(asstb.AType.v)) = "structured finance" Then containsAbs = True
                            If LTrim(LCase(asstb.AType.v)) = "corpsme" Then containsCorpSME = True
                            If LTrim(LCase(asstb.AType.v)) = "pf" Then containsPf = True
                        End If
                    Next
                End If

                Dim assetBlocksNew As IODataPtflAsst() = pcmIODataXML.Ptfl.Asst

                If (Not assetBlocksNew Is Nothing) Then

                    For Each asstb As IODataPtflAsst In assetBlocksNew

                        If (Not asstb.Ain Is Nothing) Then
                            Dim assetBlock As Ain = asstb.Ain
                            If (Not assetBlock.AType Is Nothing) Then
                                If LTrim(LCase(assetBlock.AType.v)) = "corporate" Then containsCorp = True
                                If LTrim(LCase(assetBlock.AType.v)) = "structured finance" Then containsAbs = True
                                If LTrim(LCase(assetBlock.AType.v)) = "corpsme" Then containsCorpSME = True
                                If LTrim(LCase(assetBlock.AType.v)) = "pf" Then containsPf = True
                            End If
                            assetBlock = Nothing
                        End If

                    Next
                End If
            End If

            ' True means the file can be loaded; it turns False once a found asset type has no
            ' bound portfolio sheet. For example, a file with a "pf" asset opened in a workbook
            ' without a PF Portfolio sheet sets it False, and only the warning appears. A file
            ' with no asset types at all stays True and loads.
            Dim uninitialisedAsset As Boolean = True

            If (containsCorp And Not portfolioWrappers_.Contains(ExcelWrappers.PortfolioCorp)) Then
                uninitialisedAsset = False
            End If

            If (containsAbs And Not portfolioWrappers_.Contains(ExcelWrappers.PortfolioABS)) Then
                uninitialisedAsset = False
            End If

            If (containsCorpSME And Not portfolioWrappers_.Contains(ExcelWrappers.PortfolioSME)) Then
                uninitialisedAsset = False
            End If

            If (containsPf And Not portfolioWrappers_.Contains(ExcelWrappers.PortfolioPF)) Then
                uninitialisedAsset = False
            End If

            'Opens XML as a file, and reading data into the raw data parameter
            If (uninitialisedAsset) Then

                ' Every target category is cleared first, then all are read, then all are
                ' published. Correlation sheets are not part of this clearing.
                portfolioWrappers_.ForEach(Function(e) ClearHelper(e))

                parameterWrappers_.ForEach(Function(e) ClearHelper(e))

                resultsWrappers_.ForEach(Function(e) ClearHelper(e))

                mappingWrappers_.ForEach(Function(e) ClearHelper(e))


                'Reading to the XML
                portfolioWrappers_.ForEach(Function(e) ReadFromXMLHelper(e, pcmIODataXML))

                parameterWrappers_.ForEach(Function(e) ReadFromXMLHelper(e, pcmIODataXML))

                resultsWrappers_.ForEach(Function(e) ReadFromXMLHelper(e, pcmIODataXML))

                mappingWrappers_.ForEach(Function(e) ReadFromXMLHelper(e, pcmIODataXML))

                ' We have a choice here:

                ' update the cell format to be consistent with what Excel is expecting to read

                ' OR

                ' update the model to get the format correct to save on future work

                ' Reading data into the cache
                portfolioWrappers_.ForEach(AddressOf PublishHelper)

                parameterWrappers_.ForEach(AddressOf PublishHelper)

                resultsWrappers_.ForEach(AddressOf PublishHelper)

                mappingWrappers_.ForEach(AddressOf PublishHelper)

                'Avoiding loading of progenator correlations in the presence of loading change matrices from files
                If (SimPara.Instance().getLoadCorrelations()) Then
                    ' Correlations are read and published only when SimPara's load-correlations
                    ' flag is set. They are never cleared beforehand, so with the flag off those
                    ' sheets keep their current values.
                    correlationWrappers_.ForEach(Function(e) ReadFromXMLHelper(e, pcmIODataXML))
                    correlationWrappers_.ForEach(AddressOf PublishHelper)
                End If

            Else
                Dim messageBoxText = "The selected File contains asset types that are not initialised. To load this file please restart PCM and select all asset types. "
                ' The warning is owned by the workbook application's window through its Hwnd, so
                ' it appears over that window. The wrapper is released once the modal box has
                ' closed.
                Dim win32Wrapper As New pvUtilities.Win32WindowWrapper(New IntPtr(wkbkGui_.Application.Hwnd))
                System.Windows.Forms.MessageBox.Show(win32Wrapper, messageBoxText, "PCM GUI", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                pvUtilities.ReleaseAnyComObject(win32Wrapper)
            End If
        End Sub

        ''' <summary>
        ''' Reads the XML written by the native call into a local IOData. It then updates the
        ''' portfolio, results and mapping wrappers in three passes: clear, read, publish. Parameter
        ''' and correlation sheets keep their values, and pcmIODataXML_ is neither read nor changed.
        ''' </summary>
        Public Overridable Sub LoadResultsFromXML(ByRef pathFileName As String)

            ' unpack the data from the new xml file produced by the dll
            Dim newPCMOutput As New IOData

            ' get the output file saved as a new file
            xmlUtils.UnserialiseMe(newPCMOutput, pathFileName)

            ' ensure the sheets are fresh
            ' If you are working off the refreshed  values then make sure ClearHelper 
            ' doesnt so a Refresh before clear ( or dont use ClearHelper if it does)
            portfolioWrappers_.ForEach(Function(e) ClearHelper(e))

            resultsWrappers_.ForEach(Function(e) ClearHelper(e))

            ' mapping data also has results in output
            mappingWrappers_.ForEach(Function(e) ClearHelper(e))

            'Reading to the XML
            ' read the result data into the ouput area
            portfolioWrappers_.ForEach(Function(e) ReadFromXMLHelper(e, newPCMOutput))

            resultsWrappers_.ForEach(Function(e) ReadFromXMLHelper(e, newPCMOutput))

            'For the SME mapping, the output matrix is read to the output sheet
            mappingWrappers_.ForEach(Function(e) ReadFromXMLHelper(e, newPCMOutput))


            'To destory all internal knowledge from XML
            newPCMOutput = New IOData

            'Reading data into the cache
            portfolioWrappers_.ForEach(AddressOf PublishHelper)

            resultsWrappers_.ForEach(AddressOf PublishHelper)

            mappingWrappers_.ForEach(AddressOf PublishHelper)


        End Sub


        ''' <summary>
        ''' Collects per-portfolio statistics keyed by group label, in the fixed order ABS, Corp,
        ''' SME, PF. A group is included only when its properties exist and its Notional is above
        ''' zero. The function returns Nothing when OutPortfolioProps is absent. Example: Corp
        ''' notional 1000 with ABS notional 0 yields one entry, "Corp Stats".
        ''' </summary>
        Private Function getStats() As OrderedDictionary

            Dim allStats As OrderedDictionary = New OrderedDictionary

            If (Not pcmIODataXML_.OutPortfolioProps Is Nothing) Then
                If (Not pcmIODataXML_.OutPortfolioProps.PtflABS Is Nothing AndAlso pcmIODataXML_.OutPortfolioProps.PtflABS.Notional > 0) Then
                    allStats.Add("ABS Stats", getABSStats())
                End If

                If (Not pcmIODataXML_.OutPortfolioProps.PtflCorp Is Nothing AndAlso pcmIODataXML_.OutPortfolioProps.PtflCorp.Notional > 0) Then
                    allStats.Add("Corp Stats", getCorpStats())
                End If

                If (Not pcmIODataXML_.OutPortfolioProps.PtflCorpSME Is Nothing AndAlso pcmIODataXML_.OutPortfolioProps.PtflCorpSME.Notional > 0) Then
                    allStats.Add("SME Stats", getSMEStats())
                End If

                If (Not pcmIODataXML_.OutPortfolioProps.PtflPF Is Nothing AndAlso pcmIODataXML_.OutPortfolioProps.PtflPF.Notional > 0) Then
                    allStats.Add("PF Stats", getPFStats())
                End If

                If (Not pcmIODataXML_.OutPortfolioProps.PtflAll Is Nothing AndAlso pcmIODataXML_.OutPortfolioProps.PtflAll.Notional > 0) Then
                End If
            Else
                Return Nothing
            End If
            Return allStats
        End Function

        ''' <summary>
        ''' Builds an ordered label-to-value list of whole-portfolio properties. OrderedDictionary
        ''' keeps insertion order, so the order of the Add calls is the display order. The function
        ''' returns Nothing when PtflAll is absent, and appends the model version last when it is
        ''' present.
        ''' </summary>
        Private Function getPtfAllStats() As OrderedDictionary

            Dim ptfStats As PtflProps = Nothing

            If (Not pcmIODataXML_.OutPortfolioProps Is Nothing) Then
                If (Not pcmIODataXML_.OutPortfolioProps.PtflAll Is Nothing) Then
                    ptfStats = pcmIODataXML_.OutPortfolioProps.PtflAll
                Else
                    Return Nothing
                End If
            End If

            Dim allStats As OrderedDictionary = New OrderedDictionary

            With ptfStats
                allStats.Add("Portfolio Notional Amount", .Notional)
                allStats.Add("Number of Issuers", .NumOblg)
                allStats.Add("Number of Assets", .NumAssets)
                allStats.Add("Max WA Life (month)", .MaxLife)
                allStats.Add("Ptfl WA Maturity (month from Eval. Date)", .WAM)
                allStats.Add("Portfolio Correlation Level", .PCL)
                allStats.Add("Ptfl WALife (month)", .WAL)
                allStats.Add("Amortising (% of Notional)", .AmortNotional)
                allStats.Add("Largest Issuer (% of Notional)", .LargstOblgNotionalPrct)
                allStats.Add("Largest 10 Issuers (% of Notional)", .Largst10OblgNotionalPrct)
                allStats.Add("Number of OCU Issuers", .OcuOblg)
                allStats.Add("Foreclosed", .Foreclosed)
            End With

            If (Not pcmIODataXML_.Para Is Nothing) Then
                If (Not pcmIODataXML_.Para.ModelVersion Is Nothing) Then
                    allStats.Add("PCM Version", (pcmIODataXML_.Para.ModelVersion.v))
                End If
            End If

            Return allStats
        End Function

        ''' <summary>
        ''' ABS list: the alphabetic WA rating is upper-cased, and the largest-by-obligor industry
        ''' field appears under an asset-class label. The model version row is added only when Para
        ''' and ModelVersion both exist.
        ''' </summary>
        Private Function getABSStats() As OrderedDictionary


            Dim ptfStats As PtflProps = Nothing

            If (Not pcmIODataXML_.OutPortfolioProps Is Nothing) Then
                If (Not pcmIODataXML_.OutPortfolioProps.PtflABS Is Nothing) Then
                    ptfStats = pcmIODataXML_.OutPortfolioProps.PtflABS
                Else
                    Return Nothing
                End If
            End If

            Dim allStats As OrderedDictionary = New OrderedDictionary

            With ptfStats
                allStats.Add("Portfolio Notional Amount", .Notional)
                allStats.Add("Number of Issuers", .NumOblg)
                allStats.Add("Number of Assets", .NumAssets)
                allStats.Add("Portfolio WA Rating - WARF", (UCase(.PtflWARalpha)))
                allStats.Add("Portfolio WARating (numerical) - WARF", .PftlWARnum)
                allStats.Add("Ptfl WALife (month)", .WAL)
                allStats.Add("Max WA Life (month)", .MaxLife)
                allStats.Add("Portfolio Correlation Level", .PCL)
                allStats.Add("Ptfl WA Maturity (month from Eval. Date)", .WAM)
                allStats.Add("WA One Year PD", .WAOneYrPD)
                allStats.Add("Amortising (% of Notional)", .AmortNotional)
                allStats.Add("Largest Issuer (% of Notional)", .LargstOblgNotionalPrct)
                allStats.Add("Largest 10 Issuers (% of Notional)", .Largst10OblgNotionalPrct)
                allStats.Add("Largest Asset Class (by # Issuers)", .LargstIndustByOblg)
                allStats.Add("Number of OCU Issuers", .OcuOblg)
                allStats.Add("Foreclosed", .Foreclosed)
            End With

            If (Not pcmIODataXML_.Para Is Nothing) Then
                If (Not pcmIODataXML_.Para.ModelVersion Is Nothing) Then
                    allStats.Add("PCM Version", (pcmIODataXML_.Para.ModelVersion.v))
                End If
            End If


            Return allStats
        End Function

        ''' <summary>
        ''' PF list, the same in shape and order as the ABS list apart from the industry label.
        ''' getStats calls it only when PF notional is above zero.
        ''' </summary>
        Private Function getPFStats() As OrderedDictionary


            Dim ptfStats As PtflProps = Nothing

            If (Not pcmIODataXML_.OutPortfolioProps Is Nothing) Then
                If (Not pcmIODataXML_.OutPortfolioProps.PtflPF Is Nothing) Then
                    ptfStats = pcmIODataXML_.OutPortfolioProps.PtflPF
                Else
                    Return Nothing
                End If
            End If

            Dim allStats As OrderedDictionary = New OrderedDictionary

            With ptfStats
                allStats.Add("Portfolio Notional Amount", .Notional)
                allStats.Add("Number of Issuers", .NumOblg)
                allStats.Add("Number of Assets", .NumAssets)
                allStats.Add("Portfolio WA Rating - WARF", (UCase(.PtflWARalpha)))
                allStats.Add("Portfolio WARating (numerical) - WARF", .PftlWARnum)
                allStats.Add("Ptfl WALife (month)", .WAL)
                allStats.Add("Max WA Life (month)", .MaxLife)
                allStats.Add("Portfolio Correlation Level", .PCL)
                allStats.Add("Ptfl WA Maturity (month from Eval. Date)", .WAM)
                allStats.Add("WA One Year PD", .WAOneYrPD)
                allStats.Add("Amortising (% of Notional)", .AmortNotional)
                allStats.Add("Largest Issuer (% of Notional)", .LargstOblgNotionalPrct)
                allStats.Add("Largest 10 Issuers (% of Notional)", .Largst10OblgNotionalPrct)
                allStats.Add("Largest Industry (by # Issuers)", .LargstIndustByOblg)
                allStats.Add("Number of OCU Issuers", .OcuOblg)
                allStats.Add("Foreclosed", .Foreclosed)
            End With

            If (Not pcmIODataXML_.Para Is Nothing) Then
                If (Not pcmIODataXML_.Para.ModelVersion Is Nothing) Then
                    allStats.Add("PCM Version", (pcmIODataXML_.Para.ModelVersion.v))
                End If
            End If

            Return allStats
        End Function


        ''' <summary>
        ''' The SME list uses borrower and loan wording. It adds delinquency buckets, collateral,
        ''' industry and country rows, and appends the ResiEMEA version after the model version.
        ''' </summary>
        Private Function getSMEStats() As OrderedDictionary


            Dim ptfStats As PtflProps = Nothing

            If (Not pcmIODataXML_.OutPortfolioProps Is Nothing) Then
                If (Not pcmIODataXML_.OutPortfolioProps.PtflCorpSME Is Nothing) Then
                    ptfStats = pcmIODataXML_.OutPortfolioProps.PtflCorpSME
                Else
                    Return Nothing
                End If
            End If

            Dim allStats As OrderedDictionary = New OrderedDictionary


            With ptfStats
                ' Labels are used verbatim as keys and output text, including this one's trailing
                ' space, so renaming a label changes the produced CSV.
                allStats.Add("Sum of Current Loan Balance ", .Notional)
                allStats.Add("Number of Borrowers", .NumOblg)
                allStats.Add("Number of Loans", .NumAssets)
                allStats.Add("Ptfl WALife (month)", .WAL)
                allStats.Add("Max WA Life (month)", .MaxLife)
                allStats.Add("Portfolio Correlation Level (PCL)", .PCL)
                allStats.Add("Ptfl WA Maturity (month from Eval. Date)", .WAM)
                allStats.Add("Ptfl WA One Year PD", .WAOneYrPD)
                allStats.Add("1-<30 Delinquencies (% Current Balance)", .DeliqBal30)
                allStats.Add("30-<60 Delinquencies (% Current Balance)", .DeliqBal60)
                allStats.Add("60-<90 Delinquencies (% Current Balance)", .DeliqBal90)
                allStats.Add("90-<365 Delinquencies (% Current Balance)", .DeliqBal90Plus)
                allStats.Add("365+ Delinquencies (% Current Balance)", .DeliqBal365Plus)
                allStats.Add("Floating Rate (% Current Balance)", .FloatRatePrct)
                allStats.Add("Spread of Floating Rate Assets %", .FloatRateSpread)
                allStats.Add("Amortising (% Current Balance)", .AmortNotional)
                allStats.Add("Largest Obligor (% Current Balance)", .LargstOblgNotionalPrct)
                allStats.Add("Largest 10 Obligors (% Current Balance)", .Largst10OblgNotionalPrct)
                allStats.Add("Obligors >50bps (%)", .Obligors50bpsPrct)
                allStats.Add("WALTV - Mortages (%) (ex. Collateral multiplier)", .WACltLvlAll)
                allStats.Add("1st Lien Mortgage (%) (ex. Collateral multiplier)", .FirstLienMortPrct)
                allStats.Add("Largest Industry", .LargstIndustByNotional)
                allStats.Add("Largest Industry %", .LargstIndustByPrct)
                allStats.Add("Largest Industry (by # Borrowers)", .LargstIndustByOblg)
                allStats.Add("Largest Country", .LargstCountryByNotional)
                allStats.Add("Largest Country %", .LargstCountryByPrct)
                allStats.Add("Real Estate & BM %", .RealEstatePrct)
                allStats.Add("Number of OCU Borrowers", .OcuOblg)
                allStats.Add("Foreclosed", .Foreclosed)
                allStats.Add("WA Delinquencies >12 months", .WADeli12Plus)

            End With

            If (Not pcmIODataXML_.Para Is Nothing) Then
                If (Not pcmIODataXML_.Para.ModelVersion Is Nothing) Then
                    allStats.Add("PCM Version", (pcmIODataXML_.Para.ModelVersion.v))
                    allStats.Add("ResiEMEA Version", (pcmIODataXML_.Para.ResiEMEAVersion.v))
                End If
            End If


            Return allStats
        End Function

        ''' <summary>
        ''' The corporate list adds two CLO recovery-rate rows and a floating-rate share to the
        ''' ABS-style rows.
        ''' </summary>
        Private Function getCorpStats() As OrderedDictionary


            Dim ptfStats As PtflProps = Nothing

            If (Not pcmIODataXML_.OutPortfolioProps Is Nothing) Then
                If (Not pcmIODataXML_.OutPortfolioProps.PtflCorp Is Nothing) Then
                    ptfStats = pcmIODataXML_.OutPortfolioProps.PtflCorp
                Else
                    Return Nothing
                End If
            End If

            Dim allStats As OrderedDictionary = New OrderedDictionary


            With ptfStats
                allStats.Add("Portfolio Notional Amount", .Notional)
                allStats.Add("Number of Issuers", .NumOblg)
                allStats.Add("Number of Assets", .NumAssets)
                allStats.Add("Portfolio WA Rating - WARF", (UCase(.PtflWARalpha)))
                allStats.Add("Portfolio WARating (numerical) - WARF", .PftlWARnum)
                allStats.Add("CLO Weighted Average Recovery Rate (WARR)", .CLOWARR)
                allStats.Add("CLO WARR July 2018 Criteria", .CLOWARR_OLD)
                allStats.Add("Ptfl WALife (month)", .WAL)
                allStats.Add("Max WA Life (month)", .MaxLife)
                allStats.Add("Portfolio Correlation Level", .PCL)
                allStats.Add("Ptfl WA Maturity (month from Eval. Date)", .WAM)
                allStats.Add("WA One Year PD", .WAOneYrPD)
                allStats.Add("Amortising (% of Notional)", .AmortNotional)
                allStats.Add("Largest Issuer (% of Notional)", .LargstOblgNotionalPrct)
                allStats.Add("Largest 10 Issuers (% of Notional)", .Largst10OblgNotionalPrct)
                allStats.Add("Largest Industry (by # Issuers)", .LargstIndustByOblg)
                allStats.Add("Number of OCU Issuers", .OcuOblg)
                allStats.Add("Floating Rate (% Current Balance)", .FloatRatePrct)
                allStats.Add("Foreclosed", .Foreclosed)
            End With


            If (Not pcmIODataXML_.Para Is Nothing) Then
                If (Not pcmIODataXML_.Para.ModelVersion Is Nothing) Then
                    allStats.Add("PCM Version", (pcmIODataXML_.Para.ModelVersion.v))
                End If
            End If


            Return allStats
        End Function

        ''' <summary>
        ''' Produces a text block: a transaction name line, a header line, then one row per index up
        ''' to the longer of the rating scenario list and the largest stats group. Columns 1 to 5
        ''' hold rating, CI level, RDR, RRR and RLR, and column 6 is blank. Each stats group then
        ''' takes three columns: label, value and a blank spacer. Rows are written only when
        ''' OutRiskMeasures exists, so without it the result is just the two header lines.
        ''' </summary>
        Public Overridable Function getRiskMeasureAsCSV() As String

            Dim sb As New StringBuilder()

            If (Not pcmIODataXML_.Para Is Nothing) Then
                If (Not pcmIODataXML_.Para.TransactionName Is Nothing) Then
                    sb.Append(pcmIODataXML_.Para.TransactionName.v)
                End If
            End If

            ' The name line always ends with a line break, even with no transaction name, so the
            ' header is always the second line.
            sb.Append(vbCrLf)

            sb.Append("Rating")
            sb.Append(",")
            sb.Append("CI Level")
            sb.Append(",")
            sb.Append("RDR")
            sb.Append(",")
            sb.Append("RRR")
            sb.Append(",")
            sb.Append("RLR")
            sb.Append(",")
            ' The doubled comma leaves column 6 empty and starts the first group key in column 7,
            ' which is the first label column in the data rows.
            sb.Append(",")

            ' Making life easier for pulling out the data
            ' Get all the stats together
            Dim data As OrderedDictionary = getStats()
            ' With no portfolio properties there are no groups. The header then stops after the
            ' risk columns, and each row carries only risk measures.
            If data Is Nothing Then data = New OrderedDictionary

            Dim maxnum As Long = 0
            For Each entry As DictionaryEntry In data
                ' entry.Value is read late-bound as the group's entry count, and maxnum is the
                ' longest group. Example: Corp with 20 entries and ABS with 17 gives 20.
                maxnum = Math.Max(maxnum, entry.Value.Count)
            Next

            'add the headers
            For Each entry As DictionaryEntry In data
                ' Each group key is followed by three commas, so keys sit three columns apart.
                ' With two groups they land in columns 7 and 10, above their label columns.
                sb.Append(Convert.ToString(entry.Key))
                sb.Append(",")
                sb.Append(",")
                sb.Append(",")
            Next
            sb.Append(vbCrLf)

            ' Now add the RMs if they are there
            If Not pcmIODataXML_.OutRiskMeasures Is Nothing Then
                ' Row count example: 8 rating scenarios and a longest group of 20 entries give 20
                ' rows, and rows 9 to 20 get empty risk columns.
                Dim totalLen As Long = Math.Max(maxnum, pcmIODataXML_.ForeclosedOutRiskMeasures.RatScenOut.Length)
                For count As Long = 0 To totalLen - 1

                    ' Rating, RDR, RRR and RLR come from the foreclosed risk measures; the CI
                    ' level comes from OutRiskMeasures at the same index.
                    If (count < pcmIODataXML_.ForeclosedOutRiskMeasures.RatScenOut.Length) Then

                        Dim crm As RatScenOut = pcmIODataXML_.ForeclosedOutRiskMeasures.RatScenOut(count)
                        sb.Append(crm.Rat)
                        sb.Append(",")
                        sb.Append(pcmIODataXML_.OutRiskMeasures.RatScenOut(count).CI)
                        sb.Append(",")
                        sb.Append(crm.RDR)
                        sb.Append(",")
                        sb.Append(crm.RRR)
                        sb.Append(",")
                        sb.Append(crm.RLR)

                    Else
                        ' Four commas produce five empty risk columns, so the group columns keep
                        ' the same positions as in a filled row.
                        sb.Append(",")
                        sb.Append(",")
                        sb.Append(",")
                        sb.Append(",")
                    End If

                    For Each entry As DictionaryEntry In data

                        Dim data2 As OrderedDictionary = DirectCast(entry.Value, OrderedDictionary)
                        ' A group with an entry at this index writes a separator, a blank spacer,
                        ' the label and the value. A shorter group writes three commas, so later
                        ' groups stay aligned. Keys and values are fetched by position through
                        ' LINQ, which walks the dictionary up to that index on each row.
                        If count < data2.Count Then
                            sb.Append(",")

                            sb.Append(",")
                            sb.Append(Linq.Enumerable.ElementAtOrDefault(Linq.Enumerable.Cast(Of Object)(data2.Keys), count))
                            sb.Append(",")
                            sb.Append(Linq.Enumerable.ElementAtOrDefault(Linq.Enumerable.Cast(Of Object)(data2.Values), count))

                        Else
                            sb.Append(",")
                            sb.Append(",")
                            sb.Append(",")
                        End If
                    Next

                    sb.Append(vbCrLf)


                Next
            End If

            Return sb.ToString()

        End Function

        ''' <summary>
        ''' Returns an empty list when no Structural Analysis sheet is bound or when the run went
        ''' ahead. A list holding the validation report means bad cells stopped it before
        ''' SaFunctionality ran. The wrapper is refreshed and its colours cleared before validation.
        ''' </summary>
        Public Overridable Function RunSMESA() As List(Of pvUtilities.ValidationErrorReport)

            If smesaWrapper_ Is Nothing Then Return New List(Of pvUtilities.ValidationErrorReport)()
            smesaWrapper_.Refresh()
            smesaWrapper_.ClearColours()

            Dim reports As New List(Of pvUtilities.ValidationErrorReport)()

            smesaWrapper_.ClearColours()

            Dim report = smesaWrapper_.Validate()

            If report.BadCells.Count > 0 Then
                reports.Add(report)
                Return reports
            End If

            Dim saFunctionality As SaFunctionality = New SaFunctionality(smesaWrapper_)
            saFunctionality.Run()
            Return reports
        End Function

        ''' <summary>
        ''' Requires the Simulation Summary sheet; without it an empty list is returned and nothing
        ''' runs. The SME stats sheet is refreshed if bound, and the summary is refreshed, cleared
        ''' of colours and validated with False. On any bad cell the report is returned instead of
        ''' calling RunSME. On this path the corporate stats argument is passed as Nothing.
        ''' </summary>
        Public Overridable Function GenerateCFInputsSME() As List(Of pvUtilities.ValidationErrorReport)
            'Reading the stats data to xml
            If (GetWrapper(ExcelWrappers.OutputSimulationSummary) IsNot Nothing) Then
                Dim outputSimSummary As OutputSimulationSummary.pvWrapperOutputSimulationSummary = Nothing
                Dim outputSMEPortStats As OutputSMEPortStats.pvWrapperOutputPortSMEStates = Nothing

                ' TryGetValue fills the typed locals through VB's ByRef conversion from
                ' WrapperBase. The outer GetWrapper check guarantees outputSimSummary is set.
                wrappers_.TryGetValue(ExcelWrappers.OutputSimulationSummary, outputSimSummary)
                wrappers_.TryGetValue(ExcelWrappers.OutputSMEPortStats, outputSMEPortStats)


                If outputSMEPortStats IsNot Nothing Then outputSMEPortStats.Refresh()

                outputSimSummary.Refresh()
                outputSimSummary.ClearColours()

                Dim outputSimSummaryReportSMECF As List(Of pvUtilities.ValidationErrorReport) = New List(Of pvUtilities.ValidationErrorReport)()

                Dim report = outputSimSummary.Validate(False)

                If report.BadCells.Count > 0 Then
                    outputSimSummaryReportSMECF.Add(report)
                    Return outputSimSummaryReportSMECF
                End If
                Dim outputCorpPortStats As OutputCorpPortStats.pvWrapperOutputPortCorpStats = Nothing
                Dim cashflowModel As CashflowModelInputs = New CashflowModelInputs(outputSimSummary, outputCorpPortStats)
                cashflowModel.RunSME()
                Return outputSimSummaryReportSMECF
            Else
                Return New List(Of pvUtilities.ValidationErrorReport)()
            End If

        End Function

        ''' <summary>
        ''' Mirrors the SME path, with these differences: it refreshes the Corp Stats wrapper and
        ''' validates the summary with True. It passes that corporate wrapper, which is Nothing when
        ''' Corp Stats is not bound, to CashflowModelInputs, and calls RunCLO with the isUS flag.
        ''' </summary>
        Public Overridable Function GenerateCFInputsCLO(isUS As Boolean) As List(Of pvUtilities.ValidationErrorReport)
            'Reading the stats data to xml
            If (GetWrapper(ExcelWrappers.OutputSimulationSummary) IsNot Nothing) Then
                Dim outputSimSummary As OutputSimulationSummary.pvWrapperOutputSimulationSummary = Nothing
                Dim outputCorpPortStats As OutputCorpPortStats.pvWrapperOutputPortCorpStats = Nothing


                wrappers_.TryGetValue(ExcelWrappers.OutputSimulationSummary, outputSimSummary)
                wrappers_.TryGetValue(ExcelWrappers.OutputCorpPortStats, outputCorpPortStats)


                If outputCorpPortStats IsNot Nothing Then outputCorpPortStats.Refresh()
                outputSimSummary.Refresh()
                outputSimSummary.ClearColours()

                Dim outputCorpPortStatsReportCLO As List(Of pvUtilities.ValidationErrorReport) = New List(Of pvUtilities.ValidationErrorReport)()

                Dim report = outputSimSummary.Validate(True)
                If report.BadCells.Count > 0 Then
                    outputCorpPortStatsReportCLO.Add(report)
                    Return outputCorpPortStatsReportCLO
                End If

                Dim cashflowModel As CashflowModelInputs = New CashflowModelInputs(outputSimSummary, outputCorpPortStats)
                cashflowModel.RunCLO(isUS)
                Return outputCorpPortStatsReportCLO
            Else
                Return New List(Of pvUtilities.ValidationErrorReport)()
            End If
        End Function


        ''' <summary>
        ''' Refreshes the summary sheet, clears its colours, reads the CLO assumptions from the
        ''' static XML loaded in the constructor, and publishes. It returns an empty list even when
        ''' the sheet is missing.
        ''' </summary>
        Public Overridable Function LoadAssumptionsCLO() As List(Of pvUtilities.ValidationErrorReport)
            If (GetWrapper(ExcelWrappers.OutputSimulationSummary) IsNot Nothing) Then
                Dim outputSimSummary As OutputSimulationSummary.pvWrapperOutputSimulationSummary = Nothing

                wrappers_.TryGetValue(ExcelWrappers.OutputSimulationSummary, outputSimSummary)
                outputSimSummary.Refresh()
                outputSimSummary.ClearColours()
                outputSimSummary.ReadStaticXMLCLO(pcmIODataXMLStatic_)
                outputSimSummary.Publish()
            End If
            Return New List(Of pvUtilities.ValidationErrorReport)()
        End Function

        ''' <summary>
        ''' Needs both the summary sheet and the Structural Analysis wrapper. The assumptions are
        ''' read from the static XML into smesaWrapper_ and published; the result is always an empty
        ''' list.
        ''' </summary>
        Public Overridable Function LoadAssumptionsSA() As List(Of pvUtilities.ValidationErrorReport)
            If (GetWrapper(ExcelWrappers.OutputSimulationSummary) IsNot Nothing AndAlso smesaWrapper_ IsNot Nothing) Then
                smesaWrapper_.Refresh()
                smesaWrapper_.ClearColours()
                smesaWrapper_.ReadStaticXML(pcmIODataXMLStatic_)
                smesaWrapper_.Publish()
            End If
            Return New List(Of pvUtilities.ValidationErrorReport)()
        End Function

        ''' <summary>
        ''' SME counterpart of LoadAssumptionsCLO, reading ReadStaticXMLSME into the summary sheet
        ''' from the same static data.
        ''' </summary>
        Public Overridable Function LoadAssumptionsSME() As List(Of pvUtilities.ValidationErrorReport)
            If (GetWrapper(ExcelWrappers.OutputSimulationSummary) IsNot Nothing) Then
                Dim outputSimSummary As OutputSimulationSummary.pvWrapperOutputSimulationSummary = Nothing

                wrappers_.TryGetValue(ExcelWrappers.OutputSimulationSummary, outputSimSummary)
                outputSimSummary.Refresh()
                outputSimSummary.ClearColours()
                outputSimSummary.ReadStaticXMLSME(pcmIODataXMLStatic_)
                outputSimSummary.Publish()
            End If
            Return New List(Of pvUtilities.ValidationErrorReport)()
        End Function

        ''' <summary>
        ''' Sends statistics sheets to the chart report generator in the order Initialise queued
        ''' them. Each of the five stats sheets is kept only if the cell one column right of its
        ''' named start range holds text. All other queued sheets (parameters, summary, Structural
        ''' Analysis) are always kept. Nothing happens when no report sheet was bound.
        ''' </summary>
        Public Sub GenerateReport(Optional ByVal saveDialog As Boolean = True, Optional ByVal saveLoc As String = "")
            If statReportSheetList.Count > 0 Then

                Try
                    Dim out = New List(Of Worksheet)
                    For Each ws As Worksheet In statReportSheetList
                        If (String.Compare(ws.Name.ToString(), "Corp SME Stats", True) = 0) Then
                            ' String.Compare returns a value above zero only when the cell text is
                            ' non-empty. A blank cell, read as Nothing, does not qualify, so a
                            ' stats sheet whose properties were never filled is left out of the
                            ' report.
                            If (String.Compare(CType(ws.Range("OutStatSMEPtflPropsStart").Offset(0, 1).Value, String), "") > 0) Then
                                out.Add(ws)
                            End If
                        Else
                            If (String.Compare(ws.Name.ToString(), "Corp Stats", True) = 0) Then
                                If (String.Compare(CType(ws.Range("OutStatCorpPtflPropsStart").Offset(0, 1).Value, String), "") > 0) Then
                                    out.Add(ws)
                                End If
                            Else
                                If (String.Compare(ws.Name.ToString(), "PF Stats", True) = 0) Then
                                    If (String.Compare(CType(ws.Range("OutStatPFPtflPropsStart").Offset(0, 1).Value, String), "") > 0) Then
                                        out.Add(ws)
                                    End If
                                Else
                                    If (String.Compare(ws.Name.ToString(), "ABS Stats", True) = 0) Then
                                        If (String.Compare(CType(ws.Range("OutStatABSPtflPropsStart").Offset(0, 1).Value, String), "") > 0) Then
                                            out.Add(ws)
                                        End If
                                    Else
                                        If (String.Compare(ws.Name.ToString(), "Portfolio Stats", True) = 0) Then
                                            If (String.Compare(CType(ws.Range("OutStatALLPtflPropsStart").Offset(0, 1).Value, String), "") > 0) Then
                                                out.Add(ws)
                                            End If
                                        Else
                                            out.Add(ws)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ChartReportGenerator.GetChartReportGenerator().GenerateReport(out, saveDialog, saveLoc)
                Catch ex As Exception
                    Throw
                Finally
                End Try
            End If
        End Sub


#End Region

#Region "Helpers"


        ''' <summary>
        ''' Returns Nothing for any key whose sheet was not bound. Every helper below relies on this
        ''' to skip absent sheets.
        ''' </summary>
        Public Function GetWrapper(ByVal e As WrapperFactory.ExcelWrappers) As WrapperBase
            Dim ret As WrapperBase = Nothing
            wrappers_.TryGetValue(e, ret)
            Return ret
        End Function

        ''' <summary>
        ''' The helpers return Boolean only so they fit the Function(e) lambdas passed to
        ''' List.ForEach; the value is always True and is discarded.
        ''' </summary>
        Private Function RefreshHelper(ByVal e As WrapperFactory.ExcelWrappers) As Boolean
            Dim wrapper As WrapperBase = GetWrapper(e)
            If Not wrapper Is Nothing Then
                wrapper.Refresh()
            End If
            Return True
        End Function

        ''' <summary>
        ''' Clear always follows a Refresh of the same wrapper. Callers that need to act on the
        ''' values held before that refresh cannot use this helper.
        ''' </summary>
        Private Function ClearHelper(ByVal e As WrapperFactory.ExcelWrappers) As Boolean
            Dim wrapper As WrapperBase = GetWrapper(e)
            If Not wrapper Is Nothing Then
                wrapper.Refresh()
                wrapper.Clear()
            End If
            Return True
        End Function


        ''' <summary>
        ''' Adds Reset as a third step after refresh and clear, in that fixed order.
        ''' </summary>
        Private Function ResetHelper(ByVal e As WrapperFactory.ExcelWrappers) As Boolean
            Dim wrapper As WrapperBase = GetWrapper(e)
            If Not wrapper Is Nothing Then
                wrapper.Refresh()
                wrapper.Clear()
                wrapper.Reset()
            End If
            Return True
        End Function


        ''' <summary>
        ''' Zeroing is followed by ToCache and then Publish, in that order, for each bound wrapper.
        ''' </summary>
        Private Function setZeroHelper(ByVal e As WrapperFactory.ExcelWrappers) As Boolean
            Dim wrapper As WrapperBase = GetWrapper(e)
            If Not wrapper Is Nothing Then
                wrapper.Zero()
                wrapper.ToCache()
                wrapper.Publish()
            End If
            Return True
        End Function

        Private Function ClearColoursHelper(ByVal e As WrapperFactory.ExcelWrappers) As Boolean
            Dim wrapper As WrapperBase = GetWrapper(e)
            If Not wrapper Is Nothing Then
                wrapper.ClearColours()
            End If
            Return True
        End Function


        ''' <summary>
        ''' This class always passes True as HideRegion's third argument.
        ''' </summary>
        Private Function HideRegionHelper(ByVal e As WrapperFactory.ExcelWrappers, ByVal region As HidableRegions, ByVal hide As Boolean) As Boolean
            Dim wrapper As WrapperBase = GetWrapper(e)
            If Not wrapper Is Nothing Then
                wrapper.HideRegion(region, hide, True)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Replaces pcmIODataXML_ with a document holding an empty portfolio and a Para block whose
        ''' six string fields exist with empty values. Wrappers that write into Ptfl or Para
        ''' therefore find those containers already created.
        ''' </summary>
        Private Sub InitialiseIOData()

            pcmIODataXML_ = New IOData
            pcmIODataXML_.Ptfl = New IODataPtfl()

            pcmIODataXML_.Para = New IODataPara

            pcmIODataXML_.Para.TransactionName = New TyStr()
            pcmIODataXML_.Para.TransactionName.v = ""

            pcmIODataXML_.Para.TimeStamp = New TyStr()
            pcmIODataXML_.Para.TimeStamp.v = ""

            pcmIODataXML_.Para.PathResiEMEA = New TyStr()
            pcmIODataXML_.Para.PathResiEMEA.v = ""

            pcmIODataXML_.Para.ModelVersion = New TyStr()
            pcmIODataXML_.Para.ModelVersion.v = ""

            pcmIODataXML_.Para.ResiEMEAVersion = New TyStr()
            pcmIODataXML_.Para.ResiEMEAVersion.v = ""

            pcmIODataXML_.Para.PCMModelChoice = New TyStr()
            pcmIODataXML_.Para.PCMModelChoice.v = ""

        End Sub

        ''' <summary>
        ''' Writes one bound wrapper's data into the shared document; unbound keys are skipped, so a
        ''' pass over a list never fails on a missing sheet.
        ''' </summary>
        Private Function WriteToXMLHelper(ByVal e As WrapperFactory.ExcelWrappers, ByRef xmlInput As IOData) As Boolean
            Dim wrapper As WrapperBase = GetWrapper(e)
            If Not wrapper Is Nothing Then
                wrapper.WriteToXML(xmlInput)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Reads one bound wrapper's data from the given document; unbound keys are skipped.
        ''' </summary>
        Private Function ReadFromXMLHelper(ByVal e As WrapperFactory.ExcelWrappers, ByRef xmlInput As IOData) As Boolean
            Dim wrapper As WrapperBase = GetWrapper(e)
            If Not wrapper Is Nothing Then
                wrapper.ReadFromXML(xmlInput)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Publishes all five categories, then Structural Analysis by key.
        ''' </summary>
        Public Overridable Sub Publish()

            portfolioWrappers_.ForEach(AddressOf PublishHelper)

            correlationWrappers_.ForEach(AddressOf PublishHelper)

            resultsWrappers_.ForEach(AddressOf PublishHelper)

            parameterWrappers_.ForEach(AddressOf PublishHelper)

            mappingWrappers_.ForEach(AddressOf PublishHelper)

            PublishHelper(ExcelWrappers.SMEStructureAnalysis)

        End Sub


        Public Overridable Sub Input()


        End Sub


        Public Overridable Sub Output()


        End Sub

        ''' <summary>
        ''' Declared as a Sub so it can be passed directly with AddressOf to List.ForEach, which
        ''' expects an action taking a key.
        ''' </summary>
        Private Sub PublishHelper(ByVal key As WrapperFactory.ExcelWrappers)
            Dim wrapper As WrapperBase = GetWrapper(key)
            If Not wrapper Is Nothing Then
                wrapper.Publish()
            End If
        End Sub


        'This is the layer where most of the validations happen
        Public Overridable Function Validate() As List(Of pvUtilities.ValidationErrorReport)

            ' get the latest stuff if end user milked the automation bindings
            'For SME test purposes, we need to allow to run SME model even when it receives EXCEPTIONS on the GUI SHEET
            RefreshCache()

            ' Order matters. Parameters are validated first. Mapping is validated next, and the
            ' first failing mapping report stops the method. The mapping matrix then goes to the
            ' singleton before portfolios are validated. The SME criteria are reloaded from CSV,
            ' the mapping reads back from the singleton and is validated again, and correlations
            ' come last. Every other step collects all failing reports before returning.
            Dim reports As New List(Of pvUtilities.ValidationErrorReport)()
            ' An empty asset id list is registered with ValidationData before validation, and the
            ' same list, cleared, is registered again at the end. The early return from the
            ' mapping check skips that final step.
            Dim assetids As New List(Of String)()
            globalData.ValidationData.Instance().SetAssetIDList(assetids)

            For Each e As WrapperFactory.ExcelWrappers In parameterWrappers_
                If wrappers_.ContainsKey(e) Then
                    Dim report As pvUtilities.ValidationErrorReport = wrappers_(e).Validate()
                    If (report.BadCells.Count > 0) Then
                        reports.Add(report)
                    End If
                End If
            Next

            'Needed to do a validatate here in order to trip the Hwp calc
            For Each e As WrapperFactory.ExcelWrappers In mappingWrappers_
                If wrappers_.ContainsKey(e) Then
                    Dim report As pvUtilities.ValidationErrorReport = wrappers_(e).Validate()
                    If (report.BadCells.Count > 0) Then
                        reports.Add(report)
                        ' A failing first mapping validation returns at once with any parameter
                        ' reports found so far, before portfolios and correlations are checked.
                        Return reports
                    End If
                End If
            Next

            'Required only for linkagemean matrix (needs to read the mapping matrix in)
            For Each e As WrapperFactory.ExcelWrappers In mappingWrappers_
                If wrappers_.ContainsKey(e) Then
                    ' Pushes each mapping wrapper's data to the singleton ahead of portfolio
                    ' validation, which reads the mapping matrix from there.
                    wrappers_(e).WriteToSingleton()
                End If
            Next

            For Each e As WrapperFactory.ExcelWrappers In portfolioWrappers_
                If wrappers_.ContainsKey(e) Then
                    Dim report As pvUtilities.ValidationErrorReport = wrappers_(e).Validate()
                    If (report.BadCells.Count > 0) Then
                        reports.Add(report)
                    End If
                End If
            Next

            If (Not wrapperStaticDataSME_ Is Nothing) Then
                wrapperStaticDataSME_.Clear()
                ' The SME criteria sheet is cleared, reloaded from the CSV folder and republished
                ' on every validation, but only when it was bound in Initialise.
                wrapperStaticDataSME_.LoadData(CombinePaths(New String() {dllPath_, "..", "staticdata\CSV"}))
                wrapperStaticDataSME_.Publish()
            End If

            'Changes to enable structured materiality assessments to be run from SME matrices
            For Each e As WrapperFactory.ExcelWrappers In mappingWrappers_
                If wrappers_.ContainsKey(e) Then
                    ' Mapping wrappers read back from the singleton after portfolio validation and
                    ' the criteria reload, and are validated a second time below.
                    wrappers_(e).ReadFromSingleton()
                End If
            Next

            For Each e As WrapperFactory.ExcelWrappers In mappingWrappers_
                If wrappers_.ContainsKey(e) Then
                    Dim report As pvUtilities.ValidationErrorReport = wrappers_(e).Validate()
                    If (report.BadCells.Count > 0) Then
                        reports.Add(report)
                    End If
                End If
            Next

            For Each e As WrapperFactory.ExcelWrappers In correlationWrappers_
                If wrappers_.ContainsKey(e) Then
                    Dim report As pvUtilities.ValidationErrorReport = wrappers_(e).Validate()
                    If (report.BadCells.Count > 0) Then
                        reports.Add(report)
                    End If
                End If
            Next

            assetids.Clear()
            globalData.ValidationData.Instance().SetAssetIDList(assetids)
            Return reports
        End Function


        ''' <summary>
        ''' Refreshes, then checks the output areas of portfolio, correlation and parameter sheets
        ''' and keeps every failing report. Results and mapping sheets are not checked.
        ''' </summary>
        Public Overridable Function ValidateOutputs() As List(Of pvUtilities.ValidationErrorReport)

            ' get the latest stuff if end user milked the automation bindings
            RefreshCache()

            Dim reports As New List(Of pvUtilities.ValidationErrorReport)()

            For Each e As WrapperFactory.ExcelWrappers In portfolioWrappers_
                If wrappers_.ContainsKey(e) Then
                    Dim report As pvUtilities.ValidationErrorReport = wrappers_(e).ValidateOutput()
                    If (report.BadCells.Count > 0) Then
                        reports.Add(report)
                    End If
                End If
            Next

            For Each e As WrapperFactory.ExcelWrappers In correlationWrappers_
                If wrappers_.ContainsKey(e) Then
                    Dim report As pvUtilities.ValidationErrorReport = wrappers_(e).ValidateOutput()
                    If (report.BadCells.Count > 0) Then
                        reports.Add(report)
                    End If
                End If
            Next

            For Each e As WrapperFactory.ExcelWrappers In parameterWrappers_
                If wrappers_.ContainsKey(e) Then
                    Dim report As pvUtilities.ValidationErrorReport = wrappers_(e).ValidateOutput()
                    If (report.BadCells.Count > 0) Then
                        reports.Add(report)
                    End If
                End If
            Next
            Return reports
        End Function

        Public Overridable Function ValidateSimParaLoadingFlags() As List(Of pvUtilities.ValidationErrorReport)

            ' get the latest stuff if end user milked the automation bindings
            RefreshCache()

            Dim reports As New List(Of pvUtilities.ValidationErrorReport)()

            ' simParaWrapper_ is set only when Simulation Parameters was bound, so this method
            ' requires that sheet.
            Dim report As pvUtilities.ValidationErrorReport = simParaWrapper_.ValidateLoadingFlags()
            If (report.BadCells.Count > 0) Then
                reports.Add(report)
            End If
            Return reports
        End Function

#End Region
#Region "Data"
        ''' <summary>
        ''' Folder from the constructor. Static data paths are built from it, while Run takes its
        ''' own folder argument.
        ''' </summary>
        Private dllPath_ As String
        Private wkbkGui_ As Workbook

        ''' <summary>
        ''' Static data loaded once in the constructor and passed to the factory, the criteria
        ''' wrappers and the LoadAssumptions methods.
        ''' </summary>
        Private pcmIODataXMLStatic_ As IOData

        ''' <summary>
        ''' Each key in the five lists below has its wrapper here, because Initialise adds both
        ''' together. Structural Analysis is also looked up here directly by key.
        ''' </summary>
        Private wrappers_ As Dictionary(Of WrapperFactory.ExcelWrappers, WrapperBase)
        ''' <summary>
        ''' Output sheets, including Structural Analysis, that are refilled from the native call's
        ''' XML.
        ''' </summary>
        Private resultsWrappers_ As List(Of WrapperFactory.ExcelWrappers)
        ''' <summary>
        ''' Holds the corporate, ABS and PF Parameters sheets, which are handled as correlations.
        ''' </summary>
        Private correlationWrappers_ As List(Of WrapperFactory.ExcelWrappers)
        Private portfolioWrappers_ As List(Of WrapperFactory.ExcelWrappers)
        Private parameterWrappers_ As List(Of WrapperFactory.ExcelWrappers)
        ''' <summary>
        ''' Holds at most the SME mapping sheet.
        ''' </summary>
        Private mappingWrappers_ As List(Of WrapperFactory.ExcelWrappers)

        ''' <summary>
        ''' Set only when Simulation Parameters is bound; used by ValidateSimParaLoadingFlags.
        ''' </summary>
        Private simParaWrapper_ As pvWrapperParametersSimulation

        ''' <summary>
        ''' Set only when Criteria_SME is bound; Validate reloads it from CSV.
        ''' </summary>
        Private wrapperStaticDataSME_ As pvWrapperCriteriaSME

        ''' <summary>
        ''' Set from wrappers_ when Structural Analysis is bound; RunSMESA and LoadAssumptionsSA
        ''' test it for Nothing.
        ''' </summary>
        Private smesaWrapper_ As pvWrapperSA

        Private smesaWrapperXlType_ As WrapperFactory.ExcelWrappers

        ''' <summary>
        ''' Input document rebuilt by each save. The stats builders and getRiskMeasureAsCSV read its
        ''' output sections.
        ''' </summary>
        Private pcmIODataXML_ As IOData

        ''' <summary>
        ''' Sheets queued by Initialise for GenerateReport, in workbook order.
        ''' </summary>
        Dim statReportSheetList As List(Of Worksheet)
#End Region


    End Class ' end of SimulationProcess class
End Namespace
