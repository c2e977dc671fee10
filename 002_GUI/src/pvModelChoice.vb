' Runs a Windows Forms window that lets the user pick a model, starts a hidden Excel instance, and
' builds a pvApp for the chosen model, then shows its simulation progress. The constructor fills
' the model map and the control map. Load then fills the combo box from that map, and each
' selection sets m_modelChoice, which the Go click passes to a new pvApp together with
' IncrementProgress as a callback. pvApp's start and end events change which buttons are enabled
' and drive the progress bar through ProgressBarWrapper. Cancel sets a flag that IncrementProgress
' reports back as False. Button state is always changed in two steps: enableControls stores the
' wanted set, then UpdateControls applies it.
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports VBAdaptor
Imports VBAdaptor.pvUtilities
Imports VBAdaptor.globalData
Imports Microsoft.Office.Interop.Excel
Public Class pvModelChoice
    ''' <summary>
    ''' Keys for looking up the buttons and the combo box in controlMap_, so an enable set can be
    ''' passed as a short array.
    ''' </summary>
    Enum MyControls
        Go
        Cancel
        Reset
        Choose
    End Enum
    Dim m_modelChoice As PcmTypes.pvModels
    Private WithEvents m_xlApp As Microsoft.Office.Interop.Excel.Application
    Private WithEvents m_pvApp As pvApp
    ''' <summary>
    ''' Maps each model to its display text, sorted by enum key; only STANDARD is added, so the
    ''' combo box gets one entry.
    ''' </summary>
    Private m_modelChoiceMap As New SortedDictionary(Of PcmTypes.pvModels, String)
    Private ReadOnly m_baseDir As String
    Private dealName_ As String
    Private m_initialised As Boolean
    Private runCancelled_ As Boolean
    Private pBarWrapper_ As ProgressBarWrapper
    Private controlMap_ As Dictionary(Of MyControls, Control)
    ''' <summary>
    ''' The controls that UpdateControls leaves enabled; enableControls replaces the whole list.
    ''' </summary>
    Private controlsToEnable_ As List(Of MyControls)
    Sub New()
        InitializeComponent()
        m_baseDir = rootXlFolder
        m_modelChoiceMap.Add(PcmTypes.pvModels.STANDARD, "Standard PCM")
        runCancelled_ = False
        dealName_ = ""
        ' Excel starts hidden and is made visible only after a simulation has been initialised.
        m_xlApp = New Microsoft.Office.Interop.Excel.Application
        m_xlApp.Visible = False
        controlMap_ = New Dictionary(Of MyControls, Control)
        With controlMap_
            .Add(MyControls.Cancel, cancelRun)
            .Add(MyControls.Choose, modelChoice1)
            .Add(MyControls.Go, initialiseModel)
            .Add(MyControls.Reset, resetModel)
        End With
        ' At start only Go and Choose are enabled; UpdateControls disables everything else.
        enableControls({MyControls.Go, MyControls.Choose})
        UpdateControls()
        m_initialised = False
        versionNumber.Text = "v" + versionNumberString
        pBarWrapper_ = New ProgressBarWrapper
        ' If CheckModelVersion returns True for this build's version string, the user gets a
        ' warning, but the form still opens.
        If CheckModelVersion(versionNumberString, "1662") Then
            ShowMessage("Warning: This Version of PCM is does not match the version required in Rating Cart.", MessageBoxButtons.OK)
        End If
    End Sub
    Private Sub pvModelChoice_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim i As Integer = 0
        ' Values come out in key order, so the combo index i matches the i-th map entry.
        For Each s In m_modelChoiceMap.Values
            modelChoice1.Items.Insert(i, s)
            i += 1
        Next
        ' Setting the index raises SelectedIndexChanged, which sets m_modelChoice before Go can be
        ' clicked.
        modelChoice1.SelectedIndex = 0
    End Sub

    Private Sub modelChoice1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles modelChoice1.SelectedIndexChanged
        Try
            Dim model_ As New KeyValuePair(Of PcmTypes.pvModels, String)
            If Not modelChoice1 Is Nothing Then
                ' The map is searched by display text because the combo box holds only strings;
                ' text with no map entry throws and is reported, so m_modelChoice keeps its old
                ' value.
                If m_modelChoiceMap.ContainsValue(modelChoice1.SelectedItem.ToString) Then
                    For Each m_ In m_modelChoiceMap
                        If m_.Value = modelChoice1.SelectedItem.ToString Then
                            model_ = m_ : Exit For
                        End If
                    Next
                Else
                    Throw New Exception("model choices not consistent with pvTypes.pvModels")
                End If
                m_modelChoice = model_.Key
                initialiseModel.Focus()
            End If
        Catch ex As Exception
            ReportException(ex)
        End Try
    End Sub

    Private Sub UpdateProgressBar()
        ' When called off the UI thread, Invoke runs this same method again on the UI thread
        ' before any control is touched.
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf UpdateProgressBar))
        Else
            ' A value of zero percent marks a fresh or reset bar, so the form is brought to the
            ' front.
            If pBarWrapper_.PercentComplete = 0 Then
                Activate()
            End If
            progBar.Value = pBarWrapper_.PercentComplete
            progBarText.Text = pBarWrapper_.Label
            progBar.Visible = pBarWrapper_.Visible
            progBarText.Visible = pBarWrapper_.Visible
        End If
    End Sub

    Private Sub UpdateControls()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf UpdateControls))
        Else
            ' Every direct child control is disabled first, then the stored set is enabled again;
            ' the progress text and version label stay enabled so they remain readable.
            For Each c As Control In Me.Controls
                c.Enabled = False
            Next
            For Each _c As MyControls In controlsToEnable_
                controlMap_(_c).Enabled = True
            Next
            progBarText.Enabled = True
            versionNumber.Enabled = True
        End If
    End Sub

    Private Sub SimulationStart(ByVal _dealName As String) Handles m_pvApp.SimulationStartEvent
        ' An empty name leaves dealName_ with its previous prefix, which starts as "".
        If _dealName <> "" Then dealName_ = _dealName + ": "
        runCancelled_ = False
        enableControls({MyControls.Cancel})
        UpdateControls()
        With pBarWrapper_
            .Reset()
            .SetLabel(dealName_ + "Initialising...")
            .Unhide()
        End With
        UpdateProgressBar()
    End Sub

    ''' <summary>
    ''' Callback handed to pvApp: it returns False once a cancel has been confirmed and True
    ''' otherwise. For example, pct 50 gives the label "Simulating [ 50% ]", and any pct of 99 or
    ''' more switches the label to the statistics text.
    ''' </summary>
    Private Function IncrementProgress(ByVal pct As Integer) As Boolean
        If Not runCancelled_ Then
            With pBarWrapper_
                If pct >= 99 Then
                    .SetLabel(dealName_ + "Calculating statistics...")
                Else
                    .SetLabel(dealName_ + "Simulating [ " + pct.ToString + "% ]")
                End If
                .UpdateProgress(pct)
            End With
            UpdateProgressBar()
            IncrementProgress = True
        Else
            IncrementProgress = False
        End If
    End Function


    Private Sub SimulationEnd() Handles m_pvApp.SimulationEndEvent
        ' After a run only Reset is enabled, so the user must reset before choosing a model and
        ' pressing Go again.
        enableControls({MyControls.Reset})
        UpdateControls()
        pBarWrapper_.Reset()
        UpdateProgressBar()
        runCancelled_ = False
    End Sub

    Private Sub initialiseModel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles initialiseModel.Click
        Try
            ' The empty set disables every button while Excel and pvApp are being set up.
            enableControls({})
            UpdateControls()
            pBarWrapper_.Reset()
            UpdateProgressBar()
            Dim allInOneDebugDir As String = m_baseDir
            Dim allInOneDebugDir64 = CombinePaths({m_baseDir, "..", "..", "..", "Debug"})
            Dim allInOneReleaseDir64 = CombinePaths({m_baseDir, "..", "..", "..", "Release"})
            ' The model files are read from the base folder itself.
            Dim modelFileDir = allInOneDebugDir
            m_initialised = False
            If Not m_xlApp Is Nothing Then
                m_xlApp.Visible = False
                Select Case m_modelChoice
                    Case PcmTypes.pvModels.STANDARD, PcmTypes.pvModels.PF
                        ' Any earlier pvApp is disposed before the field is given a new one.
                        If Not m_pvApp Is Nothing Then m_pvApp.Dispose()
                        m_pvApp = New pvApp(m_modelChoice, m_xlApp, m_baseDir, modelFileDir, AddressOf IncrementProgress)
                    Case Else
                        ShowMessage("Not implemented", MessageBoxButtons.OKCancel)
                End Select
                If Not m_pvApp Is Nothing Then
                    ' Messages from pvApp are routed to this form's ShowMessage wrapper.
                    AddHandler m_pvApp.PassMessage, AddressOf ShowMessage
                    m_pvApp.InitialiseSimulation()
                    m_xlApp.Visible = True
                End If
                enableControls({MyControls.Reset})
                UpdateControls()
                m_initialised = True
            Else
                Throw New Exception("Lost Excel Application")
            End If
        Catch ex As Exception
            ' New MyControls(0) {} is a one-element array whose only value is Go, so after a
            ' failure only Go is enabled.
            enableControls(New MyControls(0) {})
            UpdateControls()
            ReportException(ex)
            ' This message shows only the inner exception's text, while "Form_Close" is reported
            ' but shows no message box.
            If ex.Message = "ResiEMEA Not Found" Then
                ShowMessage(ex.InnerException.Message, MessageBoxButtons.OK)
            ElseIf ex.Message <> "Form_Close" Then
                ShowMessage(ex.ToString, MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub pvModelChoice_shutdown(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' m_initialised becomes True only after the handler has been added, so it guards the
        ' removal.
        If m_initialised Then
            RemoveHandler m_pvApp.PassMessage, AddressOf ShowMessage
        End If
        If Not m_pvApp Is Nothing Then
            m_pvApp.Dispose()
        End If
        ' Excel is quit only when no workbooks are open; the COM reference is released in either
        ' case.
        If Not m_xlApp Is Nothing AndAlso m_xlApp.Workbooks.Count = 0 Then m_xlApp.Quit()
        ReleaseAnyComObject(m_xlApp)
        m_initialised = False

    End Sub

    Private Sub resetModel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles resetModel.Click
        ' Reset disposes the pvApp but keeps the Excel instance for the next Go.
        If Not m_pvApp Is Nothing Then
            m_pvApp.Dispose()
        End If
        If Not m_xlApp Is Nothing Then
            enableControls({MyControls.Go, MyControls.Choose})
            UpdateControls()
        End If
    End Sub

    Private Sub enableControls(ByVal _controls() As MyControls)
        controlsToEnable_ = New List(Of MyControls)(_controls)
    End Sub

    Private Sub ShowMessage(ByVal _message As String, ByVal _buttons As MessageBoxButtons)
        pvUtilities.ShowMessage(_message, _buttons)
    End Sub

    Private Sub cancelRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cancelRun.Click
        ' Only a confirmed OK sets the flag, and from then on IncrementProgress returns False and
        ' no longer moves the bar.
        If pvUtilities.ShowMessage("Cancel simulation?", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
            runCancelled_ = True
            pBarWrapper_.SetLabel(dealName_ + "Cancelled, calculating statistics...")
            UpdateProgressBar()
        End If
    End Sub

End Class
