' Stand-in for Office: Excel's chart objects. They keep what is set on them; nothing is drawn.
Namespace Microsoft.Office.Interop.Excel
  Public Class ChartObjects
    Implements IEnumerable
    Private ReadOnly sheet_ As Worksheet

    Friend Sub New(sheet As Worksheet)
      sheet_ = sheet
    End Sub

    ''' <summary>
    ''' Left, Top, Width and Height are ignored here; Excel places and sizes the chart by them.
    ''' </summary>
    Public Function Add(Left As Double, Top As Double, Width As Double, Height As Double) As ChartObject
      Dim added As New ChartObject(sheet_)
      sheet_.Charts.Add(added)
      sheet_.Changed()
      Return added
    End Function

    Public ReadOnly Property Count As Integer
      Get
        Return sheet_.Charts.Count
      End Get
    End Property

    Public Function Item(Index As Object) As Object
      Dim i As Integer = CInt(Index)
      If i < 1 OrElse i > sheet_.Charts.Count Then Throw New System.Runtime.InteropServices.COMException("Invalid index.", &H8002000B)
      Return sheet_.Charts(i - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return sheet_.Charts.ToArray().GetEnumerator()
    End Function
  End Class

  Public Class ChartObject
    Private ReadOnly sheet_ As Worksheet
    Private ReadOnly chart_ As New Chart()

    Friend Sub New(sheet As Worksheet)
      sheet_ = sheet
    End Sub

    Public ReadOnly Property Chart As Chart
      Get
        Return chart_
      End Get
    End Property

    ''' <summary>Keeps the chart's title as the picture Word's Selection.Paste puts in.</summary>
    Public Sub CopyPicture(Optional Appearance As XlPictureAppearance = XlPictureAppearance.xlScreen, Optional Format As XlCopyPictureFormat = XlCopyPictureFormat.xlPicture)
      CopiedValues = New Object(,) {{chart_.ChartTitle.Text}}
    End Sub

    ''' <summary>Takes the chart off its sheet.</summary>
    Public Sub Delete()
      sheet_.Charts.Remove(Me)
      sheet_.Changed()
    End Sub
  End Class

  Public Class Chart
    Private ReadOnly title_ As New ChartTitle()
    Private ReadOnly area_ As New ChartArea()
    Private ReadOnly series_ As New SeriesCollection()
    Private ReadOnly axes_ As New Dictionary(Of Integer, Axis)

    Public Property HasTitle As Boolean
    Public Property HasLegend As Boolean = True

    Public ReadOnly Property ChartTitle As ChartTitle
      Get
        Return title_
      End Get
    End Property

    Public ReadOnly Property ChartArea As ChartArea
      Get
        Return area_
      End Get
    End Property

    Public Function SeriesCollection(Optional Index As Object = Nothing) As Object
      If IsMissing(Index) Then Return series_
      Return series_.Item(Index)
    End Function

    Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As Object = Nothing) As Object
      ' Without Type, Excel returns the chart's Axes collection. Here it returns one Axis kept
      ' under key 1 (0 * 10 + 1), created on first use like any other key.
      Dim key As Integer = If(IsMissing(Type), 0, CInt(Type)) * 10 + If(IsMissing(AxisGroup), 1, CInt(AxisGroup))
      If Not axes_.ContainsKey(key) Then axes_(key) = New Axis()
      Return axes_(key)
    End Function
  End Class

  Public Class SeriesCollection
    Private ReadOnly list_ As New List(Of Series)

    Public Function NewSeries() As Series
      Dim s As New Series()
      list_.Add(s)
      Return s
    End Function

    Public ReadOnly Property Count As Integer
      Get
        Return list_.Count
      End Get
    End Property

    Public Function Item(Index As Object) As Series
      Return list_(CInt(Index) - 1)
    End Function
  End Class

  Public Class Series
    Public Property Values As Object
    Public Property XValues As Object
  End Class

  Public Class ChartTitle
    Public Property Text As String = ""
    Public ReadOnly Property Font As New Font()
  End Class

  Public Class ChartArea
    Public ReadOnly Property Font As New Font()
  End Class

  Public Class Font
    Public Property Size As Object = 10.0
    Public Property Bold As Object = False
  End Class

  Public Class Axis
    Public ReadOnly Property TickLabels As New TickLabels()
  End Class

  Public Class TickLabels
    Public Property Orientation As Object = 0
  End Class
End Namespace
