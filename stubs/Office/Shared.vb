' Stand-in for Office: helpers shared by the Excel and Word stand-ins (errors, copied cells,
' cell references, STA threads for dialogs, the caller's message loop).
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Threading

Friend Module OfficeShared
  ''' <summary>What Range.Copy / CopyPicture last copied: the cells' values, 0-based.</summary>
  Friend CopiedValues As Object(,)

  Friend Function Fail(message As String) As COMException
    Return New COMException(message, &H800A03EC)
  End Function

  Friend Function IsMissing(value As Object) As Boolean
    Return value Is Nothing OrElse TypeOf value Is System.Reflection.Missing
  End Function

  Friend Function ColumnName(col As Integer) As String
    Dim s As String = ""
    While col > 0
      Dim m As Integer = (col - 1) Mod 26
      s = ChrW(65 + m) & s
      col = (col - 1) \ 26
    End While
    Return s
  End Function

  Private ReadOnly A1Ref As New Regex("^\$?([A-Za-z]{1,3})\$?(\d+)$")
  Private ReadOnly R1C1Ref As New Regex("^R(\d+)C(\d+)$", RegexOptions.IgnoreCase)

  ''' <summary>Parses "A1", "$B$2", "R5C3" (one cell) into row and column; False if not a cell reference.</summary>
  Friend Function ParseCell(text As String, ByRef row As Integer, ByRef col As Integer) As Boolean
    Dim m As Match = A1Ref.Match(text.Trim())
    If m.Success Then
      col = 0
      For Each ch As Char In m.Groups(1).Value.ToUpperInvariant()
        col = col * 26 + (AscW(ch) - 64)
      Next
      row = Integer.Parse(m.Groups(2).Value)
      Return row >= 1 AndAlso col <= 16384
    End If
    m = R1C1Ref.Match(text.Trim())
    If m.Success Then
      row = Integer.Parse(m.Groups(1).Value)
      col = Integer.Parse(m.Groups(2).Value)
      Return row >= 1 AndAlso col >= 1
    End If
    Return False
  End Function

  ''' <summary>Parses "A1" or "A1:C5" (or R1C1 forms) into a rectangle; False if not a reference.</summary>
  Friend Function ParseArea(text As String, ByRef r1 As Integer, ByRef c1 As Integer, ByRef r2 As Integer, ByRef c2 As Integer) As Boolean
    Dim parts() As String = text.Split(":"c)
    If parts.Length > 2 OrElse Not ParseCell(parts(0), r1, c1) Then Return False
    If parts.Length = 1 Then
      r2 = r1 : c2 = c1
    ElseIf Not ParseCell(parts(1), r2, c2) Then
      Return False
    End If
    Dim lo As Integer = Math.Min(r1, r2), hi As Integer = Math.Max(r1, r2)
    r1 = lo : r2 = hi
    lo = Math.Min(c1, c2) : hi = Math.Max(c1, c2)
    c1 = lo : c2 = hi
    Return True
  End Function

  ''' <summary>Splits "='Sheet Name'!R5C3" or "=Sheet!$A$1:$B$2" into sheet name and area text.</summary>
  Friend Function SplitReference(refersTo As String, ByRef sheetName As String, ByRef area As String) As Boolean
    Dim s As String = refersTo.Trim()
    If s.StartsWith("=") Then s = s.Substring(1)
    Dim bang As Integer = s.LastIndexOf("!"c)
    If bang < 1 Then Return False
    sheetName = s.Substring(0, bang)
    If sheetName.StartsWith("'") AndAlso sheetName.EndsWith("'") AndAlso sheetName.Length >= 2 Then
      sheetName = sheetName.Substring(1, sheetName.Length - 2).Replace("''", "'")
    End If
    area = s.Substring(bang + 1)
    Return True
  End Function

  Friend Function QuoteSheet(name As String) As String
    If Regex.IsMatch(name, "^[A-Za-z_][A-Za-z0-9_.]*$") Then Return name
    Return "'" & name.Replace("'", "''") & "'"
  End Function

  ''' <summary>
  ''' True when this thread runs a message loop: a shown window lives on it. (Mono's
  ''' Application.MessageLoop answers False inside a running loop.)
  ''' </summary>
  Friend Function HasMessageLoop() As Boolean
    Do
      Try
        Return System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Any(Function(f) f.Visible AndAlso Not f.InvokeRequired)
      Catch ex As InvalidOperationException
        ' another thread opened or closed a window meanwhile
      End Try
    Loop
  End Function

  ''' <summary>Runs f on an STA thread (the calling one if it is STA), as WinForms dialogs need.</summary>
  Friend Function RunSta(Of T)(f As Func(Of T)) As T
    If Thread.CurrentThread.GetApartmentState() = ApartmentState.STA Then Return f()
    Dim result As T = Nothing
    Dim err As Exception = Nothing
    Dim th As New Thread(Sub()
                           Try
                             result = f()
                           Catch ex As Exception
                             err = ex
                           End Try
                         End Sub)
    th.SetApartmentState(ApartmentState.STA)
    th.Start()
    th.Join()
    If err IsNot Nothing Then Throw err
    Return result
  End Function
End Module
