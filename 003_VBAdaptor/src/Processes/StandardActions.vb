' Turns the workbook's command-bar buttons into calls on a SimulationProcess held in simProcess_:
' editing, validation, loading, saving, running, help and sheet navigation. Most actions first
' check that Excel is not in cell edit mode. They freeze Excel with LockExcelApp, do their work
' inside a Try, send any error to HandleException and unfreeze Excel in a Finally.
' InitialiseSimulation must run before the other actions, because it is what creates simProcess_.
' Simulations run on a BackgroundWorker, whose handlers the constructor attaches and Dispose
' detaches. Loading several files switches Mode.BatchRun on, and the completion handler switches
' it off again. Validation fills two report lists, and TraceNextError and TraceLastError move bad
' cells back and forth between them.
Option Explicit On

Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Processes

    ''' <summary>
    ''' Each action signature takes a CommandBarButton and a ByRef cancel flag. The flag is never
    ''' set, and the button is only read by RunOneSimulation and GotoSheet, which use its Caption.
    ''' </summary>
    Public Class StandardActions

        Implements IActions, IDisposable

        ''' <summary>
        ''' Sets up no state. worker_, simProcess_, sheetNames_ and hidableRegions_ all stay
        ''' Nothing, and no worker handlers are attached. Only the two validation report lists
        ''' exist, created by their field initialisers.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' simProcess_ is not created here. InitialiseSimulation must be called before any action
        ''' that uses simProcess_.
        ''' </summary>
        Public Sub New(ByRef _app As Excel.Application, ByRef _wkbk As Excel.Workbook, ByVal _baseDirectory As String, ByVal _dllPath As String, ByRef _logOut As System.IO.StreamWriter, ByVal _incrementProgress As globalData.ProgressReportingCallBack)

            disposed_ = False

            xlApp_ = _app
            gui_ = _wkbk

            ' sheetNames_ supplies the sheet names for GotoSheet's button check and the front and
            ' summary sheet lookups.
            sheetNames_ = New SheetNames
            baseDirectory_ = _baseDirectory
            dllPath_ = _dllPath
            logOut_ = _logOut
            runMode_ = New DataModel.RunModes
            filenamesToLoad_ = New List(Of String)

            incrementProgress_ = _incrementProgress

            ' Fills the three toggle entries that GotoSheet indexes. Without them, a toggle
            ' caption lookup would throw KeyNotFoundException.
            InitialiseHidableRegions()

            ' The worker must exist before ManageHandlers(True) runs, because AddHandler on a
            ' Nothing worker_ would throw.
            InitialiseBackgroundWorker()

            ManageHandlers(True)

            ' Workbook protection is switched on only after all fields are set.
            pvUtilities.ProtectBook(gui_, "SHEET_PASSWORD", True)

        End Sub

#Region "Disposable"
        ''' <summary>
        ''' disposed_ makes this idempotent: the handlers are removed on the first call only, and
        ''' later calls just set the flag again.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal _disposing As Boolean)

            If (Not (Me.disposed_)) Then
                ManageHandlers(False)
            End If

            Me.disposed_ = True

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

            ' SuppressFinalize follows the usual IDisposable pattern, so nothing runs Dispose
            ' again from a finalizer.
            Dispose(True)
            GC.SuppressFinalize(Me)

        End Sub
#End Region

#Region "Interface"

        ''' <summary>
        ''' Replaces simProcess_ with a new SimulationProcess and validates the sheets. Portfolios
        ''' are cleared only if validation passes, because ValidateHelper throws on invalid data and
        ''' that skips ClearPortfolios. The validation message then reaches the user through
        ''' HandleException.
        ''' </summary>
        Protected Sub InitialiseSimulation() Implements IActions.InitialiseSimulation

            Try
                LockExcelApp(xlApp_, True)

                ' This must come first, because ValidateHelper and ClearPortfolios both work
                ' through simProcess_.
                InitialiseSimulationProcess()

                ValidateHelper()
                simProcess_.ClearPortfolios(True)

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " ClearAll: ", ex)
            Finally
                ' Runs even after an exception, so screen updating, alerts and automatic
                ' calculation always come back.
                LockExcelApp(xlApp_, False)
            End Try

        End Sub

        ''' <summary>
        ''' Here the lock is taken before the edit-mode check, so the lock and unlock happen even
        ''' when the edit is skipped.
        ''' </summary>
        Protected Sub ExamplePortfolios(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.ExamplePortfolios

            Try
                LockExcelApp(xlApp_, True)

                If Not pvUtilities.InEditMode(xlApp_) Then
                    ' The True argument applies the edit beyond the active sheet. The "This"
                    ' variants pass False, and the chosen PortfolioEditing value picks the
                    ' operation.
                    utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), True, PortfolioEditing.ExamplePortfolios)
                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " ResetDefaultsAll: ", ex)
            Finally
                LockExcelApp(xlApp_, False)
            End Try

        End Sub

        ''' <summary>
        ''' Same pattern as ExamplePortfolios, asking PerformEdit for
        ''' PortfolioEditing.ClearPortfolios with the True argument.
        ''' </summary>
        Protected Sub ClearPortfolios(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.ClearPortfolios

            Try
                LockExcelApp(xlApp_, True)

                If Not pvUtilities.InEditMode(xlApp_) Then
                    utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), True, PortfolioEditing.ClearPortfolios)
                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " ClearAll: ", ex)
            Finally
                LockExcelApp(xlApp_, False)
            End Try

        End Sub

        ''' <summary>
        ''' In the ClearAll, ClearThis and ResetDefaults pairs, the edit-mode check wraps the whole
        ''' Try. In edit mode Excel is not touched at all, not even unlocked.
        ''' </summary>
        Protected Sub ClearAll(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.ClearAll

            If Not pvUtilities.InEditMode(xlApp_) Then
                Try
                    LockExcelApp(xlApp_, True)
                    utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), True, PortfolioEditing.ClearData)

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " ClearAll: ", ex)
                Finally
                    LockExcelApp(xlApp_, False)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Differs from ClearAll only in the False argument, so the clear is applied for the active
        ''' sheet's scope alone.
        ''' </summary>
        Public Sub ClearThis(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.ClearThis

            If Not pvUtilities.InEditMode(xlApp_) Then
                Try
                    LockExcelApp(xlApp_, True)
                    utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), False, PortfolioEditing.ClearData)

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " ClearThis: ", ex)
                Finally
                    LockExcelApp(xlApp_, False)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Resets data to defaults with the True argument. ResetDefaultsThis is the same call with
        ''' False.
        ''' </summary>
        Protected Sub ResetDefaultsAll(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.ResetDefaultsAll

            If Not pvUtilities.InEditMode(xlApp_) Then
                Try
                    LockExcelApp(xlApp_, True)
                    utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), True, PortfolioEditing.ResetData)

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " ResetDefaultsAll: ", ex)
                Finally
                    LockExcelApp(xlApp_, False)
                End Try
            End If

        End Sub

        Public Sub ResetDefaultsThis(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.ResetDefaultsThis

            If Not pvUtilities.InEditMode(xlApp_) Then
                Try
                    LockExcelApp(xlApp_, True)
                    utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), False, PortfolioEditing.ResetData)

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " ResetDefaultsThis: ", ex)
                Finally
                    LockExcelApp(xlApp_, False)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' setZeroAll and setZeroThis differ only in the True or False argument to PerformEdit.
        ''' </summary>
        Protected Sub setZeroAll(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.setZeroAll

            Try
                LockExcelApp(xlApp_, True)

                If Not pvUtilities.InEditMode(xlApp_) Then
                    utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), True, PortfolioEditing.setZero)
                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " setZeroAll: ", ex)
            Finally
                LockExcelApp(xlApp_, False)
            End Try

        End Sub

        Public Sub setZeroThis(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.setZeroThis

            Try
                LockExcelApp(xlApp_, True)

                If Not pvUtilities.InEditMode(xlApp_) Then
                    utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), False, PortfolioEditing.setZero)
                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " setZeroThis: ", ex)
            Finally
                LockExcelApp(xlApp_, False)
            End Try

        End Sub

        ''' <summary>
        ''' dataStatus_ is set to invalid first, so it stays invalid if ProcessInvalidList or the
        ''' throw interrupts. It only becomes valid when no error message comes back.
        ''' </summary>
        Protected Sub ValidateSimParaLoadingFlags()

            dataStatus_ = DataStatus.invalid

            ' ProcessInvalidList returns Nothing when the list holds no errors. Any other result
            ' is turned into an exception.
            Dim errMsg As String = pvUtilities.ProcessInvalidList(gui_, simProcess_.ValidateSimParaLoadingFlags(), 7)

            If errMsg IsNot Nothing Then
                Throw New Exception(errMsg)
            End If

            dataStatus_ = DataStatus.valid

        End Sub

        ''' <summary>
        ''' Pastes the clipboard as text, and falls back to a values-only paste if the text paste
        ''' fails. Either way, formulas and formats from the source are not brought onto the
        ''' protected input sheets.
        ''' </summary>
        Protected Sub PasteValues(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.PasteValues

            If Not pvUtilities.InEditMode(xlApp_) Then
                Try

                    Dim rngTarget As Excel.Range
                    rngTarget = xlApp_.ActiveCell
                    Dim wsh As Excel.Worksheet = Nothing
                    wsh = gui_.ActiveSheet
                    ' The sheet and the target cell are selected first because
                    ' Worksheet.PasteSpecial pastes at the current selection.
                    wsh.Select()
                    rngTarget.Select()
                    Try
                        wsh.PasteSpecial("Text", False, False)
                    Catch ex As Exception
                        ' The fallback pastes values into the original active cell, with no
                        ' arithmetic operation applied.
                        rngTarget.PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    End Try

                Catch ex As Exception

                    HandleException(Me.GetType.ToString + " Validate: ", ex)

                Finally
                    LockExcelApp(xlApp_, False)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' listValidationErrorReportRight holds the bad cells not yet visited, and
        ''' listValidationErrorReportLeft holds the visited ones, most recent first. Each call
        ''' selects the first bad cell of the first Right report and moves it to the front of Left.
        ''' Example: Right=[A:{c1,c2}] and Left=[] select c1, giving Left=[A:{c1}] and
        ''' Right=[A:{c2}]. The next call selects c2. Left's first report is also sheet A, so the
        ''' result is Left=[A:{c2,c1}] and Right=[].
        ''' </summary>
        Protected Sub TraceNextError(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.TraceNextError

            If Not pvUtilities.InEditMode(xlApp_) Then
                Try
                    LockExcelApp(xlApp_, True)

                    If listValidationErrorReportRight.Count > 0 Then

                        Dim errorReport As New pvUtilities.ValidationErrorReport
                        ' The working report is filled from the first Right entry. That entry is
                        ' then removed and, if cells remain, replaced by this working report.
                        errorReport.Clone(listValidationErrorReportRight(0))
                        If errorReport IsNot Nothing Then

                            Dim wsh As Excel.Worksheet = Nothing
                            If errorReport.BadCells.Count > 0 Then

                                wsh = CType(gui_.Worksheets.Item(errorReport.SheetName), Excel.Worksheet)
                                ' Bad cells are stored relative to the report's anchor cell.
                                ' Example: FirstCellName "B5" with Row 2 and Col 1 gives C7.
                                Dim rngTarget As Excel.Range = wsh.Range(errorReport.FirstCellName).Offset(errorReport.BadCells(0).Row, errorReport.BadCells(0).Col)

                                ' Protection is lifted only around the activation and selection,
                                ' then restored straight away.
                                pvUtilities.ProtectSheet(wsh, "SHEET_PASSWORD", False)
                                wsh.Activate()
                                rngTarget.Select()
                                pvUtilities.ProtectSheet(wsh, "SHEET_PASSWORD", True)

                                Dim similarReport As New pvUtilities.ValidationErrorReport
                                Dim itemFound As Boolean = False

                                'find a similar report error list and adde the bad cell to it
                                If listValidationErrorReportLeft.Count > 0 Then

                                    similarReport.Clone(listValidationErrorReportLeft(0))
                                    ' A report for the same sheet at the head of Left receives the
                                    ' cell at its front. Consecutive visits on one sheet therefore
                                    ' share one Left report.
                                    If similarReport.SheetName = errorReport.SheetName Then
                                        'remove similar report from list
                                        listValidationErrorReportLeft.RemoveAt(0)
                                        'add BC
                                        similarReport.BadCells.Insert(0, errorReport.BadCells(0))
                                        'add similar report to list
                                        listValidationErrorReportLeft.Insert(0, similarReport)
                                        'change flag
                                        itemFound = True
                                    End If
                                End If

                                ' If no matching report is found, a new one-cell report is copied
                                ' from the current report and pushed onto Left.
                                If Not (itemFound) Then
                                    similarReport.Clone(errorReport)
                                    ' A fresh list is needed so the Left report holds only the
                                    ' visited cell, not the remaining cells of errorReport.
                                    Dim lstBC As New List(Of PcmTypes.XlCoordinate)
                                    lstBC.Insert(0, errorReport.BadCells(0))
                                    similarReport.BadCells = lstBC
                                    listValidationErrorReportLeft.Insert(0, similarReport)

                                End If

                                'remove error report from list and bad cell from report
                                listValidationErrorReportRight.RemoveAt(0)
                                ' The visited cell is removed from the working report. The report
                                ' goes back to the front of Right only if it still has cells, so
                                ' the next call continues on the same sheet.
                                errorReport.BadCells.RemoveAt(0)
                                'readd report if it has other bad cells
                                If errorReport.BadCells.Count > 0 Then
                                    listValidationErrorReportRight.Insert(0, errorReport)
                                End If

                            End If

                        End If

                    End If

                Catch ex As Exception

                    HandleException(Me.GetType.ToString + " Validate: ", ex)

                Finally
                    LockExcelApp(xlApp_, False)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' The mirror of TraceNextError. It takes the most recently visited cell from the head of
        ''' Left, selects it again and pushes it back to the front of Right. Calling it right after
        ''' TraceNextError returns to the same cell and restores both lists to how they were.
        ''' </summary>
        Protected Sub TraceLastError(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.TraceLastError

            If Not pvUtilities.InEditMode(xlApp_) Then
                Try
                    LockExcelApp(xlApp_, True)

                    If listValidationErrorReportLeft.Count > 0 Then

                        Dim errorReport As New pvUtilities.ValidationErrorReport
                        errorReport.Clone(listValidationErrorReportLeft(0))
                        If errorReport IsNot Nothing Then

                            Dim wsh As Excel.Worksheet = Nothing
                            If errorReport.BadCells.Count > 0 Then

                                ' The sheet is looked up by the name stored in the report, so a
                                ' renamed or deleted sheet throws here, and the error goes to
                                ' HandleException.
                                wsh = CType(gui_.Worksheets.Item(errorReport.SheetName), Excel.Worksheet)
                                Dim rngTarget As Excel.Range = wsh.Range(errorReport.FirstCellName).Offset(errorReport.BadCells(0).Row, errorReport.BadCells(0).Col)

                                pvUtilities.ProtectSheet(wsh, "SHEET_PASSWORD", False)
                                wsh.Activate()
                                rngTarget.Select()
                                pvUtilities.ProtectSheet(wsh, "SHEET_PASSWORD", True)

                                Dim similarReport As New pvUtilities.ValidationErrorReport
                                Dim itemFound As Boolean = False

                                'find a similar report error list and adde the bad cell to it
                                If listValidationErrorReportRight.Count > 0 Then

                                    similarReport.Clone(listValidationErrorReportRight(0))
                                    ' The cell is merged into Right's head report when the sheets
                                    ' match, which rebuilds the report it was taken from.
                                    If similarReport.SheetName = errorReport.SheetName Then
                                        'remove similar report from list
                                        listValidationErrorReportRight.RemoveAt(0)
                                        'add BC
                                        similarReport.BadCells.Insert(0, errorReport.BadCells(0))
                                        'add similar report to list
                                        listValidationErrorReportRight.Insert(0, similarReport)
                                        'change flag
                                        itemFound = True
                                    End If
                                End If

                                If Not (itemFound) Then
                                    similarReport.Clone(errorReport)
                                    Dim lstBC As New List(Of PcmTypes.XlCoordinate)
                                    lstBC.Insert(0, errorReport.BadCells(0))
                                    similarReport.BadCells = lstBC
                                    listValidationErrorReportRight.Insert(0, similarReport)

                                End If

                                'remove error report from list and bad cell from report
                                listValidationErrorReportLeft.RemoveAt(0)
                                ' As in TraceNextError, an emptied report is dropped rather than
                                ' put back.
                                errorReport.BadCells.RemoveAt(0)
                                If errorReport.BadCells.Count > 0 Then
                                    listValidationErrorReportLeft.Insert(0, errorReport)
                                End If

                            End If

                        End If

                    End If

                Catch ex As Exception

                    HandleException(Me.GetType.ToString + " Validate: ", ex)

                Finally
                    LockExcelApp(xlApp_, False)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' The button entry point for ValidateHelper. The lock is held around it and any validation
        ''' message goes to HandleException.
        ''' </summary>
        Protected Sub Validate(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.Validate

            If Not pvUtilities.InEditMode(xlApp_) Then
                Try
                    LockExcelApp(xlApp_, True)

                    ValidateHelper()

                Catch ex As Exception

                    HandleException(Me.GetType.ToString + " Validate: ", ex)

                Finally
                    LockExcelApp(xlApp_, False)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Resets both trace lists and clears cell colours before validating, so highlights from an
        ''' earlier run do not linger. The input errors become the Right list, so TraceNextError
        ''' starts at the first error. dataStatus_ is valid only if nothing throws.
        ''' </summary>
        Protected Sub ValidateHelper()

            listValidationErrorReportRight.Clear()
            listValidationErrorReportLeft.Clear()

            utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), True, PortfolioEditing.ClearColours)

            dataStatus_ = DataStatus.invalid

            ' The validation result replaces the list that was just cleared. That list is what
            ' TraceNextError walks.
            listValidationErrorReportRight = simProcess_.Validate()

            ' The message returned for output problems is ignored. Output issues are marked on the
            ' sheets but never stop validation.
            pvUtilities.ProcessInvalidList(gui_, simProcess_.ValidateOutputs(), 35)

            Dim errMsg As String = pvUtilities.ProcessInvalidList(gui_, listValidationErrorReportRight, 7)

            ' Input errors throw, leaving dataStatus_ invalid, and RunAndOutput checks that status
            ' before running.
            If errMsg IsNot Nothing Then
                Throw New Exception(errMsg)
            End If

            dataStatus_ = DataStatus.valid

        End Sub

        ''' <summary>
        ''' The steps are: check the loading flags, which throws before any file dialog if they are
        ''' invalid; ask for the files; clear outputs; then load one file or start a batch run.
        ''' ProcessFilesToLoad starts the worker for two or more files, and this Finally unlocks
        ''' Excel while that worker is still running.
        ''' </summary>
        Protected Sub LoadPortfolio(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.LoadPortfolio

            If Not pvUtilities.InEditMode(xlApp_) Then
                Try
                    LockExcelApp(xlApp_, True)
                    ValidateSimParaLoadingFlags()

                    ' The chosen names are copied into a new list held in filenamesToLoad_, which
                    ' DoWork later reads in batch mode.
                    filenamesToLoad_ = New List(Of String)(pvUtilities.getFilesToOpen(True, gui_))

                    simProcess_.ClearOutputs()

                    ProcessFilesToLoad()

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " loadPortfolio: ", ex)
                Finally
                    LockExcelApp(xlApp_, False)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' The run starts asynchronously. RunWorkerAsync returns at once, so the Finally unlocks
        ''' Excel while the simulation continues. A click while the worker is busy makes
        ''' RunWorkerAsync throw InvalidOperationException, which goes to HandleException.
        ''' </summary>
        Protected Sub RunOneSimulation(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.RunSimulation

            If Not pvUtilities.InEditMode(xlApp_) Then
                Try
                    LockExcelApp(xlApp_, True)
                    Dim runFlag = False
                    ' runFlag is True only for the exact caption "Run simulation". Any other
                    ' caption on this button passes False to simProcess_.Run.
                    If _ctrl.Caption = "Run simulation" Then
                        runFlag = True
                    End If

                    worker_.RunWorkerAsync(runFlag)

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " runSimulation: ", ex)
                Finally
                    LockExcelApp(xlApp_, False)
                End Try
            End If

        End Sub

        Protected Sub RunSMESurveillanceFramework(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.RunSMESurveillanceFramework

            Try
                LockExcelApp(xlApp_, True)

                If Not pvUtilities.InEditMode(xlApp_) Then

                    ' The SME tool's result is a list of validation reports. Any error text from
                    ' them is raised and reported.
                    Dim errMsg As String = pvUtilities.ProcessInvalidList(gui_, simProcess_.RunSMESA(), 7)

                    If errMsg IsNot Nothing Then
                        Throw New Exception(errMsg)
                    End If
                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " runSATool: ", ex)
            Finally
                LockExcelApp(xlApp_, False)
            End Try

        End Sub


        Protected Sub GenerateCFInputsSME(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.GenerateCFModelInputsSME

            Try
                LockExcelApp(xlApp_, True)

                If Not pvUtilities.InEditMode(xlApp_) Then

                    Dim errMsg As String = pvUtilities.ProcessInvalidList(gui_, simProcess_.GenerateCFInputsSME(), 7)

                    If errMsg IsNot Nothing Then
                        Throw New Exception(errMsg)
                    End If
                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " generateCFInputs: ", ex)
            Finally
                LockExcelApp(xlApp_, False)
            End Try

        End Sub

        ''' <summary>
        ''' Loads the CLO assumptions first. The inputs are generated only if loading returned no
        ''' errors, because the first throw skips the second step. GenerateCFInputsCLOUS is
        ''' identical except that it passes True to GenerateCFInputsCLO.
        ''' </summary>
        Protected Sub GenerateCFInputsCLOEMEA(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.GenerateCFModelInputsCLOEMEA

            Try
                LockExcelApp(xlApp_, True)

                If Not pvUtilities.InEditMode(xlApp_) Then

                    Dim errMsg As String = pvUtilities.ProcessInvalidList(gui_, simProcess_.LoadAssumptionsCLO, 7)

                    If errMsg IsNot Nothing Then
                        Throw New Exception(errMsg)
                    End If

                    ' False here, against True in the US variant, is the only difference between
                    ' the two CLO actions.
                    errMsg = pvUtilities.ProcessInvalidList(gui_, simProcess_.GenerateCFInputsCLO(False), 7)

                    If errMsg IsNot Nothing Then
                        Throw New Exception(errMsg)
                    End If

                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " generateCFInputs: ", ex)
            Finally
                LockExcelApp(xlApp_, False)
            End Try

        End Sub

        Protected Sub GenerateCFInputsCLOUS(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.GenerateCFModelInputsCLOUS

            Try
                LockExcelApp(xlApp_, True)

                If Not pvUtilities.InEditMode(xlApp_) Then

                    Dim errMsg As String = pvUtilities.ProcessInvalidList(gui_, simProcess_.LoadAssumptionsCLO, 7)

                    If errMsg IsNot Nothing Then
                        Throw New Exception(errMsg)
                    End If

                    errMsg = pvUtilities.ProcessInvalidList(gui_, simProcess_.GenerateCFInputsCLO(True), 7)

                    If errMsg IsNot Nothing Then
                        Throw New Exception(errMsg)
                    End If

                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " generateCFInputs: ", ex)
            Finally
                LockExcelApp(xlApp_, False)
            End Try

        End Sub
        Protected Sub LoadAssumptionsSA(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.LoadAssumptionsSA

            Try
                LockExcelApp(xlApp_, True)

                If Not pvUtilities.InEditMode(xlApp_) Then

                    Dim errMsg As String = pvUtilities.ProcessInvalidList(gui_, simProcess_.LoadAssumptionsSA(), 7)

                    If errMsg IsNot Nothing Then
                        Throw New Exception(errMsg)
                    End If
                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " loadAssumptionsSA: ", ex)
            Finally
                LockExcelApp(xlApp_, False)
            End Try

        End Sub

        Protected Sub LoadAssumptionsSME(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.LoadAssumptionsSME

            Try
                LockExcelApp(xlApp_, True)

                If Not pvUtilities.InEditMode(xlApp_) Then

                    Dim errMsg As String = pvUtilities.ProcessInvalidList(gui_, simProcess_.LoadAssumptionsSME(), 7)

                    If errMsg IsNot Nothing Then
                        Throw New Exception(errMsg)
                    End If
                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString + " loadAssumptionsSME: ", ex)
            Finally
                LockExcelApp(xlApp_, False)
            End Try

        End Sub

        ''' <summary>
        ''' Unlike the other actions, this one has no edit-mode check and no Excel lock. An error
        ''' from simProcess_ is still sent to HandleException.
        ''' </summary>
        Protected Sub GenerateReport(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.GenerateReport

            Try
                ' True with an empty path, whereas batch runs pass False with an explicit .doc
                ' path.
                simProcess_.GenerateReport(True, "")
            Catch ex As Exception
                HandleException(Me.GetType.ToString + "ExportSMECharts :", ex)
            End Try

        End Sub

        ''' <summary>
        ''' Asks for an .xml path and confirms an overwrite before saving data and results through
        ''' simProcess_. Excel alerts are off for the duration and restored in the Finally.
        ''' </summary>
        Protected Overridable Sub SavePortfolio(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.SavePortfolio

            If Not pvUtilities.InEditMode(xlApp_) Then

                ' Alerts are switched off directly, not through LockExcelApp. The Finally still
                ' calls LockExcelApp(False), which also sets calculation back to automatic.
                gui_.Application.DisplayAlerts = False
                Try

                    Dim initialFileName As String
                    Dim filepath As String
                    Dim saveFile As Boolean = False

                    ' The suggested name is the deal name followed by a date stamp, with leading
                    ' spaces trimmed.
                    initialFileName = LTrim(SimPara.Instance.DealName & pvUtilities.GetDateStamp)
                    filepath = gui_.Application.GetSaveAsFilename(initialFileName, "PCM Data (*.xml),*.xml", 1, "SaveAs .xml")
                    ' Excel's GetSaveAsFilename returns False when the dialog is cancelled, which
                    ' reads as the text "false" here. In that case saveFile stays False and the
                    ' user is told the file was not saved.
                    If filepath.ToLower.Trim <> "false" Then
                        If System.IO.File.Exists(filepath) Then
                            Dim msg As String = "The file " & filepath & " already exists. Do you want to replace the existing file?."
                            ' Wrapping Excel's window handle makes the message box a child of the
                            ' Excel window.
                            Dim win As New pvUtilities.Win32WindowWrapper(New IntPtr(xlApp_.Hwnd))
                            If MessageBox.Show(win, msg, "PCM GUI", MessageBoxButtons.YesNo,
                                                     MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                                saveFile = True
                            End If
                            pvUtilities.ReleaseAnyComObject(win)
                        Else
                            saveFile = True
                        End If
                    End If

                    If saveFile Then

                        simProcess_.saveDataResultsToXML(filepath)

                    Else
                        RaiseEvent PassMessage("File Not Saved.", MessageBoxButtons.OK)
                    End If

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " savePortfolio: ", ex)
                Finally
                    gui_.Application.DisplayAlerts = True
                    LockExcelApp(xlApp_, False)
                End Try

            End If

        End Sub

        ''' <summary>
        ''' Saves as .pcm, but only after the whole workbook and the simulation summary have both
        ''' validated. Any failure shows its message plus "File Not Saved." and returns before the
        ''' file dialog opens.
        ''' </summary>
        Protected Overridable Sub SavePCMFile(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.SavePCMFile

            If Not pvUtilities.InEditMode(xlApp_) Then

                Try
                    LockExcelApp(xlApp_, True)

                    ValidateHelper()
                    Dim wrapperSimSummary As DataModel.Wrappers.WrapperBase
                    wrapperSimSummary = simProcess_.GetWrapper(DataModel.Wrappers.WrapperFactory.ExcelWrappers.OutputSimulationSummary)
                    Dim listValidationErrorReport As New List(Of pvUtilities.ValidationErrorReport)
                    ' The summary wrapper's single report is put into a list because
                    ' ProcessInvalidList takes a list.
                    listValidationErrorReport.Add(wrapperSimSummary.Validate)

                    Dim errMsg As String = pvUtilities.ProcessInvalidList(gui_, listValidationErrorReport, 7)

                    If errMsg IsNot Nothing Then
                        Throw New Exception(errMsg)
                    End If

                Catch ex As Exception

                    HandleException(Me.GetType.ToString + " Validate: ", ex)
                    RaiseEvent PassMessage("File Not Saved.", MessageBoxButtons.OK)
                    ' Return inside the Try still runs the Finally, so Excel is unlocked before
                    ' the method exits.
                    Return

                Finally
                    LockExcelApp(xlApp_, False)
                End Try

                gui_.Application.DisplayAlerts = False
                Try

                    Dim initialFileName As String
                    Dim filepath As String
                    Dim saveFile As Boolean = False

                    initialFileName = LTrim(SimPara.Instance.DealName & pvUtilities.GetDateStamp)
                    ' The .pcm file is written by the same saveDataResultsToXML call that
                    ' SavePortfolio uses.
                    filepath = gui_.Application.GetSaveAsFilename(initialFileName, "PCM Data (*.pcm),*.pcm", 1, "SaveAs .pcm")
                    If filepath.ToLower.Trim <> "false" Then
                        If System.IO.File.Exists(filepath) Then
                            Dim msg As String = "The file " & filepath & " already exists. Do you want to replace the existing file?."
                            Dim result As DialogResult = MessageBox.Show(New pvUtilities.Win32WindowWrapper(New IntPtr(xlApp_.Hwnd)), msg, "PCM GUI", MessageBoxButtons.YesNo,
                                                     MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                            If result = Windows.Forms.DialogResult.Yes Then
                                saveFile = True
                            End If
                            pvUtilities.ReleaseAnyComObject(result)
                        Else
                            saveFile = True
                        End If
                    End If

                    If saveFile Then

                        simProcess_.saveDataResultsToXML(filepath)

                    Else
                        RaiseEvent PassMessage("File Not Saved.", MessageBoxButtons.OK)
                    End If

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " savePortfolio: ", ex)
                Finally
                    gui_.Application.DisplayAlerts = True
                End Try

            End If

        End Sub

        ''' <summary>
        ''' Routes a caption to one of three things. Sheet names activate that sheet. A toggle
        ''' prefix plus "Recovery Rates", "Amortisation" or "CDO Squared" shows or hides that
        ''' region. Any other caption falls back to the front sheet.
        ''' </summary>
        Protected Overridable Sub GotoSheet(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.GotoSheet

            Dim wsh As Excel.Worksheet
            Try

                If sheetNames_.IsSheetNameForGotoButton(_ctrl.Caption) Then
                    wsh = CType(gui_.Worksheets(_ctrl.Caption), Excel.Worksheet)

                    pvUtilities.GotoSheet(wsh)

                ElseIf _ctrl.Caption = hidableRegions_(DataModel.Locations.HidableRegions.Recoveries).State & "Recovery Rates" Then
                    simProcess_.HideRegion(DataModel.Locations.HidableRegions.Recoveries, Not hidableRegions_(DataModel.Locations.HidableRegions.Recoveries).State1)
                    ' The caption is rebuilt from the toggler's Toggle value and the same label,
                    ' and the next click is matched against State again.
                    _ctrl.Caption = hidableRegions_(DataModel.Locations.HidableRegions.Recoveries).Toggle & "Recovery Rates"

                ElseIf _ctrl.Caption = hidableRegions_(DataModel.Locations.HidableRegions.Amortisation).State & "Amortisation" Then
                    simProcess_.HideRegion(DataModel.Locations.HidableRegions.Amortisation, Not hidableRegions_(DataModel.Locations.HidableRegions.Amortisation).State1)
                    _ctrl.Caption = hidableRegions_(DataModel.Locations.HidableRegions.Amortisation).Toggle & "Amortisation"

                ElseIf _ctrl.Caption = hidableRegions_(DataModel.Locations.HidableRegions.InnerCdos).State & "CDO Squared" Then
                    simProcess_.HideRegion(DataModel.Locations.HidableRegions.InnerCdos, Not hidableRegions_(DataModel.Locations.HidableRegions.InnerCdos).State1)
                    _ctrl.Caption = hidableRegions_(DataModel.Locations.HidableRegions.InnerCdos).Toggle & "CDO Squared"

                Else
                    ' The fallback for every unmatched caption.
                    wsh = CType(gui_.Worksheets(sheetNames_(SheetNames.AllSheets.FrontSheet)), Excel.Worksheet)
                    pvUtilities.GotoSheet(wsh)
                End If

            Catch ex As Exception
                HandleException(Me.GetType.ToString & " gotoSheet: ", ex)
            End Try


        End Sub

        ''' <summary>
        ''' Opens a help document from the Resources folder under baseDirectory_. Process.Start
        ''' hands the path to its associated application, and a missing file is reported through
        ''' HandleException.
        ''' </summary>
        Protected Sub HelpPCMUserguide(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.HelpPCMUserguide

            If Not pvUtilities.InEditMode(xlApp_) Then

                Try
                    System.Diagnostics.Process.Start(pvUtilities.CombinePaths(baseDirectory_, "Resources", globalData.helpPCMUserguide))

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " help: ", ex)
                End Try

            End If

        End Sub

        Protected Sub HelpCorporateCriteria(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.HelpCorporateCriteria

            If Not pvUtilities.InEditMode(xlApp_) Then

                Try
                    System.Diagnostics.Process.Start(pvUtilities.CombinePaths(baseDirectory_, "Resources", globalData.helpCorporateCriteria))

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " help: ", ex)
                End Try

            End If

        End Sub

        Protected Sub HelpStructuredFinanceCriteria(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.HelpStructuredFinanceCriteria

            If Not pvUtilities.InEditMode(xlApp_) Then

                Try
                    System.Diagnostics.Process.Start(pvUtilities.CombinePaths(baseDirectory_, "Resources", globalData.helpStructuredFinanceCriteria))

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " help: ", ex)
                End Try

            End If

        End Sub

        Protected Sub HelpSMECorporateCriteria(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.HelpSMECorporateCriteria

            If Not pvUtilities.InEditMode(xlApp_) Then

                Try
                    System.Diagnostics.Process.Start(pvUtilities.CombinePaths(baseDirectory_, "Resources", globalData.helpSMECorporateCriteria))

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " help: ", ex)
                End Try

            End If

        End Sub

        Protected Sub HelpPublicFinanceCriteria(ByVal _ctrl As Microsoft.Office.Core.CommandBarButton, ByRef _cancel As Boolean) Implements IActions.HelpPublicFinanceCriteria

            If Not pvUtilities.InEditMode(xlApp_) Then

                Try
                    ' The file name comes from globalData.helpPublicFinanceCDOCriteria, whose name
                    ' differs from this method's.
                    System.Diagnostics.Process.Start(pvUtilities.CombinePaths(baseDirectory_, "Resources", globalData.helpPublicFinanceCDOCriteria))

                Catch ex As Exception
                    HandleException(Me.GetType.ToString + " help: ", ex)
                End Try

            End If

        End Sub

#End Region

#Region "Handlers"

        ''' <summary>
        ''' Attaching and detaching must be paired, or a handler would fire twice per event. The
        ''' constructor calls this with True and Dispose with False, once each.
        ''' </summary>
        Protected Sub ManageHandlers(ByVal _addFlag As Boolean)

            If _addFlag Then
                AddHandler worker_.DoWork, AddressOf Worker__DoWork
                AddHandler worker_.RunWorkerCompleted, AddressOf SimulationFinishedHandler
            Else
                RemoveHandler worker_.DoWork, AddressOf Worker__DoWork
                RemoveHandler worker_.RunWorkerCompleted, AddressOf SimulationFinishedHandler
            End If

        End Sub

#End Region

#Region "Handlers Implementation"

        ''' <summary>
        ''' Runs on the worker thread. If dllPath_ is Nothing it does nothing at all, not even
        ''' raising SimulationStart, but RunWorkerCompleted still fires. A batch processes every
        ''' file in filenamesToLoad_. Otherwise the already loaded data is validated and run.
        ''' </summary>
        Private Sub Worker__DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

            If Not dllPath_ Is Nothing Then

                RaiseEvent SimulationStart()
                'downcast to DialogResult type from Integer type to avoid forward referencing to executing thread

                'batch loading
                If Mode.BatchRun Then

                    'See if the user wants reports generated.
                    Dim drResult As DialogResult = CType(System.Windows.Forms.Application.OpenForms(0).Invoke(Function() MessageBox.Show("Do you want to generate a report for each processed file?", "Generate Reports?", MessageBoxButtons.YesNo)), DialogResult)
                    'An output file to gather the results from each file
                    Dim resultFile As String = IO.Path.GetDirectoryName(filenamesToLoad_(0)) + "\aResults.csv"
                    ' aResults.csv goes in the first file's folder and is overwritten on each
                    ' batch, because append is False. Every processed file adds its risk measures
                    ' to it.
                    Using resultStream As New IO.StreamWriter(resultFile, False)
                        For Each pcmFile As String In filenamesToLoad_

                            ' Only the exact lower-case extensions ".xml" and ".pcm" are
                            ' processed. Other files are skipped silently.
                            If IO.Path.GetExtension(pcmFile) = ".xml" Or IO.Path.GetExtension(pcmFile) = ".pcm" Then
                                Try

                                    ' Each file replaces the loaded data. Any exception in these
                                    ' steps is caught below, so one bad file does not stop the
                                    ' batch.
                                    simProcess_.LoadDataFromXML(pcmFile)

                                    ' Throws when the file's data is invalid. The run and save for
                                    ' that file are then skipped and the error is logged.
                                    ValidateHelper()

                                    RunAndOutput(dllPath_, e.Argument)

                                    'save the file
                                    Dim savePath As String = pvUtilities.CombinePaths(IO.Path.GetDirectoryName(pcmFile), IO.Path.GetFileNameWithoutExtension(pcmFile))
                                    ' The results file is saved next to the source with a time
                                    ' stamp before the extension. Example: a source file deal.pcm
                                    ' in a folder produces deal plus the stamp plus .pcm in that
                                    ' same folder.
                                    simProcess_.saveDataResultsToXML(savePath + pvUtilities.GetDateTimeStamp + IO.Path.GetExtension(pcmFile))

                                    'Collect aggregate results in csv file
                                    resultStream.Write(simProcess_.getRiskMeasureAsCSV)

                                    ' The answer given once at the start applies to every file in
                                    ' the batch.
                                    If drResult = DialogResult.Yes Then
                                        'Save the report if the corresponding flag is set
                                        savePath = pvUtilities.CombinePaths(IO.Path.GetDirectoryName(pcmFile), IO.Path.GetFileNameWithoutExtension(pcmFile))
                                        simProcess_.GenerateReport(False, savePath + pvUtilities.GetDateTimeStamp + ".doc")

                                    End If

                                Catch ex As Exception
                                    ' In batch mode HandleException only writes to the log, so
                                    ' failures do not show a dialog for each file.
                                    HandleException(Me.GetType.ToString + ": " + pcmFile + " Worker__DoWork: ", ex)
                                End Try
                            End If

                        Next
                        resultStream.Close()
                    End Using
                Else

                    ' An exception here leaves DoWork and arrives as e.Error in
                    ' SimulationFinishedHandler, which reports it.
                    ValidateHelper()

                    'single file loading
                    RunAndOutput(dllPath_, e.Argument)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Does nothing unless the last validation left dataStatus_ valid. When valid, it clears
        ''' four output areas, runs the simulation with the progress callback, builds and publishes
        ''' the outputs, re-marks output problems and then shows the summary sheet.
        ''' </summary>
        Private Sub RunAndOutput(ByVal _dllPAth As String, ByVal _runFlag As Boolean)
            If dataStatus_ = DataStatus.valid Then
                'Clear all the outputs (This clears only the relevant outputs)
                Dim listOfOutputToBeCleared() As DataModel.Wrappers.WrapperFactory.ExcelWrappers = {DataModel.Wrappers.WrapperFactory.ExcelWrappers.OutputConvergence, DataModel.Wrappers.WrapperFactory.ExcelWrappers.OutputLossDistributions, DataModel.Wrappers.WrapperFactory.ExcelWrappers.OutputPtflStats, DataModel.Wrappers.WrapperFactory.ExcelWrappers.OutputSimulationSummary}
                For Each wrapperId As DataModel.Wrappers.WrapperFactory.ExcelWrappers In listOfOutputToBeCleared
                    simProcess_.Clear(wrapperId)
                Next

                'Run the simulation
                simProcess_.Run(_dllPAth, _runFlag, incrementProgress_)

                'Update the output classes
                simProcess_.Output()

                ' Publish comes after Output, so it has the freshly built output classes to work
                ' from.
                simProcess_.Publish()

                utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), True, PortfolioEditing.ClearColours)
                ' Colours are cleared and output problems re-marked, so highlights reflect the new
                ' results rather than the state before the run.
                pvUtilities.ProcessInvalidList(gui_, simProcess_.ValidateOutputs(), 35)

                Dim wsh As Excel.Worksheet = CType(gui_.Worksheets(sheetNames_(SheetNames.AllSheets.SimulationSummary)), Excel.Worksheet)
                pvUtilities.GotoSheet(wsh)
            End If

        End Sub

        ''' <summary>
        ''' Raised on the UI side when the worker ends. SimulationFinish fires before any error is
        ''' reported. filenamesToLoad_ is reset to Nothing, which ProcessFilesToLoad treats as
        ''' nothing to load, and batch mode ends, so the next run is a single one.
        ''' </summary>
        Protected Sub SimulationFinishedHandler(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

            filenamesToLoad_ = Nothing
            RaiseEvent SimulationFinish()

            If e.Error IsNot Nothing Then
                HandleException(Me.GetType.ToString + " SimulationFinishedHandler: ", e.Error)
            End If
            Mode.BatchRun = False

        End Sub

#End Region

#Region "Initialisations"

        ''' <summary>
        ''' Each call replaces simProcess_, so any data loaded into the previous process is no
        ''' longer reachable from here.
        ''' </summary>
        Protected Sub InitialiseSimulationProcess()

            simProcess_ = New SimulationProcess(gui_, dllPath_)

        End Sub

        ''' <summary>
        ''' Progress is not reported through the worker itself. incrementProgress_ is handed to
        ''' simProcess_.Run instead.
        ''' </summary>
        Protected Sub InitialiseBackgroundWorker()

            worker_ = New System.ComponentModel.BackgroundWorker
            worker_.WorkerReportsProgress = True
            worker_.WorkerSupportsCancellation = True

        End Sub

        ''' <summary>
        ''' All three regions start from a toggler built with "[+] " and "[-] ". The keys must match
        ''' the three toggle branches in GotoSheet.
        ''' </summary>
        Protected Sub InitialiseHidableRegions()

            hidableRegions_ = New Dictionary(Of DataModel.Locations.HidableRegions, PcmTypes.Toggler)
            With hidableRegions_
                .Add(DataModel.Locations.HidableRegions.Amortisation, New PcmTypes.Toggler("[+] ", "[-] "))
                .Add(DataModel.Locations.HidableRegions.InnerCdos, New PcmTypes.Toggler("[+] ", "[-] "))
                .Add(DataModel.Locations.HidableRegions.Recoveries, New PcmTypes.Toggler("[+] ", "[-] "))
            End With

        End Sub

#End Region

#Region "Error Handling"

        ''' <summary>
        ''' Logging happens only when a log writer was supplied. Batch runs suppress the PassMessage
        ''' event so a batch is never held up by message boxes.
        ''' </summary>
        Protected Sub HandleException(ByVal _msg As String, ByVal _ex As Exception)

            If logOut_ IsNot Nothing Then
                logOut_.WriteLine(_msg & _ex.Message)
            End If

            If Not Mode.BatchRun Then
                RaiseEvent PassMessage(_ex.Message, MessageBoxButtons.OK)
            End If

        End Sub

        ''' <summary>
        ''' A Nothing or empty list does nothing. Two or more files start a batch on the worker with
        ''' runFlag True. A single file is loaded directly on the calling thread, but only if its
        ''' name contains ".xml" or ".pcm". Errors are reported through ReportException and then
        ''' rethrown to the calling action.
        ''' </summary>
        Protected Overridable Sub ProcessFilesToLoad()


            Try
                If filenamesToLoad_ IsNot Nothing Then
                    If filenamesToLoad_.Count > 0 Then

                        'Unlock (selected range) sheets
                        utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), True, PortfolioEditing.ClearColours)

                        'sets BacthRun if there are multiple dataFiles 
                        If filenamesToLoad_.Count > 1 Then
                            ' BatchRun is set before the worker starts, so DoWork takes the batch
                            ' branch and HandleException stays silent during the batch.
                            Mode.BatchRun = True
                            worker_.RunWorkerAsync(True)
                        Else 'single portfolio is being processed

                            Dim converter As Converter(Of String, String) = AddressOf System.IO.Path.GetFileName
                            filenamesToLoad_.ConvertAll(converter)

                            ' The check is a case-insensitive Contains on the whole path, not an
                            ' extension match. Any other single file is ignored without a message.
                            If filenamesToLoad_(0).ToString.Trim.ToLower.Contains(".xml") Or filenamesToLoad_(0).ToString.Trim.ToLower.Contains(".pcm") Then
                                Mode.BatchRun = False

                                'Unlock (selected range) sheets
                                utils.PerformEdit(simProcess_, pvUtilities.ActiveSheetName(gui_), True, PortfolioEditing.ClearColours)

                                simProcess_.LoadDataFromXML(filenamesToLoad_(0).ToString)

                            End If
                        End If

                    End If
                End If

            Catch ex As Exception

                pvUtilities.ReportException(ex)
                Throw ex

            End Try

        End Sub

#End Region

#Region "Mode And GetSet"

        ''' <summary>
        ''' BatchRun on this object is read by DoWork and HandleException. It is set by
        ''' ProcessFilesToLoad and cleared by SimulationFinishedHandler.
        ''' </summary>
        Protected Property Mode() As DataModel.RunModes
            Set(ByVal _mode As DataModel.RunModes)

                runMode_ = _mode

            End Set
            Get

                Return runMode_

            End Get
        End Property

#End Region

#Region "Lock XlApp"

        ''' <summary>
        ''' Locking turns off screen updating and alerts and sets calculation to manual. Unlocking
        ''' turns them back on and always sets calculation to automatic, whatever it was before.
        ''' Calls are not counted, so one False call fully unlocks Excel even inside another locked
        ''' section. A Nothing application is ignored.
        ''' </summary>
        Public Sub LockExcelApp(ByRef _app As Excel.Application, ByVal _lock As Boolean)

            If _app IsNot Nothing Then
                With _app
                    .ScreenUpdating = Not _lock
                    .DisplayAlerts = Not _lock
                    If _lock Then
                        .Calculation = Excel.XlCalculation.xlCalculationManual
                    Else
                        .Calculation = Excel.XlCalculation.xlCalculationAutomatic
                    End If
                End With
            End If

        End Sub

#End Region

#Region "Fields"

        Protected disposed_ As Boolean
        Protected WithEvents xlApp_ As Excel.Application
        Protected WithEvents gui_ As Excel.Workbook
        Protected hidableRegions_ As Dictionary(Of DataModel.Locations.HidableRegions, PcmTypes.Toggler)
        Protected sheetNames_ As SheetNames
        ''' <summary>
        ''' Set by LoadPortfolio, read by ProcessFilesToLoad and, in batch mode, by DoWork. It is
        ''' reset to Nothing when the worker completes.
        ''' </summary>
        Protected filenamesToLoad_ As List(Of String)

        Protected baseDirectory_ As String
        Protected dllPath_ As String

        Protected simProcess_ As SimulationProcess
        Protected logOut_ As IO.StreamWriter
        ''' <summary>
        ''' Created in InitialiseBackgroundWorker. Its DoWork and RunWorkerCompleted handlers are
        ''' attached through ManageHandlers rather than Handles clauses.
        ''' </summary>
        Protected WithEvents worker_ As System.ComponentModel.BackgroundWorker
        Protected incrementProgress_ As globalData.ProgressReportingCallBack
        Protected runMode_ As DataModel.RunModes
        ''' <summary>
        ''' Set only by ValidateSimParaLoadingFlags and ValidateHelper. RunAndOutput runs the
        ''' simulation only when this is valid.
        ''' </summary>
        Protected dataStatus_ As DataStatus

        ''' <summary>
        ''' Reports whose bad cells TraceNextError has yet to visit. ValidateHelper fills this list
        ''' afresh on each run.
        ''' </summary>
        Protected listValidationErrorReportRight As New List(Of pvUtilities.ValidationErrorReport)
        ''' <summary>
        ''' Cells already visited, most recent first, which TraceLastError walks back through.
        ''' </summary>
        Protected listValidationErrorReportLeft As New List(Of pvUtilities.ValidationErrorReport)

#End Region

#Region "User Events"
        ' Declares event  so users of your component can use WithEvents and handle the events.
        Public Event SimulationStart As IActions.SimulationStartEventHandler Implements IActions.SimulationStart
        Public Event SimulationFinish As IActions.SimulationFinishEventHandler Implements IActions.SimulationFinish
        ''' <summary>
        ''' Carries the text and button set to show. HandleException raises it except during batch
        ''' runs, and the save methods raise it for "File Not Saved.".
        ''' </summary>
        Public Event PassMessage As IActions.PassMessageEventHandler Implements IActions.PassMessage
        Public Event UpdateToolBar As IActions.UpdateToolBarEventHandler Implements IActions.UpdateToolBar
#End Region

    End Class


End Namespace
