' Wraps an already running Excel application so it can host one model workbook. The constructor
' opens the standard workbook read-only, disables a set of Excel commands and keys, and prunes the
' worksheets for asset types that were not selected. It then builds a StandardActions object and a
' toolbar for the remaining asset types, and connects handlers last. Excel events show or hide
' that toolbar, block saving and hide Excel while a simulation runs. Dispose tears everything down
' in a fixed order: actions, toolbar buttons, toolbar, log, workbook, handlers, COM reference and
' the SimPara and ValidationData singletons.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports System.Reflection
Imports System.IO
Imports System.Linq
Imports System.Dynamic
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.processes
Imports VBAdaptor.Processes.Input
Imports VBAdaptor.DataModel
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.Processes.Output
Imports Microsoft.Office.Core


Partial Public Class pvApp
    Implements IDisposable

#Region "Constants"
    ''' <summary>
    ''' Set once by the constructor; both resource folders below are derived from it.
    ''' </summary>
    Private ReadOnly m_baseDirectory As String
    Private ReadOnly m_dllPath As String

    ''' <summary>
    ''' Built by CombinePaths as base directory + "Resources" + "Excel"; InitialiseWkbks looks for
    ''' the model workbook here.
    ''' </summary>
    Private ReadOnly m_frontSheetPath As String
    Private ReadOnly m_staticDataPath As String

    Private Const m_standardModelName As String = "FrontSheet.xls"
    Private Const m_LssModelName As String = "LSS_spread_NEW.xls"
    Private Const m_VEModelName As String = "DemoVE_NEW.xls"

    Private Const m_pvInStandardName As String = "Input_Standard.xls"
    Private Const m_pvInCorporateName As String = "Input_Corporate.xls"
    Private Const m_pvInAbsName As String = "Input_ABS.xls"
    Private Const m_pvInDataView As String = "Data_4_0_30yr_View.xls"
    Private Const m_pvOutName As String = "Output.xls"
    Private Const m_ID As Integer = 1
#End Region

#Region "Events"
    ''' <summary>
    ''' PassMessage carries error text and messages forwarded from handlers; SimulationStartEvent is
    ''' always raised with an empty deal name.
    ''' </summary>
    Public Event PassMessage(_message As String, _buttons As MessageBoxButtons)
    Public Event SimulationStartEvent(_dealName As String)
    Public Event SimulationEndEvent()
#End Region

#Region "Member Variables"

    ''' <summary>
    ''' Declared WithEvents so the Excel application and workbook events can reach the private
    ''' handlers below.
    ''' </summary>
    Private WithEvents m_xlApp As Microsoft.Office.Interop.Excel.Application
    Private WithEvents m_wkbk As Microsoft.Office.Interop.Excel.Workbook
    ''' <summary>
    ''' Set by xlClosing so that Dispose does not close a workbook the user has already closed.
    ''' </summary>
    Private m_closedByUser As Boolean

    ''' <summary>
    ''' Also copied into SimPara.Instance.ModelChoice during construction.
    ''' </summary>
    Private m_modelChoice As pvModels
    ' A top-level class for running model simualations.
    Private m_toolbarActions As Processes.IActions

    ' A toolbar within excel corresponding to this object
    Private m_pvBar As CommandBar

    ' The buttons on toolbar
    Private currentButtons_ As Microsoft.VisualBasic.Collection

    'The assetTypes that have currently been selected
    Private currentAssetTypes_ As Generic.List(Of DataModel.AssetTypes)
    ''' <summary>
    ''' Keyed by ButtonTypes and filled by InitialiseButtons; ManageToolbarButtons registers or
    ''' unregisters every value against currentButtons_.
    ''' </summary>
    Private allButtons_ As Generic.Dictionary(Of ButtonTypes, MenuBarHelperBase)

    ''' <summary>
    ''' Supplies the go-to sheet names that IncludeGotoAssetTypes compares against.
    ''' </summary>
    Private sheetNames_ As SheetNames


    ' Any cleanup
    Private m_disposed As Boolean

    'Logging
    Private m_logout As StreamWriter

#End Region

#Region "Public Functions To Refactor"
    ''' <summary>
    ''' Always throws, so an instance can only be made from an open Excel application.
    ''' </summary>
    Public Sub New()
        Throw New Exception("Must construct with opened excel app")
    End Sub
    Public Sub New(_modelChoice As pvModels, _
              ByRef _xlApp As Microsoft.Office.Interop.Excel.Application, _
              _baseDirectory As String, _
              _dllPath As String, _
              _incrementProgress As globalData.ProgressReportingCallBack)
        ' Any failure below ends in the Catch, which restores alerts, disposes this object and
        ' rethrows. A half-built instance is never returned.
        Try

            m_modelChoice = _modelChoice
            m_xlApp = _xlApp


            m_baseDirectory = _baseDirectory
            m_dllPath = _dllPath
            sheetNames_ = New SheetNames()

            ' The static data path is a subfolder of the front sheet path, so it must be computed
            ' after it.
            m_frontSheetPath = CombinePaths(m_baseDirectory, "Resources", "Excel")
            m_staticDataPath = CombinePaths(m_frontSheetPath, "GallemexPCM")
            currentButtons_ = New Microsoft.VisualBasic.Collection
            allButtons_ = New Generic.Dictionary(Of ButtonTypes, MenuBarHelperBase)
            m_disposed = False
            currentAssetTypes_ = New Generic.List(Of DataModel.AssetTypes)
            'Logging. Look for special environment variable
            Dim _logName As String = Environment.GetEnvironmentVariable(globalData.logOverrideEVar)
            ' An unset variable returns Nothing, which VB string comparison treats as equal to "",
            ' so no log is opened. When set, the file is opened in append mode.
            If _logName <> "" Then
                m_logout = New StreamWriter(_logName, True)
            End If

            ' Stored in the singleton before any actions are created; Dispose later calls Destruct
            ' on it.
            SimPara.Instance.ModelChoice = m_modelChoice

            'Disable some unwanted toolbar buttons.
            For Each _ctrl As CommandBarControl In m_xlApp.CommandBars.FindControls(Id:=809)
                ' Disables every matching control on every command bar. xlClosing re-enables the
                ' same four IDs when the workbook closes.
                _ctrl.Enabled = False
            Next
            For Each _ctrl As CommandBarControl In m_xlApp.CommandBars.FindControls(Id:=22)
                _ctrl.Enabled = False
            Next
            For Each _ctrl As CommandBarControl In m_xlApp.CommandBars.FindControls(Id:=755)
                _ctrl.Enabled = False
            Next
            'paste
            For Each _ctrl As CommandBarControl In m_xlApp.CommandBars.FindControls(Id:=30045)
                _ctrl.Enabled = False
            Next

            'disable carriage return
            With m_xlApp
                ' Assigning an empty procedure to a key disables it in Excel for the whole
                ' application session.
                .OnKey("{RETURN}", "")
                'disable ctrl+v
                .OnKey("^v", "")
                'disable shift+insert ( same as paste but not affected by above enable commandbars statement"
                .OnKey("+{INSERT}", "")
            End With


            ' Starts with every AssetTypes value. The Standard branch removes the unselected ones,
            ' and the resulting list drives createToolbar.
            Dim _assetTypes As Generic.List(Of DataModel.AssetTypes) = New List(Of AssetTypes)
            For Each _itm In [Enum].GetValues(GetType(DataModel.AssetTypes))
                Dim _assetType As DataModel.AssetTypes = CType(_itm, DataModel.AssetTypes)
                _assetTypes.Add(_assetType)
            Next


            ' Only Standard and PF are accepted; both need InitialiseWkbks first, because it sets
            ' m_wkbk, which every sheet deletion uses.
            Select Case m_modelChoice
                Case pvModels.Standard
                    InitialiseWkbks()

                    ' Alerts are off so that Excel does not ask for confirmation on each sheet
                    ' deletion. They are turned back on after pruning, or in the Catch on failure.
                    m_xlApp.DisplayAlerts = False

                    Dim _assetSelector = New AssetTypeSelect()
                    ' The dialog writes the Select* flags on SimPara.Instance that the checks
                    ' below read.
                    Dim _dialogResult As DialogResult = _assetSelector.ShowDialog()

                    ' The marker message "Form_Close" lets the Catch treat a cancelled dialog as a
                    ' quiet exit with no report or message box.
                    If _dialogResult = Windows.Forms.DialogResult.Cancel Then
                        Throw New Exception("Form_Close")
                    End If

                    ' When SME is selected, the sheets stay only if SetAndValidatePathResiEMEA
                    ' succeeds. Otherwise the inner exception carries the text shown to the user.
                    If SimPara.Instance.SelectSMECorp = False Then
                        _assetTypes.Remove(AssetTypes.SME)
                        'Remove Small and Medium Sized Corporates worksheets

                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "Corporate SME Portfolio")
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "SME Portfolio Generator")
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "Criteria_SME")
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "SME Ptfl Mapping")
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "Corp SME Stats")
                    Else
                        If Not SetAndValidatePathResiEMEA() Then Throw New Exception("ResiEMEA Not Found", New Exception("A valid path to the ResiGlobal Model is required to open the Small and Medium Sized Corporates Module." & Environment.NewLine & Environment.NewLine & _
                               "Error: Invalid path to ResiGlobal Model. The subfolder \ResiGlobal\Model\engine could not be found. Please install the latest Gallemex ResiGlobal from www.modelvendor.example"))
                    End If
                    ' Corporate Parameters is shared, so it goes only when both SME and large
                    ' corporates are unselected.
                    If (SimPara.Instance.SelectSMECorp = False And SimPara.Instance.SelectLCorp = False) Then
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "Corporate Parameters")

                    End If
                    If SimPara.Instance.SelectABS = False Then
                        _assetTypes.Remove(AssetTypes.Abs)
                        'Remove Abs worksheets
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "ABS Portfolio")
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "ABS Parameters")
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "ABS Stats")


                    End If
                    If SimPara.Instance.SelectLCorp = False Then
                        _assetTypes.Remove(AssetTypes.Corporate)

                        'Remove firms worksheets
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "Corporate Portfolio")
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "Corp Stats")


                    End If
                    If SimPara.Instance.SelectPF = False Then
                        _assetTypes.Remove(AssetTypes.PF)
                        'Remove PF worksheets
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "PF Portfolio")
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "PF Parameters")
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "PF Stats")


                    End If

                    ' Portfolio Stats is removed only when exactly two asset types remain after
                    ' the removals above.
                    If _assetTypes.Count = 2 Then
                        'Remove Portfolio Stats worksheets
                        pvUtilities.DeleteExcelWkSheet(m_wkbk, "Portfolio Stats")
                    End If
                    'Strip out unwanted sheets.
                    m_xlApp.DisplayAlerts = True

                    ' Created after pruning so the actions see the final workbook; m_logout is
                    ' passed as is and may be Nothing.
                    m_toolbarActions = New StandardActions(m_xlApp, m_wkbk, m_baseDirectory, m_dllPath, m_logout, _incrementProgress)


                ' PF shows no selection dialog and deletes a fixed sheet list; _assetTypes keeps
                ' every value for the toolbar.
                Case pvModels.PF
                    InitialiseWkbks()
                    m_xlApp.DisplayAlerts = False
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "ABS Portfolio")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "ABS Parameters")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "Corporate SME Portfolio")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "SME Portfolio Generator")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "Criteria_RR")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "Criteria_SME")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "PF Portfolio")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "PF Parameters")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "SME Ptfl Mapping")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "Corp SME Stats")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "PF Stats")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "ABS Stats")
                    pvUtilities.DeleteExcelWkSheet(m_wkbk, "Structural Analysis")


                    m_xlApp.DisplayAlerts = True

                    m_toolbarActions = New StandardActions(m_xlApp, m_wkbk, m_baseDirectory, m_dllPath, m_logout, _incrementProgress)

                ' Reaches the Catch, which reports the error, disposes and rethrows.
                Case Else
                    Throw New Exception("Not valid model choice")

            End Select

            ' createToolbar returns False when the workbook or the application is Nothing; it
            ' throws on other failures.
            If Not createToolbar(_assetTypes) Then
                Throw New Exception("Cannot create toolbar")
            End If

            ' Handlers are connected only after every other step has succeeded; Dispose
            ' disconnects them with ManageHandlers(False).
            ManageHandlers(True)

        Catch _ex As Exception

            ' The exception may have been raised while alerts were off, so they are restored
            ' before anything else.
            If m_xlApp IsNot Nothing Then
                m_xlApp.DisplayAlerts = True
            End If

            ' A cancelled dialog is disposed and rethrown without ReportException or PassMessage.
            If _ex.Message = "Form_Close" Then
                Dispose()
                Throw _ex
            End If

            pvUtilities.ReportException(_ex)
            RaiseEvent PassMessage(_ex.ToString, MessageBoxButtons.OK)
            Dispose()
            Throw _ex
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing if construction never created the actions object.
    ''' </summary>
    Public Sub InitialiseSimulation()

        If m_toolbarActions IsNot Nothing Then
            m_toolbarActions.InitialiseSimulation()
        End If


    End Sub
    'If the puser presses the Saveas button (ctr+shift+s) then disable it
    Private Sub Workbook_BeforeSaveHandler(ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean)

        ' The BeforeSave handler always cancels the save through the ByRef Cancel flag, after
        ' telling the user where to save instead.
        RaiseEvent PassMessage("Saving is Disabled. Goto Utilities SaveXML to save the data.", MessageBoxButtons.OK)


        Cancel = True

        If SaveAsUI = True Then
            SaveAsUI = False
        End If

    End Sub


#End Region

#Region "Public Functions"


    ''' <summary>
    ''' The ordered teardown runs only when _disposing is True and Excel is present. Handler
    ''' disconnection and COM release are attempted on every first call. The singleton Destruct
    ''' calls run on every call, repeated ones included.
    ''' </summary>
    Protected Overridable Sub Dispose(_disposing As Boolean)
        If Not m_disposed Then
            If _disposing Then
                If m_xlApp IsNot Nothing Then
                    If m_toolbarActions IsNot Nothing Then
                        m_toolbarActions.Dispose()
                    End If
                    If m_pvBar IsNot Nothing Then
                        ' Buttons are unregistered while the bar still exists, then the bar is
                        ' deleted and the reference cleared.
                        ManageToolbarButtons(False)
                        m_pvBar.Delete()
                        m_pvBar = Nothing

                    End If
                    If m_logout IsNot Nothing Then
                        m_logout.Close()
                    End If
                    ' Close the file which is opened in readonly mode
                    If m_closedByUser = False And m_wkbk IsNot Nothing Then
                        ' The workbook was opened read-only, so closing it here needs no save
                        ' decision.
                        m_wkbk.Close()
                    End If

                End If
            End If
            ' Errors from disconnecting handlers or releasing the COM object are swallowed so that
            ' disposal always completes.
            Try

                ManageHandlers(False)

                pvUtilities.ReleaseAnyComObject(m_wkbk)

            Catch ex As Exception

            End Try

        End If
        globalData.ValidationData.Instance.Destruct()
        SimPara.Instance.Destruct()
        m_disposed = True
    End Sub
    ''' <summary>
    ''' Calls Dispose(True) and suppresses finalization, as the IDisposable pattern requires.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region


#Region "Private Functions"
    ''' <summary>
    ''' Opens the model workbook read-only and stamps the version number, version date and today's
    ''' evaluation date into named locations. On failure it reports, closes the workbook without
    ''' saving and rethrows to the constructor.
    ''' </summary>
    Private Sub InitialiseWkbks()
        Try
            ' A missing file throws at once, so m_wkbk is assigned only when the file exists.
            Dim _standardModelWkbkPath As String = CombinePaths(m_frontSheetPath, "GallemexPCMStandard.xls")
            If My.Computer.FileSystem.FileExists(_standardModelWkbkPath) Then
                m_wkbk = m_xlApp.Workbooks.Open(_standardModelWkbkPath, ReadOnly:=True)
            Else
                Throw New Exception("File not found " & _standardModelWkbkPath)
            End If

            Dim _locn As New Locations.ExcelLocation(m_wkbk, "versionNumber")
            _locn.Range.Value() = globalData.versionNumberString
            _locn = New Locations.ExcelLocation(m_wkbk, "versionDate")
            _locn.Range.Value() = globalData.versionDateString

            _locn = New Locations.ExcelLocation(m_wkbk, "SimParamEvaluationDate")
            ' The evaluation date goes one column to the right of the named cell, not into the
            ' cell itself.
            _locn.Range.Offset(0, 1).Value() = Today

        Catch ex As Exception
            ' False means the workbook is closed without saving changes.
            Dim _closeSavedChanges As Boolean = False
            pvUtilities.ReportException(ex)
            RaiseEvent PassMessage(ex.ToString, MessageBoxButtons.OK)
            pvUtilities.CloseWkbk(_closeSavedChanges, m_wkbk)
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds the toolbar named after the workbook. An existing bar is torn down using the
    ''' previously recorded asset types, then a temporary bar is added at the top with buttons for
    ''' _assetTypes. Returns True only when the new bar is shown.
    ''' </summary>
    Private Function createToolbar(_assetTypes As List(Of DataModel.AssetTypes), Optional _hidableRegions As Generic.Dictionary(Of HidableRegions, Toggler) = Nothing) As Boolean
        Dim _status As Boolean = False

        If m_wkbk IsNot Nothing And m_xlApp IsNot Nothing Then

            Dim _pvBars As CommandBars = m_xlApp.CommandBars
            Try
                ' The CommandBars indexer throws ArgumentException when no bar has that name; the
                ' Catch treats this as "no existing bar".
                m_pvBar = _pvBars(m_wkbk.Name)
            Catch argExc As ArgumentException
                ' oK
            Catch ex As Exception

                ReportException(ex)
                Throw ex
            End Try
            If m_pvBar IsNot Nothing Then
                ' Buttons are rebuilt from the asset types recorded last time so that the
                ' unregistration matches what was registered before.
                InitialiseButtons(currentAssetTypes_, _hidableRegions)
                ManageToolbarButtons(False)
                m_pvBar.Delete()
                m_pvBar = Nothing
            End If
            Try
                ' Create a toolbar and add the model results button.
                m_pvBar = _pvBars.Add(m_wkbk.Name, MsoBarPosition.msoBarTop, Menubar:=False, Temporary:=True)
                ' The buttons must be initialised before they are registered; registration
                ' iterates allButtons_.
                InitialiseButtons(_assetTypes, _hidableRegions)
                ManageToolbarButtons(True)
                ' Recorded so the next call to createToolbar can tear down this exact set of
                ' buttons.
                currentAssetTypes_ = _assetTypes
                m_pvBar.Visible = True
                _status = True

            Catch ex As Exception

                ReportException(ex)
                Throw ex
            End Try

        End If

        Return _status
    End Function


    ''' <summary>
    ''' Returns True only for the ABS, corporate and SME portfolio go-to sheets whose asset type is
    ''' in the list. For example, the ABS portfolio sheet with a list lacking Abs gives False. Any
    ''' other sheet name gives False.
    ''' </summary>
    Private Function IncludeGotoAssetTypes(_sheetName As String, _assetTypes As List(Of DataModel.AssetTypes)) As Boolean
        Dim _include As Boolean = False
        Select Case _sheetName
            Case sheetNames_.SheetNameForGotoButton(SheetNames.AllSheets.AbsPortfolio)
                _include = _assetTypes.Contains(AssetTypes.Abs)
            Case sheetNames_.SheetNameForGotoButton(SheetNames.AllSheets.CorpPortfolio)
                _include = _assetTypes.Contains(AssetTypes.Corporate)
            Case sheetNames_.SheetNameForGotoButton(SheetNames.AllSheets.SMEPortfolio)
                _include = _assetTypes.Contains(AssetTypes.SME)
        End Select
        Return _include
    End Function


    ''' <summary>
    ''' True registers every helper button into currentButtons_ and False unregisters them; errors
    ''' are reported and rethrown.
    ''' </summary>
    Private Sub ManageToolbarButtons(_connectFlag As Boolean)
        Try
            For Each _helperButton As MenuBarHelperBase In allButtons_.Values
                If _connectFlag Then
                    _helperButton.Register(currentButtons_)
                Else
                    _helperButton.UnRegister(currentButtons_)
                End If

            Next
        Catch _ex As Exception
            ReportException(_ex)
            Throw _ex
        End Try

    End Sub
#End Region

#Region "event handlers"

    ''' <summary>
    ''' Marking the workbook Saved lets it close without a save prompt. The flag stops Dispose from
    ''' closing it again, and the four control IDs disabled in the constructor are re-enabled.
    ''' </summary>
    Private Sub xlClosing(ByRef _cancel As Boolean)
        m_wkbk.Saved = True

        m_closedByUser = True

        For Each _ctrl As CommandBarControl In m_xlApp.CommandBars.FindControls(Id:=809)
            _ctrl.Enabled = True
        Next
        For Each _ctrl As CommandBarControl In m_xlApp.CommandBars.FindControls(Id:=22)
            _ctrl.Enabled = True
        Next
        For Each _ctrl As CommandBarControl In m_xlApp.CommandBars.FindControls(Id:=755)
            _ctrl.Enabled = True
        Next
        For Each _ctrl As CommandBarControl In m_xlApp.CommandBars.FindControls(Id:=30045)
            _ctrl.Enabled = True
        Next

    End Sub

    ''' <summary>
    ''' Hides the toolbar while another workbook is active; workbookActivate shows it again. Both
    ''' throw once this object is disposed.
    ''' </summary>
    Private Sub workbookDeactivate(_wn As Excel.Window)
        If m_disposed Then
            Throw New ObjectDisposedException(Me.GetType.ToString, " object has been disposed.")
        Else
            If m_pvBar IsNot Nothing Then
                m_pvBar.Visible = False
            End If
        End If
    End Sub
    Private Sub workbookActivate(_wn As Excel.Window)
        If m_disposed Then
            Throw New ObjectDisposedException(Me.GetType.ToString, " object has been disposed.")
        Else
            If m_pvBar IsNot Nothing Then
                m_pvBar.Visible = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Excel is hidden for the duration of a run and shown again by simulationFinish, which raises
    ''' SimulationEndEvent.
    ''' </summary>
    Private Sub simulationStart()
        If m_disposed Then
            Throw New ObjectDisposedException(Me.GetType.ToString, " object has been disposed.")
        Else
            If m_xlApp IsNot Nothing Then
                m_xlApp.Visible = False
            End If

            RaiseEvent SimulationStartEvent("")

        End If
    End Sub
    Private Sub simulationFinish()
        If m_disposed Then
            Throw New ObjectDisposedException(Me.GetType.ToString, " object has been disposed.")
        Else
            If m_xlApp IsNot Nothing Then
                m_xlApp.Visible = True
            End If
            RaiseEvent SimulationEndEvent()

        End If
    End Sub

    ''' <summary>
    ''' Re-raises messages from other objects through this object's PassMessage event.
    ''' </summary>
    Private Sub PassMessageHandler(_message As String, _buttons As MessageBoxButtons)
        RaiseEvent PassMessage(_message, _buttons)
    End Sub


    ''' <summary>
    ''' The Boolean result of createToolbar is ignored here; failures still surface as exceptions.
    ''' </summary>
    Private Sub UpdateToolbar(_assetTypes As List(Of DataModel.AssetTypes), _hidableRegions As Generic.Dictionary(Of HidableRegions, Toggler))
        createToolbar(_assetTypes, _hidableRegions)
    End Sub
#End Region


End Class
