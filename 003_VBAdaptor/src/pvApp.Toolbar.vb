''' <summary>
''' pvApp's toolbar: the buttons on m_pvBar and the handlers pvApp attaches.
''' </summary>
Partial Public Class pvApp

    ''' <summary>
    ''' Builds one MenuBarHelperBase per ButtonTypes member on m_pvBar, each button calling its
    ''' IActions method. Entries that serve one asset type only are left out when that type is not
    ''' selected, and a group left with no entry is not built. Without hidable regions the toggle
    ''' captions start in the togglers' first state.
    ''' </summary>
    Private Sub InitialiseButtons(_assetTypes As List(Of DataModel.AssetTypes), _hidableRegions As Generic.Dictionary(Of DataModel.Locations.HidableRegions, PcmTypes.Toggler))
        ' Each AddressOf a.X below makes a delegate bound to the object m_toolbarActions refers to
        ' now, so the buttons keep calling that object even if the field is later pointed
        ' elsewhere.
        Dim a As Processes.IActions = m_toolbarActions
        ' These two flags decide which asset-specific entries are built. For example, with only
        ' SME selected, the CFM tools popup gets its two SME entries and the Columns popup drops
        ' the CDO Squared toggle.
        Dim _corp As Boolean = _assetTypes.Contains(DataModel.AssetTypes.Corporate)
        Dim _sme As Boolean = _assetTypes.Contains(DataModel.AssetTypes.SME)
        Dim _icon As ExcelButtonIcons = ExcelButtonIcons.Excel

        ' The dictionary is made anew on every call. Within one call each ButtonTypes key may be
        ' used only once, because AddButtons uses Dictionary.Add, which throws on a duplicate key.
        allButtons_ = New Generic.Dictionary(Of ButtonTypes, MenuBarHelperBase)

        ' The five-argument form carries a tooltip. The multi-entry popups below use the
        ' four-argument form without one.
        AddButtons(ButtonTypes.Home, Nothing, New ToolBarButtonsHelper("Home", "Home", "Go to the front sheet", _icon, AddressOf a.GotoSheet))
        ' All five portfolio entries are unconditional, so this popup is always built.
        AddButtons(ButtonTypes.Portfolio, "Portfolio",
                   New ToolBarButtonsHelper("LoadPortfolio", "Load portfolio", _icon, AddressOf a.LoadPortfolio),
                   New ToolBarButtonsHelper("SavePortfolio", "Save portfolio", _icon, AddressOf a.SavePortfolio),
                   New ToolBarButtonsHelper("SavePCMFile", "Save PCM file", _icon, AddressOf a.SavePCMFile),
                   New ToolBarButtonsHelper("ExamplePortfolios", "Example portfolios", _icon, AddressOf a.ExamplePortfolios),
                   New ToolBarButtonsHelper("ClearPortfolios", "Clear portfolios", _icon, AddressOf a.ClearPortfolios))
        ' Validate and the two error-tracing buttons sit directly on the bar, since no popup
        ' caption is given.
        AddButtons(ButtonTypes.Validate, Nothing, New ToolBarButtonsHelper("Validate", "Validate", "Check every sheet", ExcelButtonIcons.GreenArrow, AddressOf a.Validate))
        AddButtons(ButtonTypes.TraceLastError, Nothing, New ToolBarButtonsHelper("TraceLastError", "Last error", "Select the previous invalid cell", ExcelButtonIcons.LeftArrow, AddressOf a.TraceLastError))
        AddButtons(ButtonTypes.TraceNextError, Nothing, New ToolBarButtonsHelper("TraceNextError", "Next error", "Select the next invalid cell", ExcelButtonIcons.RightArrow, AddressOf a.TraceNextError))
        AddButtons(ButtonTypes.PasteValues, Nothing, New ToolBarButtonsHelper("PasteValues", "Paste values", "Paste the clipboard as values", _icon, AddressOf a.PasteValues))
        ' The key is Properties while the popup caption is Defaults. Later lookups go by the key;
        ' the caption is only what the user sees.
        AddButtons(ButtonTypes.Properties, "Defaults",
                   New ToolBarButtonsHelper("ResetDefaultsAll", "Reset defaults: all", _icon, AddressOf a.ResetDefaultsAll),
                   New ToolBarButtonsHelper("ResetDefaultsThis", "Reset defaults: this sheet", _icon, AddressOf a.ResetDefaultsThis),
                   New ToolBarButtonsHelper("setZeroAll", "Set to zero: all", _icon, AddressOf a.setZeroAll),
                   New ToolBarButtonsHelper("setZeroThis", "Set to zero: this sheet", _icon, AddressOf a.setZeroThis),
                   New ToolBarButtonsHelper("ClearAll", "Clear: all", _icon, AddressOf a.ClearAll),
                   New ToolBarButtonsHelper("ClearThis", "Clear: this sheet", _icon, AddressOf a.ClearThis))

        ' The goto captions are the sheet names GotoSheet looks up; portfolio sheets only for the
        ' selected asset types.
        Dim _gotos As New List(Of ToolBarButtonsHelper)
        ' Entries are added in the order GetValues returns the enum values, and that order becomes
        ' the order of the popup.
        For Each _id As SheetNames.AllSheets In [Enum].GetValues(GetType(SheetNames.AllSheets))
            ' A Nothing name, whether returned here or set below, keeps that sheet out of the
            ' popup.
            Dim _name As String = sheetNames_.SheetNameForGotoButton(_id)
            Select Case _id
                ' Only the three portfolio sheets are filtered by asset type; every other sheet
                ' keeps its name unchanged.
                Case SheetNames.AllSheets.CorpPortfolio, SheetNames.AllSheets.AbsPortfolio, SheetNames.AllSheets.SMEPortfolio
                    If Not IncludeGotoAssetTypes(_name, _assetTypes) Then _name = Nothing
            End Select
            ' The entry name "Goto " & _name later becomes the button's key in the collection. Two
            ' sheets with the same goto name would therefore clash when the group is registered.
            If _name IsNot Nothing Then _gotos.Add(New ToolBarButtonsHelper("Goto " & _name, _name, ExcelButtonIcons.BlueArrow, AddressOf a.GotoSheet))
        Next
        ' If no sheet survives the filtering, AddButtons builds no Go to popup and GotoSheet gets
        ' no dictionary key.
        AddButtons(ButtonTypes.GotoSheet, "Go to", _gotos.ToArray)

        ' The toggle captions are what GotoSheet compares: the toggler's state and the region.
        Dim _state As Func(Of DataModel.Locations.HidableRegions, String) = Function(r) If(_hidableRegions Is Nothing, "[+] ", _hidableRegions(r).State)
        ' The If operator evaluates only the chosen branch. Without corporate assets,
        ' _state(InnerCdos) is never called, so that region need not be in the dictionary.
        AddButtons(ButtonTypes.AssetTypes, "Columns",
                   New ToolBarButtonsHelper("ToggleRecoveries", _state(DataModel.Locations.HidableRegions.Recoveries) & "Recovery Rates", _icon, AddressOf a.GotoSheet),
                   New ToolBarButtonsHelper("ToggleAmortisation", _state(DataModel.Locations.HidableRegions.Amortisation) & "Amortisation", _icon, AddressOf a.GotoSheet),
                   If(_corp, New ToolBarButtonsHelper("ToggleInnerCdos", _state(DataModel.Locations.HidableRegions.InnerCdos) & "CDO Squared", _icon, AddressOf a.GotoSheet), Nothing))

        ' RunSimulation runs the engine only for the caption "Run simulation".
        AddButtons(ButtonTypes.Run, "Run",
                   New ToolBarButtonsHelper("RunSimulation", "Run simulation", ExcelButtonIcons.GreenArrow, AddressOf a.RunSimulation),
                   New ToolBarButtonsHelper("RunStatistics", "Calculate statistics", ExcelButtonIcons.GreenArrow, AddressOf a.RunSimulation))
        ' Both entries need SME. Without SME the popup is not built, and the dictionary has no
        ' SATools key.
        AddButtons(ButtonTypes.SATools, "SA tools",
                   If(_sme, New ToolBarButtonsHelper("RunSMESurveillanceFramework", "SME surveillance framework", _icon, AddressOf a.RunSMESurveillanceFramework), Nothing),
                   If(_sme, New ToolBarButtonsHelper("LoadAssumptionsSA", "Load SA assumptions", _icon, AddressOf a.LoadAssumptionsSA), Nothing))
        ' This popup is built when SME or corporate is selected. SME entries come first, then
        ' corporate ones.
        AddButtons(ButtonTypes.CFMTools, "CFM tools",
                   If(_sme, New ToolBarButtonsHelper("LoadAssumptionsSME", "Load SME cash-flow assumptions", _icon, AddressOf a.LoadAssumptionsSME), Nothing),
                   If(_sme, New ToolBarButtonsHelper("GenerateCFModelInputsSME", "CF model inputs: SME", _icon, AddressOf a.GenerateCFModelInputsSME), Nothing),
                   If(_corp, New ToolBarButtonsHelper("GenerateCFModelInputsCLOEMEA", "CF model inputs: CLO EMEA", _icon, AddressOf a.GenerateCFModelInputsCLOEMEA), Nothing),
                   If(_corp, New ToolBarButtonsHelper("GenerateCFModelInputsCLOUS", "CF model inputs: CLO US", _icon, AddressOf a.GenerateCFModelInputsCLOUS), Nothing))
        ' The report button is stored under the ExportCharts key.
        AddButtons(ButtonTypes.ExportCharts, Nothing, New ToolBarButtonsHelper("GenerateReport", "Generate report", "A Word report of the results", _icon, AddressOf a.GenerateReport))
        AddButtons(ButtonTypes.Help, "Help",
                   New ToolBarButtonsHelper("HelpPCMUserguide", "User guide", ExcelButtonIcons.Help, AddressOf a.HelpPCMUserguide),
                   New ToolBarButtonsHelper("HelpCorporateCriteria", "Corporate criteria", ExcelButtonIcons.Help, AddressOf a.HelpCorporateCriteria),
                   New ToolBarButtonsHelper("HelpStructuredFinanceCriteria", "Structured finance criteria", ExcelButtonIcons.Help, AddressOf a.HelpStructuredFinanceCriteria),
                   New ToolBarButtonsHelper("HelpSMECorporateCriteria", "SME corporate criteria", ExcelButtonIcons.Help, AddressOf a.HelpSMECorporateCriteria),
                   New ToolBarButtonsHelper("HelpPublicFinanceCriteria", "Public finance criteria", ExcelButtonIcons.Help, AddressOf a.HelpPublicFinanceCriteria))
    End Sub

    ''' <summary>
    ''' A caption makes the entries a popup of that caption; without one they sit on the bar.
    ''' Entries given as Nothing are left out.
    ''' </summary>
    Private Sub AddButtons(_type As ButtonTypes, _popupCaption As String, ParamArray _entries() As ToolBarButtonsHelper)
        ' A Nothing entry comes from an If(...) whose asset type is not selected. Removing these
        ' nulls keeps the group holding only real buttons.
        Dim _list As List(Of ToolBarButtonsHelper) = _entries.Where(Function(e) e IsNot Nothing).ToList
        ' An empty list adds nothing, not even the key, so callers of allButtons_ cannot assume
        ' every ButtonTypes member is present.
        If _list.Count > 0 Then
            If _popupCaption Is Nothing Then
                allButtons_.Add(_type, New MenuBarButtons(m_pvBar, _list))
            Else
                allButtons_.Add(_type, New MenuBarPopup(m_pvBar, _list, _popupCaption))
            End If
        End If
    End Sub

    ''' <summary>
    ''' True attaches, False detaches the workbook's and the actions' handlers.
    ''' </summary>
    Private Sub ManageHandlers(_addFlag As Boolean)
        ' Each AddHandler adds one more subscription. Two calls with True make every handler run
        ' twice, and one call with False removes only one of each pair, so calls must alternate.
        If _addFlag Then
            AddHandler m_wkbk.BeforeClose, AddressOf xlClosing
            AddHandler m_wkbk.BeforeSave, AddressOf Workbook_BeforeSaveHandler
            AddHandler m_wkbk.WindowActivate, AddressOf workbookActivate
            AddHandler m_wkbk.WindowDeactivate, AddressOf workbookDeactivate
            AddHandler m_toolbarActions.SimulationStart, AddressOf simulationStart
            AddHandler m_toolbarActions.SimulationFinish, AddressOf simulationFinish
            AddHandler m_toolbarActions.PassMessage, AddressOf PassMessageHandler
            AddHandler m_toolbarActions.UpdateToolBar, AddressOf UpdateToolbar
        Else
            ' AddressOf on the same instance method gives an equal delegate, so these removals
            ' match the handlers added above.
            RemoveHandler m_wkbk.BeforeClose, AddressOf xlClosing
            RemoveHandler m_wkbk.BeforeSave, AddressOf Workbook_BeforeSaveHandler
            RemoveHandler m_wkbk.WindowActivate, AddressOf workbookActivate
            RemoveHandler m_wkbk.WindowDeactivate, AddressOf workbookDeactivate
            RemoveHandler m_toolbarActions.SimulationStart, AddressOf simulationStart
            RemoveHandler m_toolbarActions.SimulationFinish, AddressOf simulationFinish
            RemoveHandler m_toolbarActions.PassMessage, AddressOf PassMessageHandler
            RemoveHandler m_toolbarActions.UpdateToolBar, AddressOf UpdateToolbar
        End If
    End Sub

    ''' <summary>
    ''' A group of toolbar buttons. Register adds the controls to the bar, wires each button's Click
    ''' to its action and keeps each control in the collection under its name. UnRegister finds the
    ''' controls there by name, so a group built afresh with the same entries undoes an earlier
    ''' Register.
    ''' </summary>
    Private MustInherit Class MenuBarHelperBase
        ''' <summary>
        ''' The bar is shared by the subclasses, which use it to create their targets.
        ''' </summary>
        Protected ReadOnly bar_ As Microsoft.Office.Core.CommandBar
        ''' <summary>
        ''' The entry list is used by Register to create buttons and by UnRegister to find them
        ''' again by name.
        ''' </summary>
        Private ReadOnly entries_ As List(Of ToolBarButtonsHelper)

        ''' <summary>
        ''' Only the subclasses construct this; they decide where the buttons go through AddTarget.
        ''' </summary>
        Protected Sub New(_bar As Microsoft.Office.Core.CommandBar, _entries As List(Of ToolBarButtonsHelper))
            bar_ = _bar
            entries_ = _entries
        End Sub

        ''' <summary>
        ''' The controls the buttons are added to.
        ''' </summary>
        Protected MustOverride Function AddTarget(_buttons As Microsoft.VisualBasic.Collection) As Microsoft.Office.Core.CommandBarControls

        ''' <summary>
        ''' The default does nothing, because buttons placed straight on the bar leave no container
        ''' to delete.
        ''' </summary>
        Protected Overridable Sub RemoveTarget(_buttons As Microsoft.VisualBasic.Collection)
        End Sub

        ''' <summary>
        ''' Register runs AddTarget first, then adds one button per entry. Every entry name, and any
        ''' popup caption, must be a key not already in the collection, because Collection.Add
        ''' throws on a duplicate key.
        ''' </summary>
        Public Sub Register(_buttons As Microsoft.VisualBasic.Collection)
            Dim _controls As Microsoft.Office.Core.CommandBarControls = AddTarget(_buttons)
            For Each _entry As ToolBarButtonsHelper In entries_
                ' Adding with msoControlButton returns a button control, so the cast to
                ' CommandBarButton holds.
                Dim _button As Microsoft.Office.Core.CommandBarButton = CType(_controls.Add(Type:=Microsoft.Office.Core.MsoControlType.msoControlButton), Microsoft.Office.Core.CommandBarButton)
                With _button
                    .Caption = _entry.Caption
                    .FaceId = _entry.FaceId
                    .TooltipText = _entry.ToolTipText
                    .Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
                End With
                ' The entry's Action delegate itself is attached, and UnRegister later removes
                ' that same delegate.
                AddHandler _button.Click, _entry.Action
                ' The entry name becomes the key that UnRegister later looks up.
                _buttons.Add(_button, _entry.Name)
            Next
        End Sub

        Public Sub UnRegister(_buttons As Microsoft.VisualBasic.Collection)
            For Each _entry As ToolBarButtonsHelper In entries_
                ' Names not in the collection are skipped. UnRegister on a group that was never
                ' registered therefore only reaches RemoveTarget.
                If _buttons.Contains(_entry.Name) Then
                    Dim _button As Microsoft.Office.Core.CommandBarButton = CType(_buttons(_entry.Name), Microsoft.Office.Core.CommandBarButton)
                    ' The Click handler is detached before the control is deleted.
                    RemoveHandler _button.Click, _entry.Action
                    _button.Delete()
                    ' The key is removed so that a later Register can reuse the same name.
                    _buttons.Remove(_entry.Name)
                End If
            Next
            ' The container goes last, after all its buttons have been deleted.
            RemoveTarget(_buttons)
        End Sub
    End Class

    ''' <summary>
    ''' Buttons straight on the bar.
    ''' </summary>
    Private Class MenuBarButtons
        Inherits MenuBarHelperBase

        Public Sub New(_bar As Microsoft.Office.Core.CommandBar, _entries As List(Of ToolBarButtonsHelper))
            MyBase.New(_bar, _entries)
        End Sub

        Protected Overrides Function AddTarget(_buttons As Microsoft.VisualBasic.Collection) As Microsoft.Office.Core.CommandBarControls
            ' The buttons go straight into the bar's own controls, and nothing is added to the
            ' collection for the group itself.
            Return bar_.Controls
        End Function
    End Class

    ''' <summary>
    ''' Buttons in a popup on the bar; the popup is kept in the collection under its caption.
    ''' </summary>
    Private Class MenuBarPopup
        Inherits MenuBarHelperBase
        ''' <summary>
        ''' The caption is both the popup's label and its key in the collection. It must therefore
        ''' not match another popup's caption or any button's entry name.
        ''' </summary>
        Private ReadOnly caption_ As String

        Public Sub New(_bar As Microsoft.Office.Core.CommandBar, _entries As List(Of ToolBarButtonsHelper), _caption As String)
            MyBase.New(_bar, _entries)
            caption_ = _caption
        End Sub

        Protected Overrides Function AddTarget(_buttons As Microsoft.VisualBasic.Collection) As Microsoft.Office.Core.CommandBarControls
            ' Each Register creates a new popup control on the bar.
            Dim _popup As Microsoft.Office.Core.CommandBarPopup = CType(bar_.Controls.Add(Type:=Microsoft.Office.Core.MsoControlType.msoControlPopup), Microsoft.Office.Core.CommandBarPopup)
            _popup.Caption = caption_
            ' The popup is stored under its caption so that RemoveTarget can find and delete it.
            _buttons.Add(_popup, caption_)
            Return _popup.Controls
        End Function

        ''' <summary>
        ''' This runs after UnRegister has deleted the popup's buttons. A missing caption key means
        ''' there is nothing to delete.
        ''' </summary>
        Protected Overrides Sub RemoveTarget(_buttons As Microsoft.VisualBasic.Collection)
            If _buttons.Contains(caption_) Then
                CType(_buttons(caption_), Microsoft.Office.Core.CommandBarControl).Delete()
                _buttons.Remove(caption_)
            End If
        End Sub
    End Class

End Class
