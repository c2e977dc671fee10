' Stand-in for Office: Word (Microsoft.Office.Interop.Word). A document is a list of sections, each
' with a body and a header held as text; Selection.Paste puts in the cells Excel's CopyPicture
' copied (rows of tab-separated values) and SaveAs2 writes the document's text.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Microsoft.Office.Interop.Word
  Public Enum WdBreakType
    wdSectionBreakNextPage = 2
    wdPageBreak = 7
  End Enum
  Public Enum WdCollapseDirection
    wdCollapseEnd = 0
    wdCollapseStart = 1
  End Enum
  Public Enum WdFieldType
    wdFieldPage = 33
  End Enum
  Public Enum WdHeaderFooterIndex
    wdHeaderFooterPrimary = 1
  End Enum
  Public Enum WdOrientation
    wdOrientPortrait = 0
    wdOrientLandscape = 1
  End Enum
  Public Enum WdSaveFormat
    wdFormatDocument = 0
  End Enum

  <ComVisible(True), ProgId("Word.Application")>
  Public Class Application
    Private ReadOnly documents_ As Documents
    Friend ReadOnly Sel As New Selection()
    Private visible_ As Boolean
    Private window_ As System.Windows.Forms.Form

    Public Sub New()
      documents_ = New Documents(Me)
    End Sub

    Public ReadOnly Property Application As Application
      Get
        Return Me
      End Get
    End Property

    Public ReadOnly Property Documents As Documents
      Get
        Return documents_
      End Get
    End Property

    Public ReadOnly Property Selection As Selection
      Get
        Return Sel
      End Get
    End Property

    Public Function CentimetersToPoints(Centimeters As Single) As Single
      Return CSng(Centimeters * 72 / 2.54)
    End Function

    ''' <summary>True shows the documents' text in a plain window that can save it.</summary>
    Public Property Visible As Boolean
      Get
        Return visible_
      End Get
      Set(value As Boolean)
        visible_ = value
        If value AndAlso window_ Is Nothing AndAlso documents_.List.Count > 0 Then
          Dim doc As Document = documents_.List.Last()
          Dim show As Action = Sub()
                                 window_ = New DocumentWindow(doc)
                                 window_.Show()
                               End Sub
          If HasMessageLoop() Then
            show()
          Else
            Dim th As New Threading.Thread(Sub()
                                             show()
                                             System.Windows.Forms.Application.Run(window_)
                                           End Sub)
            th.SetApartmentState(Threading.ApartmentState.STA)
            th.IsBackground = True
            th.Start()
          End If
        End If
      End Set
    End Property

    ''' <summary>
    ''' SaveChanges is ignored here and the documents are dropped unsaved, whereas Word saves,
    ''' discards or prompts according to it.
    ''' </summary>
    Public Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
      documents_.List.Clear()
      Dim w As System.Windows.Forms.Form = window_
      window_ = Nothing
      If w IsNot Nothing Then w.BeginInvoke(New Action(AddressOf w.Close))
    End Sub
  End Class

  Public Class Documents
    Private ReadOnly app_ As Application
    Friend ReadOnly List As New List(Of Document)

    Friend Sub New(app As Application)
      app_ = app
    End Sub

    Public Function Add(Optional Template As Object = Nothing, Optional NewTemplate As Object = Nothing, Optional DocumentType As Object = Nothing, Optional Visible As Object = Nothing) As Document
      Dim doc As New Document(app_)
      List.Add(doc)
      app_.Sel.MoveTo(New Range(doc.SectionList(0).Body, 0, 0))
      Return doc
    End Function

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property
  End Class

  ''' <summary>A body or header: text (paragraphs end with vbCr) and the pictures pasted into it.</summary>
  Friend Class Story
    Public ReadOnly Text As New StringBuilder()
    Public ReadOnly Shapes As New List(Of InlineShape)
    Public Section As Section

    ''' <summary>Replaces [start, end) with text; pictures after it move along.</summary>
    Public Sub Replace(start As Integer, [end] As Integer, value As String)
      Text.Remove(start, [end] - start).Insert(start, value)
      Shapes.RemoveAll(Function(s) s.Position >= start AndAlso s.Position < [end])
      For Each s As InlineShape In Shapes
        If s.Position >= [end] Then s.Position += value.Length - ([end] - start)
      Next
    End Sub
  End Class

  Public Class Document
    Friend ReadOnly App As Application
    Friend ReadOnly SectionList As New List(Of Section)

    Friend Sub New(app As Application)
      Me.App = app
      SectionList.Add(New Section(Me, New Story(), New PageSetup()))
    End Sub

    Public ReadOnly Property Sections As Sections
      Get
        Return New Sections(Me)
      End Get
    End Property

    ''' <summary>The document as text: each section's header line, then its body; sections end with a form feed.</summary>
    Friend Function AllText() As String
      Dim sb As New StringBuilder()
      For Each s As Section In SectionList
        If s.Header.Story.Text.Length > 0 Then sb.Append(s.Header.Story.Text.ToString()).Append(vbCr)
        sb.Append(s.Body.Text.ToString())
        If s IsNot SectionList.Last() Then sb.Append(ChrW(12))
      Next
      Return sb.ToString().Replace(vbCr, Environment.NewLine)
    End Function

    ''' <summary>
    ''' FileFormat is ignored and plain text is written, whereas Word writes the document in the
    ''' format asked for, a Word 97-2003 document for wdFormatDocument.
    ''' </summary>
    Public Sub SaveAs2(Optional FileName As Object = Nothing, Optional FileFormat As Object = Nothing)
      System.IO.File.WriteAllText(CStr(FileName), AllText())
    End Sub

    ''' <summary>
    ''' SaveChanges is ignored here, so edits are never saved or prompted for, unlike Word.
    ''' </summary>
    Public Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
      App.Documents.List.Remove(Me)
    End Sub
  End Class

  Public Class Sections
    Private ReadOnly doc_ As Document

    Friend Sub New(doc As Document)
      doc_ = doc
    End Sub

    ''' <summary>1-based.</summary>
    Default Public ReadOnly Property Item(Index As Integer) As Section
      Get
        If Index < 1 OrElse Index > doc_.SectionList.Count Then Throw New COMException("The requested member of the collection does not exist.")
        Return doc_.SectionList(Index - 1)
      End Get
    End Property

    Public ReadOnly Property Count As Integer
      Get
        Return doc_.SectionList.Count
      End Get
    End Property
  End Class

  Public Class Section
    Friend ReadOnly Doc As Document
    Friend ReadOnly Body As Story
    Friend ReadOnly Header As HeaderFooter
    Private ReadOnly pageSetup_ As PageSetup

    Friend Sub New(doc As Document, body As Story, pageSetup As PageSetup)
      Me.Doc = doc
      Me.Body = body
      body.Section = Me
      pageSetup_ = pageSetup
      Header = New HeaderFooter(Me)
    End Sub

    Public ReadOnly Property Headers As HeadersFooters
      Get
        Return New HeadersFooters(Me)
      End Get
    End Property

    ''' <summary>The whole body; it grows with what is put into it.</summary>
    Public ReadOnly Property Range As Range
      Get
        Return New Range(Body, 0, 0) With {.Whole = True}
      End Get
    End Property

    Public ReadOnly Property PageSetup As PageSetup
      Get
        Return pageSetup_
      End Get
    End Property
  End Class

  Public Class PageSetup
    Public Property Orientation As WdOrientation = WdOrientation.wdOrientPortrait
    Public Property LeftMargin As Single = 72
    Public Property RightMargin As Single = 72
  End Class

  Public Class HeadersFooters
    Private ReadOnly section_ As Section

    Friend Sub New(section As Section)
      section_ = section
    End Sub

    Default Public ReadOnly Property Item(Index As WdHeaderFooterIndex) As HeaderFooter
      Get
        ' Every Index gives the one primary header here, while Word keeps separate first-page and
        ' even-page headers.
        Return section_.Header
      End Get
    End Property
  End Class

  Public Class HeaderFooter
    Friend ReadOnly Story As New Story()
    Private ReadOnly section_ As Section
    Private link_ As Boolean

    Friend Sub New(section As Section)
      section_ = section
      Story.Section = section
    End Sub

    ''' <summary>Linking copies the previous section's header, as Word shows it.</summary>
    Public Property LinkToPrevious As Boolean
      Get
        Return link_
      End Get
      Set(value As Boolean)
        link_ = value
        Dim i As Integer = section_.Doc.SectionList.IndexOf(section_)
        ' The text is copied only once, so later edits to the previous header don't reach this
        ' one, whereas Word keeps linked headers identical. Clearing the link leaves the copy in
        ' place, as Word does.
        If value AndAlso i > 0 Then
          Story.Replace(0, Story.Text.Length, section_.Doc.SectionList(i - 1).Header.Story.Text.ToString())
        End If
      End Set
    End Property

    Public ReadOnly Property Range As Range
      Get
        Return New Range(Story, 0, 0) With {.Whole = True}
      End Get
    End Property
  End Class

  Public Class Range
    Friend ReadOnly Story As Story
    Private start_, end_ As Integer
    ' A section's or header's whole range follows the story's length until it is collapsed.
    Friend Whole As Boolean

    Friend Sub New(story As Story, start As Integer, [end] As Integer)
      Me.Story = story
      start_ = start
      end_ = [end]
    End Sub

    Friend ReadOnly Property Start As Integer
      Get
        Return If(Whole, 0, start_)
      End Get
    End Property

    Friend ReadOnly Property [End] As Integer
      Get
        Return If(Whole, Story.Text.Length, end_)
      End Get
    End Property

    Friend Sub SetSpan(start As Integer, [end] As Integer)
      Whole = False
      start_ = start
      end_ = [end]
    End Sub

    Public Property Text As String
      Get
        Return Story.Text.ToString(Start, [End] - Start)
      End Get
      Set(value As String)
        Dim s As Integer = Start
        Story.Replace(s, [End], value)
        SetSpan(s, s + value.Length)
      End Set
    End Property

    Public Sub Collapse(Optional Direction As Object = Nothing)
      Dim atEnd As Boolean = Not IsMissing(Direction) AndAlso CInt(Direction) = WdCollapseDirection.wdCollapseEnd
      Dim p As Integer = If(atEnd, [End], Start)
      SetSpan(p, p)
    End Sub

    ''' <summary>Puts in a tab before the range; the range stays where it was.</summary>
    Public Sub InsertAlignmentTab(Alignment As Integer, Optional RelativeTo As Integer = 0)
      ' Alignment and RelativeTo are ignored and a plain tab character goes in, whereas Word
      ' inserts an alignment tab positioned as asked.
      Dim s As Integer = Start, e As Integer = [End]
      Story.Replace(s, s, vbTab)
      SetSpan(s, e + 1)
      Collapse(WdCollapseDirection.wdCollapseStart)
    End Sub

    ''' <summary>A section break splits the section here (the new one takes the rest); a page break is a form feed.</summary>
    Public Sub InsertBreak(Optional Type As Object = Nothing)
      Dim kind As WdBreakType = If(IsMissing(Type), WdBreakType.wdPageBreak, CType(Type, WdBreakType))
      Dim s As Integer = Start
      If kind <> WdBreakType.wdSectionBreakNextPage Then
        Story.Replace(s, [End], ChrW(12))
        SetSpan(s + 1, s + 1)
        Return
      End If
      Dim section As Section = Story.Section
      If section.Body IsNot Story Then Throw New COMException("A section break cannot be put in a header.")
      Dim rest As New Story()
      rest.Text.Append(Story.Text.ToString(s, Story.Text.Length - s))
      For Each shape As InlineShape In Story.Shapes.Where(Function(sh) sh.Position >= s).ToList()
        Story.Shapes.Remove(shape)
        shape.Position -= s
        rest.Shapes.Add(shape)
      Next
      Story.Text.Length = s
      Dim setup As PageSetup = section.PageSetup
      Dim added As New Section(section.Doc, rest, New PageSetup With {.Orientation = setup.Orientation, .LeftMargin = setup.LeftMargin, .RightMargin = setup.RightMargin})
      section.Doc.SectionList.Insert(section.Doc.SectionList.IndexOf(section) + 1, added)
      added.Headers(WdHeaderFooterIndex.wdHeaderFooterPrimary).LinkToPrevious = True
      SetSpan(s, s)
    End Sub

    Public Sub [Select]()
      Dim doc As Document = Story.Section.Doc
      doc.App.Sel.MoveTo(Me)
    End Sub

    Public ReadOnly Property Fields As Fields
      Get
        Return New Fields()
      End Get
    End Property

    ''' <summary>The pictures inside the range, in order.</summary>
    Public ReadOnly Property InlineShapes As InlineShapes
      Get
        Dim s As Integer = Start, e As Integer = [End]
        Return New InlineShapes(Story.Shapes.Where(Function(sh) sh.Position >= s AndAlso sh.Position <= e).OrderBy(Function(sh) sh.Position).ToList())
      End Get
    End Property
  End Class

  Public Class Fields
    ''' <summary>Puts the field in place of the range, shown as its code, e.g. "{ PAGE }".</summary>
    Public Function Add(Range As Range, Optional Type As Object = Nothing, Optional Text As Object = Nothing, Optional PreserveFormatting As Object = Nothing) As Field
      ' Word shows a field's result, such as the page number, rather than its code, and for a PAGE
      ' field adds Text as switches. Here Text is dropped for PAGE and used as the whole code
      ' otherwise.
      Dim code As String = If(Not IsMissing(Type) AndAlso CInt(Type) = WdFieldType.wdFieldPage, "PAGE", If(IsMissing(Text), "", CStr(Text)))
      Range.Text = "{ " & code & " }"
      Return New Field()
    End Function
  End Class

  Public Class Field
  End Class

  Public Class InlineShapes
    Private ReadOnly list_ As List(Of InlineShape)

    Friend Sub New(list As List(Of InlineShape))
      list_ = list
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return list_.Count
      End Get
    End Property

    ''' <summary>1-based.</summary>
    Public Function Item(Index As Integer) As InlineShape
      If Index < 1 OrElse Index > list_.Count Then Throw New COMException("The requested member of the collection does not exist.")
      Return list_(Index - 1)
    End Function
  End Class

  ''' <summary>A pasted picture: where it sits and its scale.</summary>
  Public Class InlineShape
    Friend Position As Integer
    ''' <summary>
    ''' The scale values are only stored here and change nothing, whereas Word resizes the picture.
    ''' </summary>
    Public Property ScaleHeight As Single = 100
    Public Property ScaleWidth As Single = 100
  End Class

  Public Class Selection
    Private range_ As Range

    Friend Sub MoveTo(r As Range)
      range_ = New Range(r.Story, r.Start, r.End)
    End Sub

    ''' <summary>Puts in the cells Excel last copied, as rows of tab-separated values, with a picture mark before them.</summary>
    Public Sub Paste()
      Dim values As Object(,) = CopiedValues
      If values Is Nothing Then Throw New COMException("The Clipboard is empty or not valid.")
      Dim lines As New List(Of String)
      For i As Integer = 0 To values.GetLength(0) - 1
        Dim cells As New List(Of String)
        For j As Integer = 0 To values.GetLength(1) - 1
          cells.Add(If(values(i, j) Is Nothing, "", values(i, j).ToString()))
        Next
        lines.Add(String.Join(vbTab, cells))
      Next
      Dim s As Integer = range_.Start
      range_.Text = String.Join(vbCr, lines)
      range_.Story.Shapes.Add(New InlineShape With {.Position = s})
      range_.Collapse(WdCollapseDirection.wdCollapseEnd)
    End Sub

    Public Sub TypeParagraph()
      range_.Text = vbCr
      range_.Collapse(WdCollapseDirection.wdCollapseEnd)
    End Sub
  End Class

  ''' <summary>Word's window: the document's text and a Save As command.</summary>
  Friend Class DocumentWindow
    Inherits System.Windows.Forms.Form

    Friend Sub New(doc As Document)
      Text = "Word"
      Width = 800 : Height = 600
      Dim box As New System.Windows.Forms.TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = System.Windows.Forms.ScrollBars.Both,
        .Dock = System.Windows.Forms.DockStyle.Fill, .WordWrap = False, .Text = doc.AllText()}
      Dim menu As New System.Windows.Forms.MenuStrip()
      menu.Items.Add("Save &As...", Nothing, Sub()
                                                Using dlg As New System.Windows.Forms.SaveFileDialog()
                                                  If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then doc.SaveAs2(dlg.FileName)
                                                End Using
                                              End Sub)
      Controls.Add(box)
      Controls.Add(menu)
    End Sub
  End Class
End Namespace
