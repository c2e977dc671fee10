''' <summary>
''' Tests that the toolbar's buttons are wired to their actions. The first test builds a pvApp
''' without running its constructor and fills its private fields by reflection: a recording IActions
''' proxy, a temporary command bar and fresh collections. It then calls the private
''' InitialiseButtons and ManageToolbarButtons, executes every button, and compares the action names
''' reached with the IActions methods. The second test drives a real model in Excel, answering the
''' asset type dialog with a timer, and checks goto entries, region toggles and removal of the bar.
''' </summary>
Public Class ToolbarTests

    ' Records each IActions call with the caption of the button that made it.
    Private Class ActionsRecorder
        Inherits Runtime.Remoting.Proxies.RealProxy
        ''' <summary>
        ''' Entries are "MethodName: Caption" in execution order, e.g. "GotoSheet: Structural
        ''' Analysis".
        ''' </summary>
        Public ReadOnly Calls As New List(Of String)

        Public Sub New()
            ' The proxy is typed as IActions, so GetTransparentProxy can be stored in the IActions
            ' field.
            MyBase.New(GetType(Processes.IActions))
        End Sub

        Public Overrides Function Invoke(msg As Runtime.Remoting.Messaging.IMessage) As Runtime.Remoting.Messaging.IMessage
            Dim c = CType(msg, Runtime.Remoting.Messaging.IMethodCallMessage)
            ' The first argument of every call is cast to CommandBarButton, so an action called
            ' with anything else would throw here.
            Calls.Add(c.MethodName & ": " & CType(c.GetArg(0), CommandBarButton).Caption)
            ' The return value is Nothing and the arguments are passed back unchanged.
            Return New Runtime.Remoting.Messaging.ReturnMessage(Nothing, c.Args, c.ArgCount, c.LogicalCallContext, c)
        End Function
    End Class

    ''' <summary>
    ''' Descends into popups recursively. Any other control is cast to a button, so a control that
    ''' is neither a popup nor a button throws InvalidCastException.
    ''' </summary>
    Private Shared Function Buttons(controls As CommandBarControls) As List(Of CommandBarButton)
        Dim found As New List(Of CommandBarButton)
        For Each c As CommandBarControl In controls
            If TypeOf c Is CommandBarPopup Then found.AddRange(Buttons(CType(c, CommandBarPopup).Controls)) Else found.Add(CType(c, CommandBarButton))
        Next
        Return found
    End Function

    ' Every IActions method is reached from a button of the bar, and a group built afresh takes the
    ' registered buttons off the bar again.
    <Fact>
    Public Sub EveryButtonReachesItsAction()
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim xl As New Microsoft.Office.Interop.Excel.Application
        Dim bar = xl.CommandBars.Add("Toolbar test", MsoBarPosition.msoBarTop, MenuBar:=False, Temporary:=True)
        Dim recorder As New ActionsRecorder
        ' Skipping the constructor avoids loading a model workbook, so the private methods rely on
        ' the fields set below.
        Dim app = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(pvApp)), pvApp)
        For Each f In {("m_toolbarActions", recorder.GetTransparentProxy()), ("m_pvBar", CObj(bar)), ("sheetNames_", New SheetNames), ("currentButtons_", New Collection)}
            GetType(pvApp).GetField(f.Item1, flags).SetValue(app, f.Item2)
        Next
        Dim allTypes = [Enum].GetValues(GetType(DataModel.AssetTypes)).Cast(Of DataModel.AssetTypes).ToList
        ' InitialiseButtons receives every asset type and Nothing as its second argument.
        Dim initialise = Sub() GetType(pvApp).GetMethod("InitialiseButtons", flags).Invoke(app, New Object() {allTypes, Nothing})
        Dim manage = Sub(connect As Boolean) GetType(pvApp).GetMethod("ManageToolbarButtons", flags).Invoke(app, New Object() {connect})

        initialise()
        manage(True)
        For Each b In Buttons(bar.Controls)
            b.Execute()
        Next

        ' Only the method name is kept, and duplicates are removed, so an action reached from
        ' several buttons counts once.
        Dim reached = recorder.Calls.Select(Function(c) c.Split(":"c)(0)).Distinct.OrderBy(Function(m) m).ToList
        ' Only two-parameter methods count as actions reachable from a button.
        Dim actions = GetType(Processes.IActions).GetMethods.Where(Function(m) m.GetParameters.Length = 2).Select(Function(m) m.Name).OrderBy(Function(m) m).ToList
        Assert.Equal(actions, reached)
        Assert.Contains("RunSimulation: Run simulation", recorder.Calls)
        Assert.Contains("GotoSheet: Structural Analysis", recorder.Calls)

        initialise()
        manage(False)
        Assert.Equal(0, bar.Controls.Count)
    End Sub

    ' On the model workbook: a goto entry activates its sheet, a region toggle rewrites its caption
    ' each time, and disposing the model removes the bar.
    <Fact>
    Public Sub GotoAndToggleOnTheModel()
        Dim baseDir = IO.Path.GetDirectoryName(GetType(pvApp).Assembly.Location)
        Dim xl As New Microsoft.Office.Interop.Excel.Application
        Dim messages As New List(Of String)
        ' Answers the asset type dialog with its defaults.
        Dim answer As New Windows.Forms.Timer With {.Interval = 100}
        ' Polls every 100 ms and stops before clicking, so the dialog is answered once. It starts
        ' before the model is built, so it is already polling when the dialog appears.
        AddHandler answer.Tick, Sub()
                                    Dim f = Windows.Forms.Application.OpenForms.OfType(Of AssetTypeSelect).FirstOrDefault
                                    If f IsNot Nothing Then
                                        answer.Stop()
                                        CType(f.Controls("initialiseModel"), Windows.Forms.Button).PerformClick()
                                    End If
                                End Sub
        answer.Start()
        Dim model As New pvApp(PcmTypes.pvModels.STANDARD, xl, baseDir, baseDir, Function(p) True)
        AddHandler model.PassMessage, Sub(m, b) messages.Add(m)
        model.InitialiseSimulation()
        Dim bar = xl.CommandBars("GallemexPCMStandard.xls")
        Dim entry = Function(popup As String, caption As String) CType(CType(bar.Controls(popup), CommandBarPopup).Controls(caption), CommandBarButton)

        entry("Go to", "Structural Analysis").Execute()
        Assert.Equal("Structural Analysis", xl.ActiveWorkbook.ActiveSheet.Name)
        entry("Go to", "Simulation Summary").Execute()
        Assert.Equal("Simulation Summary", xl.ActiveWorkbook.ActiveSheet.Name)

        ' The same button object is checked after each Execute, so the caption is rewritten in
        ' place.
        Dim toggle = entry("Columns", "[+] Recovery Rates")
        toggle.Execute()
        Assert.Equal("[-] Recovery Rates", toggle.Caption)
        toggle.Execute()
        Assert.Equal("[+] Recovery Rates", toggle.Caption)
        Assert.Empty(messages)

        model.Dispose()
        ' Indexing CommandBars by a name that is no longer present throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() xl.CommandBars("GallemexPCMStandard.xls"))
    End Sub

End Class
