' Stand-in for Office: command bars (Microsoft.Office.Core). The built-in "Worksheet Menu Bar"
' holds the built-in controls the project looks up by Id; the Excel window shows visible bars.
Namespace Microsoft.Office.Core
  Public Enum MsoBarPosition
    msoBarTop = 1
  End Enum

  Public Enum MsoControlType
    msoControlButton = 1
    msoControlPopup = 10
  End Enum

  Public Enum MsoButtonStyle
    msoButtonAutomatic = 0
    msoButtonIcon = 1
    msoButtonCaption = 2
    msoButtonIconAndCaption = 3
  End Enum

  Public Delegate Sub _CommandBarButtonEvents_ClickEventHandler(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

  Public Class CommandBars
    Implements IEnumerable
    Friend ReadOnly List As New List(Of CommandBar)
    Private ReadOnly changed_ As Action
    Private version_ As Integer

    Friend Sub New(changed As Action)
      changed_ = changed
      Dim menu As New CommandBar(Me, "Worksheet Menu Bar") With {.Visible = True}
      ' Only these five buttons sit on the bar, side by side at top level. In Excel this bar holds
      ' menus such as File and Edit, and these commands sit inside them.
      For Each builtIn In {(18, "&Options..."), (22, "&Paste"), (755, "Paste &Special..."), (809, "&Customize..."), (30045, "Paste &Values")}
        menu.Controls.Add(MsoControlType.msoControlButton, builtIn.Item1).Caption = builtIn.Item2
      Next
      List.Add(menu)
    End Sub

    Friend Sub Changed()
      Threading.Interlocked.Increment(version_)
      changed_()
    End Sub

    Friend ReadOnly Property Version As Integer
      Get
        Return Threading.Volatile.Read(version_)
      End Get
    End Property

    ''' <summary>A bar by name or 1-based position; a missing one throws ArgumentException, as Office does.</summary>
    Default Public ReadOnly Property Item(Index As Object) As CommandBar
      Get
        Dim found As CommandBar
        If TypeOf Index Is String Then
          found = List.FirstOrDefault(Function(b) String.Equals(b.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
        Else
          Dim i As Integer = CInt(Index)
          found = If(i >= 1 AndAlso i <= List.Count, List(i - 1), Nothing)
        End If
        If found Is Nothing Then Throw New ArgumentException("Value does not fall within the expected range.")
        Return found
      End Get
    End Property

    ''' <summary>
    ''' Position, MenuBar and Temporary are ignored here. In Office they set where the bar docks,
    ''' whether it becomes the menu bar, and whether it is dropped when the application closes.
    ''' </summary>
    Public Function Add(Optional Name As Object = Nothing, Optional Position As Object = Nothing, Optional MenuBar As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBar
      Dim text As String = If(IsMissing(Name), "Custom " & (List.Count + 1), CStr(Name))
      If List.Any(Function(b) String.Equals(b.Name, text, StringComparison.OrdinalIgnoreCase)) Then Throw New ArgumentException("Value does not fall within the expected range.")
      Dim bar As New CommandBar(Me, text)
      SyncLock List
        List.Add(bar)
      End SyncLock
      Changed()
      Return bar
    End Function

    ''' <summary>Every control on any bar matching the given criteria; Nothing when none match, as in Office.</summary>
    Public Function FindControls(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing) As CommandBarControls
      Dim found As New List(Of CommandBarControl)
      For Each bar As CommandBar In List.ToArray()
        found.AddRange(bar.Controls.Find(Type, Id, Tag, Visible, True))
      Next
      If found.Count = 0 Then Return Nothing
      Return New CommandBarControls(Nothing, found)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return List.ToArray().GetEnumerator()
    End Function
  End Class

  Public Class CommandBar
    Friend ReadOnly Bars As CommandBars
    Private ReadOnly name_ As String
    Private visible_ As Boolean
    Private ReadOnly controls_ As CommandBarControls

    Friend Sub New(bars As CommandBars, name As String)
      Me.Bars = bars
      name_ = name
      controls_ = New CommandBarControls(Me, New List(Of CommandBarControl))
    End Sub

    Public ReadOnly Property Name As String
      Get
        Return name_
      End Get
    End Property

    Public Property Visible As Boolean
      Get
        Return visible_
      End Get
      Set(value As Boolean)
        visible_ = value
        Bars.Changed()
      End Set
    End Property

    Public ReadOnly Property Controls As CommandBarControls
      Get
        Return controls_
      End Get
    End Property

    Public Sub Delete()
      SyncLock Bars.List
        Bars.List.Remove(Me)
      End SyncLock
      Bars.Changed()
    End Sub

    Public Function FindControl(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing, Optional Recursive As Object = Nothing) As CommandBarControl
      Return controls_.Find(Type, Id, Tag, Visible, Not IsMissing(Recursive) AndAlso CBool(Recursive)).FirstOrDefault()
    End Function
  End Class

  Public Class CommandBarControls
    Implements IEnumerable
    Private ReadOnly bar_ As CommandBar
    Friend ReadOnly List As List(Of CommandBarControl)

    Friend Sub New(bar As CommandBar, list As List(Of CommandBarControl))
      bar_ = bar
      Me.List = list
    End Sub

    ''' <summary>Adds a button (default) or a popup with controls of its own.</summary>
    Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
      ' Parameter and Temporary are ignored. A control added with a built-in Id gets only that Id
      ' here, with an empty caption and no action on Execute, while Office gives it the built-in
      ' command's caption and action.
      Dim kind As MsoControlType = If(IsMissing(Type), MsoControlType.msoControlButton, CType(Type, MsoControlType))
      Dim ctrl As CommandBarControl
      If kind = MsoControlType.msoControlPopup Then
        ctrl = New CommandBarPopup(bar_)
      Else
        ctrl = New CommandBarButton(bar_)
      End If
      ctrl.Id = If(IsMissing(Id), 1, CInt(Id))
      ctrl.Type = kind
      SyncLock List
        If IsMissing(Before) Then List.Add(ctrl) Else List.Insert(Math.Min(CInt(Before) - 1, List.Count), ctrl)
      End SyncLock
      ctrl.Container = List
      bar_.Bars.Changed()
      Return ctrl
    End Function

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As CommandBarControl
      Get
        If TypeOf Index Is String Then
          Dim found As CommandBarControl = List.FirstOrDefault(Function(c) String.Equals(c.Caption.Replace("&", ""), CStr(Index).Replace("&", ""), StringComparison.OrdinalIgnoreCase))
          If found Is Nothing Then Throw New ArgumentException("Value does not fall within the expected range.")
          Return found
        End If
        Return List(CInt(Index) - 1)
      End Get
    End Property

    Friend Function Find(type As Object, id As Object, tag As Object, visible As Object, recursive As Boolean) As List(Of CommandBarControl)
      Dim found As New List(Of CommandBarControl)
      For Each c As CommandBarControl In List.ToArray()
        If (IsMissing(type) OrElse CInt(type) = c.Type) AndAlso (IsMissing(id) OrElse CInt(id) = c.Id) AndAlso
           (IsMissing(tag) OrElse CStr(tag) = c.Tag) AndAlso (IsMissing(visible) OrElse CBool(visible) = c.Visible) Then found.Add(c)
        Dim popup As CommandBarPopup = TryCast(c, CommandBarPopup)
        If recursive AndAlso popup IsNot Nothing Then found.AddRange(popup.Controls.Find(type, id, tag, visible, True))
      Next
      Return found
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return List.ToArray().GetEnumerator()
    End Function
  End Class

  Public Class CommandBarControl
    Friend ReadOnly Bar As CommandBar
    Friend Container As List(Of CommandBarControl)
    Private caption_ As String = ""
    Private enabled_ As Boolean = True
    Private visible_ As Boolean = True

    Friend Sub New(bar As CommandBar)
      Me.Bar = bar
    End Sub

    Public Property Id As Integer
    Public Property Type As MsoControlType
    Public Property Tag As String = ""
    Public Property TooltipText As String = ""
    Public Property BeginGroup As Boolean

    Public Property Caption As String
      Get
        Return caption_
      End Get
      Set(value As String)
        caption_ = value
        Bar.Bars.Changed()
      End Set
    End Property

    Public Property Enabled As Boolean
      Get
        Return enabled_
      End Get
      Set(value As Boolean)
        enabled_ = value
        Bar.Bars.Changed()
      End Set
    End Property

    Public Property Visible As Boolean
      Get
        Return visible_
      End Get
      Set(value As Boolean)
        visible_ = value
        Bar.Bars.Changed()
      End Set
    End Property

    Public ReadOnly Property Parent As CommandBar
      Get
        Return Bar
      End Get
    End Property

    Public Sub Delete(Optional Temporary As Object = Nothing)
      SyncLock Container
        Container.Remove(Me)
      End SyncLock
      Bar.Bars.Changed()
    End Sub

    ''' <summary>Runs the control as a click does; built-in controls do nothing here.</summary>
    Public Overridable Sub Execute()
    End Sub
  End Class

  Public Class CommandBarButton
    Inherits CommandBarControl

    Public Event Click As _CommandBarButtonEvents_ClickEventHandler

    Friend Sub New(bar As CommandBar)
      MyBase.New(bar)
    End Sub

    Public Property FaceId As Integer
    Public Property Style As MsoButtonStyle = MsoButtonStyle.msoButtonAutomatic

    ''' <summary>Raises Click, as a click on the button does (only while it is enabled).</summary>
    Public Overrides Sub Execute()
      If Not Enabled Then Return
      Dim cancel As Boolean = False
      RaiseEvent Click(Me, cancel)
    End Sub
  End Class

  Public Class CommandBarPopup
    Inherits CommandBarControl
    Private ReadOnly controls_ As CommandBarControls

    Friend Sub New(bar As CommandBar)
      MyBase.New(bar)
      controls_ = New CommandBarControls(bar, New List(Of CommandBarControl))
    End Sub

    Public ReadOnly Property Controls As CommandBarControls
      Get
        Return controls_
      End Get
    End Property
  End Class
End Namespace
