Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports System.Xml.XPath
Imports VBAdaptor.pvXml
Imports VBAdaptor.globalData
Imports VBAdaptor.PcmTypes

''' <summary>
''' As a Module, every member is shared and can be called unqualified from the rest of the project.
''' It declares no fields, so all state is either passed in by the caller or kept in the
''' ValidationData singleton.
''' </summary>
Public Module pvUtilities


#Region "excel methods"
  ''' <summary>
  ''' A helper to safely release a Excel COM interop object
  ''' Note should call this in combination with a GC.Collect in order to guarantee no hanging references
  ''' </summary>
  ''' <typeparam name="ComType"></typeparam>
  ''' <param name="rcw"></param>
  ''' <remarks></remarks>
  Public Sub ReleaseAnyComObject(Of ComType)(ByRef rcw As ComType)
    ' The caller's variable is passed ByRef and is cleared before the release, so after the call
    ' it is Nothing whether or not it held a COM object. ReleaseComObject lowers the wrapper's
    ' reference count by one, so an object fetched several times may stay alive until its other
    ' references are released as well.
    Try
      If Not rcw Is Nothing Then
        ' A value that is not a COM object, such as a managed dialog, is not released; it is only
        ' cleared.
        If System.Runtime.InteropServices.Marshal.IsComObject(rcw) Then
          Dim toRelease As ComType = rcw
          rcw = Nothing
          System.Runtime.InteropServices.Marshal.ReleaseComObject(toRelease)
        End If
      End If
    Finally
      ' Runs even when the release throws, so the caller never keeps a reference to a wrapper that
      ' may already be released.
      If Not rcw Is Nothing Then
        rcw = Nothing
      End If
    End Try
  End Sub
  ''' <summary>
  ''' A function to release an Excel interop object in much the same way as the above procedure
  ''' with the difference that it uses FinalReleaseComObject
  ''' rather than the RCW being decreased, it is set to zero
  ''' This is likely to be less safe - use with caution
  ''' </summary>
  ''' <typeparam name="ComType"></typeparam>
  ''' <param name="rcw"></param>
  ''' <remarks></remarks>
  Public Sub FinalReleaseAnyComObject(Of ComType)(ByRef rcw As ComType)
    ' Same pattern as ReleaseAnyComObject, but FinalReleaseComObject drops the wrapper count to
    ' zero at once. Any other variable in the process that still holds the same wrapper can then
    ' no longer be used to call the object.
    Try
      If Not rcw Is Nothing Then
        If System.Runtime.InteropServices.Marshal.IsComObject(rcw) Then
          Dim toRelease As ComType = rcw
          rcw = Nothing
          System.Runtime.InteropServices.Marshal.FinalReleaseComObject(toRelease)
        End If
      End If
    Finally
      If Not rcw Is Nothing Then
        rcw = Nothing
      End If
    End Try
  End Sub


  Public Sub GotoSheet(ByRef _sheet As Microsoft.Office.Interop.Excel.Worksheet)
    _sheet.Activate()
  End Sub

  Public Sub CloseWkbk(ByVal _saveFlag As Boolean, ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook)
    If Not _wkbk Is Nothing Then
      ' Close receives the flag as its SaveChanges argument: True saves to the workbook's own file
      ' and False discards the edits. A Nothing workbook is ignored.
      _wkbk.Close(_saveFlag)
    End If
  End Sub

  Public Sub CloseAllWkbks(ByVal _saveFlag As Boolean, ByRef _xlApp As Microsoft.Office.Interop.Excel.Application)
    Dim wkbk As Microsoft.Office.Interop.Excel.Workbook = Nothing
    Try
      If Not _xlApp Is Nothing Then
        ' Workbooks indexing is 1-based, and each Close removes a workbook and shifts the later
        ' indexes down. The loop therefore walks from the last index down to 1: with three
        ' workbooks the order is 3, 2, 1, whereas counting up would skip entries.
        For i As Integer = _xlApp.Workbooks.Count To 1 Step -1
          wkbk = _xlApp.Workbooks.Item(i)
          CloseWkbk(_saveFlag, wkbk)
        Next
      End If
    Finally
      ' Releases the wrapper left in the loop variable, after the loop or after a failure. With a
      ' Nothing application it is still Nothing, which ReleaseAnyComObject accepts.
      ReleaseAnyComObject(wkbk)
    End Try
  End Sub


  Public Function CheckAndOpenWorkbook(ByVal _workbookname As String, ByVal _readOnly As Boolean, ByRef _xlApp As Microsoft.Office.Interop.Excel.Application) As Microsoft.Office.Interop.Excel.Workbook
    Dim wkbk As Microsoft.Office.Interop.Excel.Workbook = Nothing
    Try
      ' Returns Nothing instead of throwing when the application is Nothing or the path names no
      ' existing file, so callers need to test the result.
      If (Not _xlApp Is Nothing) AndAlso (System.IO.File.Exists(_workbookname)) Then
        wkbk = _xlApp.Workbooks.Open(_workbookname, ReadOnly:=_readOnly)
      End If
    Catch ex As Exception
      ' If Open fails, any wrapper obtained so far is released before the exception goes back to
      ' the caller.
      ReleaseAnyComObject(wkbk)
      Throw ex
    End Try
    Return wkbk
  End Function


  ''' <summary>
  ''' A Sub to check the dimensions of an excel.range (on an excel.sheet) to ensure that it matches
  ''' the global COSMOS value
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Function CheckGlobalValues(Of T)(ByVal _rng(,) As T, ByVal _total As Integer, ByVal _things As String, ByVal _sheetName As String, ByVal _callingProcedure As String, ByVal _byRows As Boolean) As Boolean
    '' if the excel.range does not match the global value, this Sub raises an exception
    '' which will be reported back to the user
    Dim result As Boolean = True
    ' The function never returns False: every mismatch throws, so the Boolean is always True when
    ' the call returns. With _byRows True the count compared is dimension 0, the rows; otherwise
    ' it is dimension 1, the columns, even though the variable is called colCount.
    Dim errorMessage As String = ""
    If _rng IsNot Nothing Then
      Dim colCount As Integer
      If _byRows Then
        colCount = _rng.GetLength(0)
      Else
        colCount = _rng.GetLength(1)
      End If
      ' Example: a 10 by 3 array checked against 10 by rows passes. Checked against 4 by columns,
      ' it throws with the message 'Number of <things> (3) in <procedure>() of <sheet> does not
      ' match global value: 4'.
      If colCount <> _total Then
        result = False
        errorMessage = "Number of " & _things & " (" & colCount & ") in " & _callingProcedure & "() of " & _sheetName & " does not match global value: " & _total
      End If
    Else
      result = False
      ' A Nothing array is treated as a failure and gets a generic message.
      errorMessage = "Not valid excel.range"
    End If
    If Not result Then
      Throw New Exception(errorMessage)
    End If
    Return result
  End Function

  ''' <summary>
  ''' Takes a known start cell, plus row and column dimensions and returns a 2D object array 
  ''' </summary>
  ''' <param name="_wksh"></param>
  ''' <param name="_startCell"></param>
  ''' <param name="_numRows"></param>
  ''' <param name="_numCols"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function GetData(ByRef _wksh As Microsoft.Office.Interop.Excel.Worksheet, ByRef _startCell As Microsoft.Office.Interop.Excel.Range, _
                           ByVal _numRows As Integer, ByVal _numCols As Integer, ByVal _fixedSize As Boolean) As Object(,)
    ' Returns the raw Range.Value array, which is 1-based in both dimensions for a multi-cell
    ' range, while the single-cell branch builds a 0-based 1 by 1 array.
    ' ConvertObjectToZeroBasedArray makes both shapes the same for the public overloads.
    Dim endCell As Microsoft.Office.Interop.Excel.Range = Nothing
    Dim rngValues(,) As Object = Nothing
    Dim wksh As Microsoft.Office.Interop.Excel.Worksheet = Nothing
    ' The size checks run before the Try, so bad counts throw without touching Excel.
    If _numRows < 1 Then
      Throw New Exception("Negative/Zero number rows")
    End If
    If _numCols < 1 Then
      Throw New Exception("Negative/Zero number columns")
    End If
    Try
      wksh = _wksh
      ' A single cell's Value is a scalar rather than an array, so it is wrapped by hand into a
      ' 0-based 1 by 1 array.
      If _numRows = 1 And _numCols = 1 Then
        ReDim rngValues(0, 0)
        rngValues(0, 0) = _startCell.Value
      Else
        If _fixedSize Then
          ' Fixed size gives exactly _numRows by _numCols cells from the start cell: from B2 with
          ' 3 rows and 2 columns the range is B2:C4.
          endCell = wksh.Range(_startCell, _startCell.Offset(_numRows - 1, _numCols - 1))
        Else
          ' In variable size the counts only choose the scan direction, and Range.End finds the
          ' extent by stopping at the edge of the contiguous non-empty block, as Ctrl+arrow does.
          ' One row scans right, one column scans down, and anything else scans down and then
          ' right from the bottom cell.
          If _numRows = 1 Then
            endCell = wksh.Range(_startCell, _startCell.End(Microsoft.Office.Interop.Excel.XlDirection.xlToRight))
          ElseIf _numCols = 1 Then
            endCell = wksh.Range(_startCell, _startCell.End(Microsoft.Office.Interop.Excel.XlDirection.xlDown))
          Else
            endCell = wksh.Range(_startCell, _startCell.End(Microsoft.Office.Interop.Excel.XlDirection.xlDown).End(Microsoft.Office.Interop.Excel.XlDirection.xlToRight))
          End If
        End If
        ' The ReDim is replaced at once by the array Excel returns, so the final bounds are those
        ' of Range.Value: 1 to rows and 1 to columns.
        ReDim rngValues(endCell.Rows.Count, endCell.Columns.Count)
        rngValues = CType(endCell.Value, Object(,))
      End If
    Catch ex As Exception
      If Not rngValues Is Nothing Then
        rngValues = Nothing
      End If
      Throw ex
    Finally
      ' Only the range built here is released; the start cell and the worksheet stay with the
      ' caller.
      ReleaseAnyComObject(endCell)
    End Try
    Return rngValues

  End Function

  Public Function ConvertObjectToZeroBasedArray(Of T)(ByVal _obj(,) As Object, Optional ByVal _emptyValue As Object = Nothing) As T(,)
    '' a procedure to convert a 2D object array (eg. from an XXX.Value command)
    '' to a T-type array (ZERO-indexed)
    ''        or a non-zero indexed 2D array into a ZERO-indexed 2D array
    '' we take an optional variable "_emptyValue" - which would usually be Nothing
    '' (other types **might** be a string "NA" or some other representation of emptyness)
    '' return a ZERO-indexed array (ie. lbound(1) and lbound(2) always equal to ZERO)
    '' dimension 1 has length (ubound(_obj,1) - lbound(_obj,1) + 1)
    '' dimension 2 has length (ubound(_obj,2) - lbound(_obj,2) + 1)
    Dim lbound1 As Integer = LBound(_obj, 1)
    Dim ubound1 As Integer = UBound(_obj, 1)
    Dim lbound2 As Integer = LBound(_obj, 2)
    Dim ubound2 As Integer = UBound(_obj, 2)


    ' Example: an Excel value array with bounds 1..3 and 1..2 gives a T array with bounds 0..2 and
    ' 0..1, and element (0,0) is taken from (1,1).
    Dim rngVals((ubound1 - lbound1), (ubound2 - lbound2)) As T
    For i As Integer = 0 To ubound1 - lbound1
      For j As Integer = 0 To ubound2 - lbound2
        Dim val As Object = _obj(i + lbound1, j + lbound2)
        ' Only Nothing counts as empty. An empty string is passed to the conversion unchanged.
        If val Is Nothing Then
          val = _emptyValue
        End If
        rngVals(i, j) = CType(val, T)
      Next
    Next
    Return rngVals
  End Function
  
  Public Function Convert2dArrayToMultiDimentionalArray(Of T)(ByVal _array As T()()) As T(,)
    ' Copies a jagged array into a rectangular one whose width is taken from the first inner
    ' array. Every inner array needs at least that many elements, longer ones are cut to that
    ' width, and an empty outer array fails on the first-row lookup. Both levels are indexed from
    ' 0, as .NET arrays are.
    Dim lbound1 As Integer = LBound(_array, 1)
    Dim ubound1 As Integer = UBound(_array, 1)
    Dim lbound2 As Integer = LBound(_array(0), 1)
    Dim ubound2 As Integer = UBound(_array(0), 1)
    Dim rngVals((ubound1 - lbound1), (ubound2 - lbound2)) As T
    For i As Integer = 0 To ubound1 - lbound1
      For j As Integer = 0 To ubound2 - lbound2
        rngVals(i, j) = _array(i)(j)
      Next
    Next
    Return rngVals
  End Function

  Public Function GetData(Of T)(ByRef _wksh As Microsoft.Office.Interop.Excel.Worksheet, _
                                ByRef _startCell As Microsoft.Office.Interop.Excel.Range, _
                                ByVal _numRows As Integer, ByVal _numCols As Integer, _
                                Optional ByVal _fixedSize As Boolean = True, _
                                Optional ByVal _emptyValue As Object = Nothing) As T(,)
    ' Reads through the private GetData and converts to a zero-based T array in one step.
    ' _fixedSize defaults to True here, so the counts give the exact size unless the caller asks
    ' for a scan. _emptyValue replaces cells whose Value is Nothing.
    Dim resizedData(,) As T = Nothing
    Try
      resizedData = ConvertObjectToZeroBasedArray(Of T)(GetData(_wksh, _startCell, _numRows, _numCols, _fixedSize), _emptyValue)
    Catch ex As Exception
      If Not resizedData Is Nothing Then
        resizedData = Nothing
      End If
      Throw ex
    End Try
    Return resizedData
  End Function

  ''' <summary>
  ''' Automatically handles error where errant startCellRef is passed
  ''' </summary>
  ''' <typeparam name="T"></typeparam>
  ''' <param name="_wksh"></param>
  ''' <param name="_startCellRef"></param>
  ''' <param name="_numRows"></param>
  ''' <param name="_numCols"></param>
  ''' <param name="_fixedSize"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetData(Of T)(ByRef _wksh As Microsoft.Office.Interop.Excel.Worksheet, _
                                ByRef _startCellRef As String, _
                                ByVal _numRows As Integer, ByVal _numCols As Integer, _
                                ByVal _fixedSize As Boolean) As T(,)
    ' Resolves the text reference on the given sheet first, so a malformed address fails inside
    ' Worksheet.Range and is rethrown with the reference named in the message. This overload
    ' passes no empty value, so blank cells stay Nothing until the conversion to T.
    Dim resizedData(,) As T = Nothing
    Try
      Dim rngStartCell As Microsoft.Office.Interop.Excel.Range = _wksh.Range(_startCellRef)
      resizedData = ConvertObjectToZeroBasedArray(Of T)(GetData(_wksh, rngStartCell, _numRows, _numCols, _fixedSize))
    Catch ExComErr1 As System.Runtime.InteropServices.COMException
      If Not resizedData Is Nothing Then
        resizedData = Nothing
      End If
      ' The name of the failing method tells a bad address apart from other COM errors; those
      ' other errors are rethrown unchanged.
      If ExComErr1.TargetSite.Name = "get_Range" Then
        ' The 'range' cannot be set - an issue with a _startCell amendment? - report it meaningfully!
        Throw New System.Runtime.InteropServices.COMException("Unknown excel cell reference: " & _startCellRef, ExComErr1)
      Else
        Throw ExComErr1
      End If
    Catch ex As Exception
      If Not resizedData Is Nothing Then
        resizedData = Nothing
      End If
      Throw ex
    End Try
    Return resizedData
  End Function

  ''' <summary>
  ''' Wrapper function to get the data and then check it meets the global overall options values in 1 step
  ''' (This is now the preferred method in use)
  ''' </summary>
  ''' <typeparam name="T"></typeparam>
  ''' <param name="_wksh"></param>
  ''' <param name="_startCellRef"></param>
  ''' <param name="_testNumRows"></param>
  ''' <param name="_rowStr"></param>
  ''' <param name="_testNumCols"></param>
  ''' <param name="_colStr"></param>
  ''' <param name="_callingProcedure"></param>
  ''' <param name="_fixed"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetDataWithCheck(Of T)(ByRef _wksh As Microsoft.Office.Interop.Excel.Worksheet, ByRef _startCellRef As String, _
                                         ByVal _testNumRows As Integer, ByVal _rowStr As String, _
                                         ByVal _testNumCols As Integer, ByVal _colStr As String, _
                                         ByVal _callingProcedure As String, Optional ByVal _fixed As Boolean = False) As T(,)
    ' _fixed defaults to False, so by default the block is found by scanning from the start cell
    ' and the two checks then compare the scanned size with the expected counts. Example:
    ' expecting 5 rows and 3 columns but finding 6 filled rows throws 'Number of <rowStr> (6) …'.
    ' With _fixed True the read size already equals the counts, so the checks always pass.
    Dim resizedData(,) As T = Nothing
    Try
      resizedData = GetData(Of T)(_wksh, _startCellRef, _testNumRows, _testNumCols, _fixed)
      CheckGlobalValues(resizedData, _testNumRows, _rowStr, _wksh.Name, _callingProcedure, True) 'rows
      CheckGlobalValues(resizedData, _testNumCols, _colStr, _wksh.Name, _callingProcedure, False) 'columns
    Catch ex As Exception
      If Not resizedData Is Nothing Then
        resizedData = Nothing
      End If
      Throw ex
    End Try
    Return resizedData
  End Function

  Public Function Check1DArrays(Of T, U)(ByVal arr1() As T, ByVal arr2() As U) As Boolean
    ' Compares only the bounds, not the contents or the element types: {1,2} and {"a","b"} give
    ' True, while {1,2} and {1} give False.
    Dim result As Boolean = True
    If LBound(arr1, 1) <> LBound(arr2, 1) Then result = False
    If UBound(arr1, 1) <> UBound(arr2, 1) Then result = False
    Return result
  End Function
  Public Function TranspMatrix(Of T)(ByVal arr1(,) As T) As T(,)
    ' Assumes both dimensions start at 0, since the ReDim and the loops use 0 to UBound. A 2 by 3
    ' input gives a 3 by 2 output with (j,i) equal to (i,j); Nothing gives Nothing.
    Dim arr2(,) As T = Nothing
    If Not arr1 Is Nothing Then
      ReDim arr2(0 To UBound(arr1, 2), 0 To UBound(arr1, 1))
      For i As Integer = 0 To UBound(arr1, 1)
        For j As Integer = 0 To UBound(arr1, 2)
          arr2(j, i) = arr1(i, j)
        Next
      Next
    End If
    Return arr2
  End Function

  ''' <summary>
  ''' A procedure to copy the names of the first workbook into the second workbook
  ''' </summary>
  ''' <param name="_original"></param>
  ''' <param name="_copy"></param>
  ''' <remarks></remarks>
  Public Sub CopyNames(ByRef _original As Microsoft.Office.Interop.Excel.Workbook, ByRef _copy As Microsoft.Office.Interop.Excel.Workbook)
    ' Each name is added to the destination with the RefersTo formula text of the source name. The
    ' Count test only skips the loop for a workbook with no names.
    If (_original.Names.Count > 0) Then
      For Each someName As Microsoft.Office.Interop.Excel.Name In _original.Names
        _copy.Names.Add(someName.Name, someName.RefersTo)
      Next
    End If
  End Sub


  Public Sub ProtectBook(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByVal _password As String, ByVal _lock As Boolean)
    ' Sheets are handled first and the workbook structure last. Any exception is caught and
    ' dropped, so the call returns normally even when a sheet or the workbook could not be
    ' changed.
    Dim wksh As Microsoft.Office.Interop.Excel.Worksheet = Nothing
    Try
      For Each wksh In _wkbk.Worksheets
        ProtectSheet(wksh, _password, _lock)
      Next
      If _lock Then
        _wkbk.Protect(_password)
      Else
        _wkbk.Unprotect(_password)
      End If
    Catch

    Finally
      ReleaseAnyComObject(wksh)
    End Try
  End Sub

  Public Sub ProtectSheet(ByRef _wksh As Microsoft.Office.Interop.Excel.Worksheet, ByVal _password As String, ByVal _lock As Boolean)
    ' Hidden and very hidden sheets are left as they are. A visible sheet is always unprotected
    ' first, so locking applies protection again from an unprotected state with the given
    ' password.
    If _wksh.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible Then
      _wksh.Unprotect(_password)
      If _lock Then
        _wksh.Protect(_password)
      End If
    End If
  End Sub
#End Region

#Region "price engine data conversivion routines"

 
  Public Sub ConvertAlphaNumericIssuers(ByRef _issuers() As Object)
    '' takes the issuers column (1D array)
    '' where the issuer name is provided as a text string
    '' and converts to an integer 
    '' the basis for this conversion is the order in which the issuers are found on the assets sheet


    Dim result() As Object = New Object(_issuers.GetLength(0) - 1) {}
    ' Maps each distinct issuer text to its number. The map lives only for this call, so numbering
    ' restarts at 1 every time.
    Dim issuerNames As New Dictionary(Of String, Integer)

    Dim nextIntegrer As Integer = 1
    Dim nextRowInIssuers As Integer = 0
    ' Numbers are given in order of first appearance, starting at 1: {"B","A","B","C"} becomes
    ' {1,2,1,3}. Keys are the ToString text, so the number 1 and the string "1" share a number,
    ' and an element that is Nothing throws on ToString.
    For Each issuer As Object In _issuers
      If Not issuerNames.ContainsKey(issuer.ToString) Then
        issuerNames.Add(issuer.ToString, nextIntegrer)
        nextIntegrer = nextIntegrer + 1
      End If
      result(nextRowInIssuers) = issuerNames(issuer.ToString)
      nextRowInIssuers = nextRowInIssuers + 1
    Next

    '' write the 1D object array back into the array from which it came
    result.CopyTo(_issuers, 0)

  End Sub

#End Region

#Region "PV data validation routines"
  ''' <summary>
  ''' Returns the fail flag the validators use: False when blanks are allowed, True when they are
  ''' not. A non-empty replacement is written through the ByRef argument, which callers pass
  ''' straight from their data array, so the blank cell in that array takes the replacement text. An
  ''' empty replacement leaves the blank unchanged.
  ''' </summary>
  Public Function CheckBlanksAllowed(ByRef _check As Object, ByVal _blanksAllowed As Boolean, Optional ByVal _blankReplacementValue As String = "") As Boolean
    Dim result As Boolean = True
    If (_blanksAllowed) Then
      If (_blankReplacementValue <> "") Then
        _check = _blankReplacementValue
      End If
      result = False
    End If
    Return result
  End Function

  Public Function CheckPortfolioStringInput(ByRef _check As Object, ByVal _allowedValues As List(Of String), _
                                            ByVal _blanksAllowed As Boolean, Optional ByVal _blankReplacementValue As String = "") As Boolean
    ' Works like BadPortfolioStringInput but records no cell. The text is trimmed and lower-cased
    ' before the lookup, so the allowed list has to hold lower-case entries: ' AAA ' is looked up
    ' as 'aaa'. A value not found keeps the initial True.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
      Else
        If _check.ToString = "" Then
          fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
        Else
          Dim _checkString As String = LCase(Trim(_check.ToString))
          If _allowedValues.Contains(_checkString) Then
            fail = False
          End If
        End If
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  Public Function BadPortfolioStringInput(ByRef _check As Object, ByVal _coord As XlCoordinate, ByVal _allowedValues As List(Of String), _
                                          ByVal _blanksAllowed As Boolean, ByRef _badCells As Collection, Optional ByVal _blankReplacementValue As String = "") As Boolean
    ' Nothing and empty text are blanks. Whitespace-only text is not a blank: it trims to an empty
    ' string and fails unless the list contains one. Each failing coordinate is appended to
    ' _badCells, which callers later slice into reports starting from a saved position.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
      Else
        If _check.ToString = "" Then
          fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
        Else
          Dim _checkString As String = LCase(Trim(_check.ToString))
          If _allowedValues.Contains(_checkString) Then
            fail = False
          End If
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function
  ' #Data Validation CR 1262 start
  Public Function BadPortfolioStringInputCaseSens(ByRef _check As Object, ByVal _coord As XlCoordinate, ByVal _allowedValues As List(Of String), _
                                                  ByVal _blanksAllowed As Boolean, ByRef _badCells As Collection, Optional ByVal _blankReplacementValue As String = "") As Boolean
    ' Unlike BadPortfolioStringInput, the text is neither trimmed nor lower-cased, so neither
    ' 'aaa' nor ' AAA' matches an allowed 'AAA'.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
      Else
        If _check.ToString() = "" Then
          fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
        Else
          Dim _checkString = _check.ToString()
          If _allowedValues.Contains(_checkString) Then
            fail = False
          End If
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  ' #Data Validation CR 1262 End
  Public Function BadPortfolioStringValueInput(ByRef _check As Object, ByVal _coord As XlCoordinate, ByVal _allowedValues As String, _
                                               ByVal _blanksAllowed As Boolean, ByRef _badCells As Collection, Optional ByVal _blankReplacementValue As String = "") As Boolean
    ' Checks against one allowed value instead of a list, trimming and lower-casing both sides, so
    ' ' Issuer ' equals 'issuer'.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
      Else
        If _check.ToString = "" Then
          fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
        Else
          If LCase(Trim(_check.ToString)) = LCase(Trim(_allowedValues)) Then
            fail = False
          End If
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function


  Public Function BadPortfolioIntInput(ByRef _check As Object, ByVal _coord As XlCoordinate, ByVal _allowedValues As List(Of Integer), _
                                       ByVal _blanksAllowed As Boolean, ByRef _badCells As Collection, Optional ByVal _blankReplacementValue As Integer = -9999) As Boolean
    ' Only Nothing is a blank here; an empty string reaches IsNumeric, fails it and is recorded.
    ' -9999 is the marker for 'no replacement', so -9999 itself can never be written as a
    ' replacement.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        If _blanksAllowed Then
          If _blankReplacementValue <> -9999 Then
            _check = _blankReplacementValue
          End If
          fail = False
        End If
      Else
        ' A value passes when it is numeric, lies within 1e-9 of a whole number and that whole
        ' number is in the list. With 3 listed, 3 and 3.0000000001 pass as 3, while 3.5 fails.
        ' CInt throws OverflowException outside the Integer range, and the exception is rethrown.
        ' The inner And evaluates the list lookup even for a value that is not whole.
        If IsNumeric(_check) AndAlso (Math.Abs(CType(_check, Double) - Math.Truncate(CType(_check, Double))) < 0.000000001 And _allowedValues.Contains(CInt(_check))) Then  '(int)
          fail = False
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  Public Function CheckIntInput(ByRef _check As Object, ByVal _coord As XlCoordinate, ByVal _blanksAllowed As Boolean, _
                                ByRef _badCells As Collection,
                                Optional ByVal _minVal As Long = -9999, Optional ByVal _maxVal As Long = -9999, Optional ByVal _blankReplacementValue As Integer = -9999) As Boolean
    ' -9999 marks an absent bound for _minVal and _maxVal and an absent replacement, so a real
    ' bound of -9999 cannot be expressed. The bounds that are given are inclusive. With _minVal 0
    ' and no maximum, 0 and 12 pass, -1 fails, and 2.5 fails the whole-number test before any
    ' bound is checked.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        If _blanksAllowed Then
          If _blankReplacementValue <> -9999 Then
            _check = _blankReplacementValue
          End If
          fail = False
        End If
      Else
        If IsNumeric(_check) AndAlso Math.Abs(CType(_check, Double) - Math.Truncate(CType(_check, Double))) < 0.000000001 Then   '(int)
          If _minVal = -9999 And _maxVal = -9999 Then
            fail = False
          ElseIf _minVal = -9999 Then
            If CInt(_check) <= _maxVal Then
              fail = False
            End If
          ElseIf _maxVal = -9999 Then
            If CInt(_check) >= _minVal Then
              fail = False
            End If
          Else
            If CInt(_check) >= _minVal And CInt(_check) <= _maxVal Then
              fail = False
            End If
          End If
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  Public Function BadPortfolioNumericInput(ByRef _check As Object, ByVal _coord As XlCoordinate, ByRef _badCells As Collection, ByVal _blanksAllowed As Boolean, _
                                           Optional ByVal _minVal As Double = -9999, Optional ByVal _maxVal As Double = -9999, Optional ByVal _blankReplacementValue As Double = -9999) As Boolean
    ' Same blank and bound rules as CheckIntInput, but on Double values and without a whole-number
    ' test. ValidateAssetOutputsHelper passes the bounds 0 and 1, so 0, 0.35 and 1 pass and 1.2
    ' fails.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        If _blanksAllowed Then
          If _blankReplacementValue <> -9999 Then
            _check = _blankReplacementValue
          End If
          fail = False
        End If
      Else
        If IsNumeric(_check) Then
          If _minVal = -9999 And _maxVal = -9999 Then
            fail = False
          ElseIf _minVal = -9999 Then
            If CDbl(_check) <= _maxVal Then
              fail = False
            End If
          ElseIf _maxVal = -9999 Then
            If CDbl(_check) >= _minVal Then
              fail = False
            End If
          Else
            If CDbl(_check) >= _minVal And CDbl(_check) <= _maxVal Then
              fail = False
            End If
          End If
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  Public Function CheckNumericEqual(ByRef _check As Object, ByVal _coord As XlCoordinate, ByRef _badCells As Collection, ByVal _val1 As Double) As Boolean
    ' The tolerance is relative to the cell value: 1e-7 of its magnitude. A cell of 0.25 compared
    ' with 0.25000002 differs by 2e-8, which is below 2.5e-8, so it passes; a cell of 0 needs an
    ' exact 0. Nothing always fails, because this check has no blank allowance.
    Dim fail As Boolean = True
    Try
      If (Not (_check Is Nothing)) AndAlso (IsNumeric(_check) And IsNumeric(_val1)) Then
        Dim relativeDifference As Double = Math.Abs(CDbl(_check) * 0.0000001)
        If Math.Abs(CDbl(_check) - _val1) <= relativeDifference Then
          fail = False
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  Public Function BadPortfolioAssetID(ByRef _check As Object, ByVal _coord As XlCoordinate, ByRef _badCells As Collection, _
                                      ByVal _blanksAllowed As Boolean, ByRef _disallowedValues As List(Of Integer), _
                                      Optional ByVal _minVal As Double = -9999, Optional ByVal _maxVal As Double = -9999, Optional ByVal _blankReplacementValue As Double = -9999) As Boolean
    ' After the range test, each value is rounded with CInt and must not already be in
    ' _disallowedValues. The caller passes that list for the whole column, and each accepted ID is
    ' added as it is seen, so the second occurrence of an ID is the one recorded. CInt rounds, so
    ' 1.4 and 0.6 both become 1 and count as duplicates. Blanks are not added to the list.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        If _blanksAllowed Then
          If _blankReplacementValue <> -9999 Then
            _check = _blankReplacementValue
          End If
          fail = False
        End If
      Else
        If IsNumeric(_check) Then
          If _minVal = -9999 And _maxVal = -9999 Then
            fail = False
          ElseIf _minVal = -9999 Then
            If CDbl(_check) <= _maxVal Then
              fail = False
            End If
          ElseIf _maxVal = -9999 Then
            If CDbl(_check) >= _minVal Then
              fail = False
            End If
          Else
            If CDbl(_check) >= _minVal And CDbl(_check) <= _maxVal Then
              fail = False
            End If
          End If
          If Not fail Then
            ''If _check is an integer array in the Portfolio
            If Not _disallowedValues.Contains(CInt(_check)) Then
              _disallowedValues.Add(CInt(_check))
            Else
              '' For non-unique values in an array
              fail = True
            End If
          End If
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  Public Function BadPortfolioStringID(ByRef _check As Object, ByVal _coord As XlCoordinate, ByRef _badCells As Collection, ByVal _blanksAllowed As Boolean, ByRef _disallowedValues As List(Of String), Optional ByVal _blankReplacementValue As String = "") As Boolean
    ' Any non-blank text passes the value test. Uniqueness uses the exact ToString text, so 'AB1',
    ' 'ab1' and 'AB1 ' are three different IDs. The ByRef list collects every accepted ID across
    ' calls.
    Dim fail As Boolean = True

    Try
      If _check Is Nothing Then
        fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
      Else
        If _check.ToString = "" Then
          fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
        Else
          fail = False
        End If
      End If
      If Not fail Then
        ''If _check is an integer array in the Portfolio
        If Not _disallowedValues.Contains(_check.ToString) Then
          _disallowedValues.Add(_check.ToString)
        Else
          '' For non-unique values in an array
          fail = True
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  Public Function BadPortfolioNumericIDList(ByRef _check As Object, ByVal _coord As XlCoordinate, ByRef _badCells As Collection, _
                                            ByVal _blanksAllowed As Boolean, ByRef _allowedValues As List(Of Integer), _
                                            Optional ByVal _minVal As Double = -9999, Optional ByVal _maxVal As Double = -9999, _
                                            Optional ByVal _blankReplacementValue As Double = -9999) As Boolean
    ' After the range test, the value rounded with CInt has to appear in _allowedValues. Unlike
    ' BadPortfolioAssetID, the list is only read, so repeated values are accepted.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        If _blanksAllowed Then
          If _blankReplacementValue <> -9999 Then
            _check = _blankReplacementValue
          End If
          fail = False
        End If
      Else
        If IsNumeric(_check) Then
          If _minVal = -9999 And _maxVal = -9999 Then
            fail = False
          ElseIf _minVal = -9999 Then
            If CDbl(_check) <= _maxVal Then
              fail = False
            End If
          ElseIf _maxVal = -9999 Then
            If CDbl(_check) >= _minVal Then
              fail = False
            End If
          Else
            If CDbl(_check) >= _minVal And CDbl(_check) <= _maxVal Then
              fail = False
            End If
          End If
          If Not fail Then
            If Not _allowedValues.Contains(CInt(_check)) Then
              fail = True
            End If
          End If
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function


  Public Function BadPortfolioStringIDList(ByRef _check As Object, ByVal _coord As XlCoordinate, ByRef _badCells As Collection, ByVal _blanksAllowed As Boolean, ByRef _allowedValues As List(Of String), Optional ByVal _blankReplacementValue As String = "") As Boolean
    ' Membership uses the exact ToString text, with no trimming or case folding, and the list is
    ' only read.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
      Else
        If _check.ToString = "" Then
          fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
        Else
          fail = False
        End If
      End If
      If Not fail Then
        If Not _allowedValues.Contains(_check.ToString) Then
          fail = True
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  Public Function BadPortfolioCheckStringInput(ByRef _check As Object, ByVal _coord As XlCoordinate, _
                                               ByVal _blanksAllowed As Boolean, _
                                               ByRef _badCells As Collection, Optional ByVal _blankReplacementValue As String = "") As Boolean
    ' Checks presence only: any non-empty text passes, and Nothing or empty text passes only when
    ' blanks are allowed.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
      Else
        If _check.ToString = "" Then
          fail = CheckBlanksAllowed(_check, _blanksAllowed, _blankReplacementValue)
        Else
          fail = False
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  Public Function BadPortfolioDateInput(ByRef _check As Object, ByVal _coord As XlCoordinate, ByRef _badCells As Collection, ByVal _blanksAllowed As Boolean, _
                                        Optional ByVal _minVal As Date = #1/1/1974#, Optional ByVal _maxVal As Date = #1/1/2090#, Optional ByVal _blankReplacementValue As Date = #1/1/1900#) As Boolean
    ' The default blank-replacement date also serves as the 'no bound' marker for both bounds,
    ' while the default bounds are real dates, so a call without bounds still checks both of them.
    ' The lower bound is exclusive and the upper one inclusive: a value equal to _minVal fails,
    ' and one equal to _maxVal passes.
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        If _blanksAllowed Then
          If _blankReplacementValue <> #1/1/1900# Then
            _check = _blankReplacementValue
          End If
          fail = False
        End If
      Else
        ' Any value CDate accepts counts as a date, including date text.
        If CheckIsDate(_check) Then
          '' Date Format Check
          If _minVal = #1/1/1900# And _maxVal = #1/1/1900# Then
            fail = False
          ElseIf _minVal = #1/1/1900# Then
            If CDate(_check) <= _maxVal Then
              fail = False
            End If
          ElseIf _maxVal = #1/1/1900# Then
            If CDate(_check) > _minVal Then
              fail = False
            End If
          Else
            If CDate(_check) > _minVal And CDate(_check) <= _maxVal Then
              fail = False
            End If
          End If
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  ''' <summary>
  ''' Differs from BadPortfolioDateInput in that a date after _maxVal is not a failure: it is
  ''' replaced by _maxVal in the caller's cell and passes. Only a date at or before _minVal fails.
  ''' All defaults are the marker date, so a call without bounds accepts any date.
  ''' </summary>
  Public Function BadInnerCdoDateInput(ByRef _check As Object, ByVal _coord As XlCoordinate, ByRef _badCells As Collection, ByVal _blanksAllowed As Boolean, _
                                        Optional ByVal _minVal As Date = #1/1/1900#, Optional ByVal _maxVal As Date = #1/1/1900#, Optional ByVal _blankReplacementValue As Date = #1/1/1900#) As Boolean
    Dim fail As Boolean = True
    Try
      If _check Is Nothing Then
        If _blanksAllowed Then
          If _blankReplacementValue <> #1/1/1900# Then
            _check = _blankReplacementValue
          End If
          fail = False
        End If
      Else
        If CheckIsDate(_check) Then
          '' Date Format Check
          If _minVal = #1/1/1900# And _maxVal = #1/1/1900# Then
            fail = False
          ElseIf _minVal = #1/1/1900# Then
            If CDate(_check) > _maxVal Then
              _check = _maxVal
            End If
            fail = False
          ElseIf _maxVal = #1/1/1900# Then
            If CDate(_check) > _minVal Then
              fail = False
            End If
          Else
            If CDate(_check) > _minVal Then
              If CDate(_check) > _maxVal Then
                _check = _maxVal
              End If
              fail = False
            End If
          End If
        End If
      End If
      If fail Then
        _badCells.Add(_coord)
      End If
    Catch ex As Exception
      fail = True
      Throw ex
    End Try
    Return fail
  End Function

  ''' <summary>
  ''' Checks a portfolio sheet's result columns, whose area names are _prefix and a column name: the
  ''' final and zero recovery ratings are listed ratings, PDs and recovery rates lie between 0 and 1,
  ''' the weighted average life and the expected loss are not negative. Blank cells (no run yet) pass.
  ''' </summary>
  Public Sub ValidateAssetOutputsHelper(ByRef _data As Object(,), ByVal _areas As Dictionary(Of String, CoordinatePair), ByVal _prefix As String, ByVal _numAssets As Integer, ByRef _badCoords As Collection)
    ' Mid with _prefix.Length + 1 strips the prefix from the area name: with prefix 'Ptf', the
    ' area 'PtfOneYearPDOut' selects the 'OneYearPDOut' case. Names that match no case are not
    ' checked. Each area is read down _numAssets rows from its top-left cell, and _data is indexed
    ' directly by those coordinates, so it has to cover them.
    For Each area As KeyValuePair(Of String, CoordinatePair) In _areas
      Dim c As Integer = area.Value.TopLeft.Col
      For ast As Integer = 0 To _numAssets - 1
        Dim r As Integer = area.Value.TopLeft.Row + ast
        Dim coord As New XlCoordinate(r, c)
        Select Case Mid(area.Key, _prefix.Length + 1)
          Case "FinalRatingStringOut", "ZeroRRRatingOut"
            ' The ratings list is compared with the trimmed, lower-cased cell text, and blanks
            ' pass without any replacement.
            BadPortfolioStringInput(_data(r, c), coord, globalData.ValidationData.Instance.GetFitchRatingsList, True, _badCoords)
          Case "OneYearPDOut", "WALPDOut", "TenYearPDOut", "BaseCaseRROut", "AAARROut", "AARROut", "ARROut", "BBBRROut", "BBRROut", "BRROut"
            BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True, 0, 1)
          Case "WeightedAverageMaturityOut", "ExpectedLoss" : BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True, 0)
          Case "DPAdustmentOut" : BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True)
        End Select
      Next
    Next
  End Sub

  ''' <summary>
  ''' Checks column _n of a correlation table: on every row whose name (column 0) is filled the value
  ''' must be a number strictly between -1 and 1 and not 0. Bad cells go into _badCells.
  ''' </summary>
  Public Sub ValidateCorrelationsHelper(ByRef _data As Object(,), ByVal _area As CoordinatePair, ByRef _badCells As Collection, ByVal _n As Integer)
    If _area Is Nothing Then Exit Sub
    ' The last row is clipped to the data array, so an area that reaches past the data is checked
    ' only as far as the data goes.
    For r As Integer = _area.TopLeft.Row To Math.Min(_area.BottomRight.Row, _data.GetUpperBound(0))
      ' Rows with a blank name cell are skipped. A filled name requires a value, because blanks
      ' are not allowed for it.
      If _data(r, _area.TopLeft.Col) IsNot Nothing AndAlso _data(r, _area.TopLeft.Col).ToString <> "" Then
        Dim c As Integer = _area.TopLeft.Col + _n
        If Not BadPortfolioNumericInput(_data(r, c), New XlCoordinate(r, c), _badCells, False, -1, 1) Then
          ' The range test accepts -1 to 1 inclusive, so the two ends and 0 are rejected in a
          ' second step. For example, 0.3 passes, 1 and 0 are recorded here, and 1.4 is already
          ' recorded by the range test, so each bad cell is added only once.
          If Math.Abs(CDbl(_data(r, c))) = 1 OrElse CDbl(_data(r, c)) = 0 Then
            _badCells.Add(New XlCoordinate(r, c))
          End If
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Compares column _n of a correlation table with the static table _tbl, row by row through the
  ''' name in column 0. _k picks the static value: 0 av, 1 sv, 2 cv, 3 pv. A named row missing from
  ''' the static table, or whose value differs, goes into _badCells.
  ''' </summary>
  Public Sub CheckStaticCorrelationsHelper(ByRef _data As Object(,), ByVal _area As CoordinatePair, ByRef _badCells As Collection, ByVal _n As Integer, ByVal _tbl As CEL(), ByVal _k As Integer)
    If _area Is Nothing Then Exit Sub
    ' The lookup table is keyed by trimmed, lower-cased name. For a repeated name the first entry
    ' wins, and entries without a name are left out.
    Dim byName As New Dictionary(Of String, CEL)
    If _tbl IsNot Nothing Then
      For Each cel As CEL In _tbl
        If cel IsNot Nothing AndAlso cel.s IsNot Nothing AndAlso Not byName.ContainsKey(LCase(Trim(cel.s))) Then
          byName.Add(LCase(Trim(cel.s)), cel)
        End If
      Next
    End If
    For r As Integer = _area.TopLeft.Row To Math.Min(_area.BottomRight.Row, _data.GetUpperBound(0))
      If _data(r, _area.TopLeft.Col) IsNot Nothing AndAlso _data(r, _area.TopLeft.Col).ToString <> "" Then
        Dim coord As New XlCoordinate(r, _area.TopLeft.Col + _n)
        Dim cel As CEL = Nothing
        ' The name on the sheet goes through the same trim and lower-casing, so ' Europe ' finds
        ' 'europe'. A name missing from the table is recorded at the value column.
        If byName.TryGetValue(LCase(Trim(_data(r, _area.TopLeft.Col).ToString)), cel) Then
          Dim staticValue As Decimal
          Select Case _k
            Case 0 : staticValue = cel.av
            Case 1 : staticValue = cel.sv
            Case 2 : staticValue = cel.cv
            Case Else : staticValue = cel.pv
          End Select
          ' The Decimal static value is converted to Double and compared with CheckNumericEqual's
          ' relative tolerance. Any _k other than 0, 1 or 2 selects pv.
          CheckNumericEqual(_data(r, coord.Col), coord, _badCells, CDbl(staticValue))
        Else
          _badCells.Add(coord)
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Checks one group of OCU cells (keys "OCURatingStress" &amp; _group and so on): the rating stress
  ''' holds a one-year PD (0 to 1), the stresses and thresholds are non-negative numbers, the minimum
  ''' number of issuers a whole number and the selection basis one of the listed bases. A blank cell
  ''' is left out of the XML and passes.
  ''' </summary>
  Public Sub ValidateOCUGroup(ByRef _data As Object(,), ByVal _areas As Dictionary(Of String, CoordinatePair), ByVal _group As String, ByRef _badCells As Collection)
    ' Each key is suffixed with _group to find its area, so group '2' looks up 'OCURatingStress2'
    ' and so on. Keys with no area are skipped, and only the top-left cell of each area is
    ' checked.
    Dim basis As List(Of String) = ValidationData.Instance.GetOCUSelectionBasisList()
    Dim cp As CoordinatePair = Nothing
    For Each key As String In New String() {"OCURatingStress", "OCURRStress", "OCUCorrelStress", "OCUMinNumIssuers", "OCUIssSizeThres", "OCUSelectionBasis", "OCUAggNtlThreshold"}
      If _areas.TryGetValue(key & _group, cp) Then
        Dim r As Integer = cp.TopLeft.Row
        Dim c As Integer = cp.TopLeft.Col
        Select Case key
          Case "OCURatingStress" : BadPortfolioNumericInput(_data(r, c), New XlCoordinate(r, c), _badCells, True, 0, 1)
          ' Minimum 0, no maximum, whole numbers only.
          Case "OCUMinNumIssuers" : CheckIntInput(_data(r, c), New XlCoordinate(r, c), True, _badCells, 0)
          Case "OCUSelectionBasis" : BadPortfolioStringInput(_data(r, c), New XlCoordinate(r, c), basis, True, _badCells)
          Case Else : BadPortfolioNumericInput(_data(r, c), New XlCoordinate(r, c), _badCells, True, 0)
        End Select
      End If
    Next
  End Sub

  ''' <summary>
  ''' Marks the OCU cells of one group that differ from the static parameters _ics, as loading them
  ''' would set them: a rating stress becomes its one-year PD, a missing aggregate threshold 0, other
  ''' missing values are not compared.
  ''' </summary>
  Public Sub CheckOCUGroupEqualStatic(ByRef _data As Object(,), ByVal _areas As Dictionary(Of String, CoordinatePair), ByVal _group As String, ByVal _ics As TyICS, ByRef _badCells As Collection)
    ' Builds the expected value for each key from _ics, then compares each one whose area exists.
    ' A rating stress takes precedence over a PD stress. The rating is looked up lower-cased in
    ' the one-year PD map, and when it is not found there, no expectation is set for that cell.
    If _ics Is Nothing Then Exit Sub
    Dim expected As New Dictionary(Of String, Object)
    Dim pd As Double
    If _ics.RatingStress IsNot Nothing Then
      If ValidationData.Instance.GetMappingRatingsToOneYearPds().TryGetValue(_ics.RatingStress.v.ToLower(), pd) Then expected.Add("OCURatingStress", pd)
    ElseIf _ics.PDStress IsNot Nothing Then
      expected.Add("OCURatingStress", _ics.PDStress.v)
    End If
    If _ics.RRStress IsNot Nothing Then expected.Add("OCURRStress", _ics.RRStress.v)
    If _ics.CorrelStress IsNot Nothing Then expected.Add("OCUCorrelStress", _ics.CorrelStress.v)
    If _ics.MinNum IsNot Nothing Then expected.Add("OCUMinNumIssuers", _ics.MinNum.v)
    If _ics.IssSizeThreshold IsNot Nothing Then expected.Add("OCUIssSizeThres", _ics.IssSizeThreshold.v)
    If _ics.SelectBasis IsNot Nothing Then expected.Add("OCUSelectionBasis", _ics.SelectBasis.v)
    ' The aggregate threshold always gets an expectation, which is 0 when it is absent.
    expected.Add("OCUAggNtlThreshold", If(_ics.AggNtlThreshold Is Nothing, 0D, _ics.AggNtlThreshold.v))
    Dim cp As CoordinatePair = Nothing
    For Each e As KeyValuePair(Of String, Object) In expected
      If _areas.TryGetValue(e.Key & _group, cp) Then
        Dim coord As New XlCoordinate(cp.TopLeft.Row, cp.TopLeft.Col)
        ' String expectations are compared trimmed and case-insensitive, and all others
        ' numerically through CheckNumericEqual. Blanks are not allowed for strings, and a blank
        ' numeric cell fails as well.
        If TypeOf e.Value Is String Then
          BadPortfolioStringValueInput(_data(coord.Row, coord.Col), coord, CStr(e.Value), False, _badCells)
        Else
          CheckNumericEqual(_data(coord.Row, coord.Col), coord, _badCells, CDbl(e.Value))
        End If
      End If
    Next
  End Sub

#End Region

#Region "PV Validation list handling"
  ''' <summary>
  ''' The existing validation is deleted first, so passing an empty _namedRange just removes the
  ''' drop-down. Formula1 is a list source in the form '=Name', which both wrappers below build by
  ''' putting '=' before the name.
  ''' </summary>
  Public Sub ResetValidationList(ByRef _rng As Microsoft.Office.Interop.Excel.Range, ByVal _namedRange As String, ByVal _ignoreBlanks As Boolean, Optional ByVal _showError As Boolean = True)
    If Not _rng Is Nothing Then
      With _rng.Validation
        .Delete()
        If _namedRange <> "" Then
          .Add(Type:=Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, AlertStyle:=Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, Operator:=Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, Formula1:=_namedRange)

          .IgnoreBlank = _ignoreBlanks
          '' Explicitly add dropdown arrow
          .InCellDropdown = True
          '' Input title, error title, input message and error message are blank.  
          .InputTitle = ""
          ' The error title and message are shown only when _showError is True; with False, Excel
          ' accepts typed values that are not in the list.
          .ErrorTitle = "Failure"
          .InputMessage = ""
          .ErrorMessage = "Invalid Entry!"
          '' ShowInput must be True, otherwise no "input message" is displayed.
          .ShowInput = True
          '' Error alert must be true, otherwise an error alert is not displayed
          .ShowError = _showError
        End If
      End With
    End If
  End Sub

  Public Sub ResetValidationListWithRangeFormula(ByRef _rng As Microsoft.Office.Interop.Excel.Range, ByVal _namedRange As String, ByVal _ignoreBlanks As Boolean, _
                                                 ByRef _startCell As Microsoft.Office.Interop.Excel.Range, ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByRef _wksh As Microsoft.Office.Interop.Excel.Worksheet, _
                                                 ByVal _list As List(Of String), ByVal _startCoord As XlCoordinate, ByVal _endCoord As XlCoordinate,
                                                 Optional ByVal _showError As Boolean = True)  'PV Data Validation edits 19 April 2009
    ' The list is written to the sheet as a row starting at _startCell and given the name, and the
    ' validation source then points at that name. The list cells therefore have to stay in place
    ' while the validation is in use; RemoveTemporaryNamedRange clears both.
    MakeTemporaryNamedRange(_startCell, _wkbk, _list, _startCoord, _endCoord, _namedRange)
    ResetValidationList(_rng, "=" & _namedRange, _ignoreBlanks, _showError)
  End Sub
  Public Sub ResetValidationListWithRangeFormulaInt(ByRef _rng As Microsoft.Office.Interop.Excel.Range, ByVal _namedRange As String, ByVal _ignoreBlanks As Boolean, _
                                                    ByRef _startCell As Microsoft.Office.Interop.Excel.Range, ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByRef _wksh As Microsoft.Office.Interop.Excel.Worksheet, _
                                                    ByVal _list As List(Of Integer), ByVal _startCoord As XlCoordinate, ByVal _endCoord As XlCoordinate)  'PV Data Validation edits 21 April 2009

    ' Same steps as MakeTemporaryNamedRange, but for integers; the list is copied into an array so
    ' it can be written as one row.
    Dim readList(_list.Count - 1) As Integer
    _list.CopyTo(readList)
    ArrayToRange(_startCell, readList, False) 'False => output as a ROW
    ' The name covers max(|row difference|,1) rows by max(|column difference|,1) columns from
    ' _startCell, whatever the list length: start (0,0) and end (0,5) give 1 row by 5 columns.
    _wkbk.Names.Add(_namedRange, _startCell.Resize(Math.Max(Math.Abs(_endCoord.Row - _startCoord.Row), 1), Math.Max(Math.Abs(_endCoord.Col - _startCoord.Col), 1)))
    ResetValidationList(_rng, "=" & _namedRange, _ignoreBlanks)
  End Sub
#End Region

#Region "Methods for File Dlg and Directories"
  ''' <summary>
  ''' Exposes a raw window handle through IWin32Window, the owner type that Windows Forms dialogs
  ''' accept.
  ''' </summary>
  Public Class Win32WindowWrapper
    Implements System.Windows.Forms.IWin32Window
    Sub New(ByVal handle As IntPtr)
      _hwnd = handle
    End Sub
    ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
      Get
        Return _hwnd
      End Get
    End Property
    Private _hwnd As IntPtr
  End Class
  Public Function CombinePaths(ByVal ParamArray _paths() As String) As String
    Dim resultPath As String = ""
    If Not (_paths Is Nothing) Then
      ' Starts from the first element that is neither Nothing nor empty. When there is none,
      ' FindIndex gives -1 and Max turns it into the lower bound, so element 0 itself is returned.
      ' The array needs at least one element.
      Dim indx As Integer = Math.Max(_paths.GetLowerBound(0), Array.FindIndex(_paths, Function(_in As String) (Not (_in Is Nothing)) AndAlso _in <> ""))
      resultPath = _paths(indx)
      If indx < UBound(_paths, 1) Then
        For i As Integer = indx + 1 To UBound(_paths, 1)
          ' Later empty or Nothing elements are skipped, so ('', 'C:\data', Nothing, 'out') gives
          ' 'C:\data\out'.
          If (_paths(i) IsNot Nothing) AndAlso (_paths(i) <> "") Then
            resultPath = My.Computer.FileSystem.CombinePath(resultPath, _paths(i))
          End If
        Next
      End If
    End If
    Return resultPath
  End Function
  Public Function CombinePaths(ByVal _path As String, ByVal _paths() As String) As String
    ' Dim with the input length as upper bound makes one extra slot, index 0, for _path. The array
    ' then binds to the ParamArray overload.
    Dim paths(_paths.GetLength(0)) As String
    paths(0) = _path
    _paths.CopyTo(paths, 1)
    Return CombinePaths(paths)
  End Function
  Public Sub ReportException(ByVal _ex As Exception)
  End Sub

  Public Function ShowMessage(ByVal _message As String, ByVal _buttons As MessageBoxButtons) As DialogResult
    Dim result As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Try
      Dim msg As String = "Gallemex PCM Suite"

      ' MessageBoxButtons values equal the matching MsgBoxStyle button values, and MsgBoxResult
      ' values equal the DialogResult ones, so both casts keep their meaning. MsgBoxSetForeground
      ' brings the box in front of other windows.
      Dim messageBoxCS As MsgBoxStyle = CType(_buttons, MsgBoxStyle) Or MsgBoxStyle.MsgBoxSetForeground

      result = CType(MsgBox(_message, messageBoxCS, msg), System.Windows.Forms.DialogResult)
    Catch ex As Exception
      ReportException(ex)
      Throw ex
    End Try
    Return result
  End Function
#End Region

#Region "Cell Range methods"
  Public Sub ArrayToRange(Of T)(ByRef _startRng As Microsoft.Office.Interop.Excel.Range, ByVal _arr() As T, Optional ByVal column As Boolean = True)
    '' chooses the simple minded route of just copying a simple column array to an existing range
    '' a T array is a column of n values by zero rows
    '' the cells to write to will have n cells, so we just insert the new values into the cells already in place
    '' assume that the range is big enough
    If _arr Is Nothing Then Exit Sub
    ' An empty array writes nothing. The target is resized from _startRng to n rows by 1 column or
    ' to 1 row by n columns, and anything already in those cells is overwritten.
    If _arr.GetLength(0) > 0 Then
      If column Then
        Dim rngVls(_arr.GetLength(0) - 1, 0) As T
        Dim lb As Integer = LBound(_arr, 1)
        Dim ub As Integer = UBound(_arr, 1)
        ' Indexes from LBound, which is 0 for .NET arrays, so i addresses the same position in
        ' both arrays.
        For i As Integer = lb To ub
          rngVls(i, 0) = _arr(i)
        Next
        _startRng.Resize(_arr.GetLength(0), 1).Value = rngVls
      Else
        Dim rngVls(0, _arr.GetLength(0) - 1) As T
        Dim lb As Integer = LBound(_arr, 1)
        Dim ub As Integer = UBound(_arr, 1)
        For i As Integer = lb To ub
          rngVls(0, i) = _arr(i)
        Next
        _startRng.Resize(1, _arr.GetLength(0)).Value = rngVls
      End If
    End If
  End Sub

  Public Sub ArrayToRange(Of T)(ByRef _startRng As Microsoft.Office.Interop.Excel.Range, ByVal _arr(,) As T)
    '' version that handle an array of n columns by m rows (a (n x m) 2-dim array)
    '' assume that the input array fits into the sheet
    If (Not _arr Is Nothing) Then
      ' Max(...,1) keeps Resize from receiving 0 for an empty dimension. The whole array is
      ' written in one assignment from _startRng.
      Dim lenDim1 As Integer = Math.Max(_arr.GetLength(0), 1)
      Dim lenDim2 As Integer = Math.Max(_arr.GetLength(1), 1)
      _startRng.Resize(lenDim1, lenDim2).Value = _arr
    End If
  End Sub

  Public Sub ArrayToROWRange(Of T)(ByRef _startRng As Microsoft.Office.Interop.Excel.Range, ByVal _arr() As T)
    '' transposes a column array (n values by 1 columns) to a row (1 row by n columns)
    If _arr Is Nothing Then Exit Sub
    ' Gives the same result as ArrayToRange with column False: an n-element array written across
    ' one row.
    If _arr.GetLength(0) > 0 Then
      Dim rngVls(0, UBound(_arr, 1)) As T
      For i As Integer = 0 To UBound(_arr, 1)
        rngVls(0, i) = _arr(i)
      Next
      _startRng.Resize(1, _arr.GetLength(0)).Value = rngVls
    End If
  End Sub

  Public Function GetDateTimeStamp() As String
    Dim timeNow As Date = Date.Now
    ' No zero padding: day 5, month 3, hour 9, minute 7 and second 3 give '_d5m3y…_h9m7s3'. Stamps
    ' therefore differ in length and do not sort by time as text. Date.Now is local time.
    Return "_d" & timeNow.Day.ToString & "m" & timeNow.Month.ToString() & "y" & timeNow.Year.ToString() & "_h" & timeNow.Hour.ToString() & "m" & timeNow.Minute.ToString() & "s" & timeNow.Second.ToString()
  End Function
  Public Function GetDateStamp() As String
    Dim timeNow As Date = Date.Now
    ' Year first but unpadded: month 3, day 5 gives '…m3d5', so as text month 3 sorts after month
    ' 12.
    Return "_y" & timeNow.Year.ToString & "m" & timeNow.Month.ToString() & "d" & timeNow.Day.ToString()
  End Function
#End Region

#Region "trimTable minor utility routines"
  Function IsPositive(ByVal x As Double) As Boolean
    ' Strictly greater than 0, so 0 and negative values count as not positive.
    Return x > 0 '' function used to trim non zero elements
  End Function

  Public Function TrimTable(ByVal label() As String, ByVal value() As Double, Optional ByVal sortDescending As Boolean = False) As Object(,)  ' (trimTable)
    ' Sort as well as trim label and value arrays
    ' Example:
    '   label = {"Euro", "City of London", "Ingersoll"}
    '   value = {24.11, 18.13, 0}
    '   
    '   trimTable(label, value, False)
    ' returns:
    '   out = {{"Euro", "City of London"},  ' names
    '          {24.11, 18.13}}              ' values

    '   trimTable(label, value, True)
    ' returns:
    '   out = {{"Euro", "City of London"},  ' names
    '          {24.11, 18.13}}              ' values

    Try
      ' Both arrays have to share the same upper bound, otherwise ArgumentException is thrown.
      ' Working on copies leaves the caller's arrays unsorted.
      If (UBound(label, 1) <> UBound(value, 1)) Then
        Throw New ArgumentException("trimTable(): wrong array size")
      End If
      Dim lenArray As Integer = UBound(label, 1)
      Dim tempLabel(lenArray) As String
      Dim tempValue(lenArray) As Double
      label.CopyTo(tempLabel, 0)
      value.CopyTo(tempValue, 0)
      If (sortDescending) Then
        ' Array.Sort sorts the values ascending and moves each label along with its value, and
        ' reversing both gives descending order. Equal values come out in no guaranteed order,
        ' because Array.Sort is not stable.
        Array.Sort(tempValue, tempLabel)
        Array.Reverse(tempValue)
        Array.Reverse(tempLabel)
      End If
      Dim j As Integer = 0
      '' make a working array
      Dim tempNonZeroValueIndx(lenArray) As Integer
      For i As Integer = 0 To lenArray
        ' Only strictly positive values are kept, so negatives are dropped as well as zeros.
        ' tempNonZeroValueIndx holds the kept positions in order, and j counts them.
        If (tempValue(i) > 0) Then
          tempNonZeroValueIndx(j) = i
          j = j + 1
        End If
      Next
      '' make the value to be output
      Dim output(j - 1, 1) As Object
      ' With no positive values, j is 0 and the output has upper bound -1: an array with no rows
      ' and two columns. Column 0 holds labels and column 1 values, one row per kept entry.
      For i As Integer = 0 To j - 1
        output(i, 0) = tempLabel(tempNonZeroValueIndx(i))
        output(i, 1) = tempValue(tempNonZeroValueIndx(i))
      Next
      Return output
    Catch ex As Exception
      ReportException(ex)
      Throw ex
    End Try
  End Function

  Public Function MaxOfArray(ByVal _arr() As Double) As Double
    ' Starts from 0, so an empty array or one with only negatives returns 0: {-3,-1} gives 0, and
    ' {-3,4} gives 4.
    Dim max As Double = 0
    Try
      For Each x As Double In _arr
        max = Math.Max(x, max)
      Next
    Catch ex As Exception
      ReportException(ex)
      Throw ex
    End Try
    Return max

  End Function

  Public Function MaxOfArray(ByVal _arr() As Integer) As Integer
    ' Same rule as the Double version: the result is never below 0.
    Dim max As Integer = 0
    Try
      For Each x As Integer In _arr
        max = Math.Max(x, max)
      Next
    Catch ex As Exception
      ReportException(ex)
      Throw ex
    End Try
    Return max

  End Function
#End Region

#Region "Worksheet show/hide methods"
  Public Sub ToggleHiddenColumns(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByVal _startRef As String, ByVal _endRef As String, ByVal _toggle As Toggler)
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' toggles column by column set of column hidden/non-hidden Excel status
    ' enacted in a range defined in _startRef & _endRef cell references strings
    ' (both cell references are on same worksheet)
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Dim rngStart As DataModel.Locations.ExcelLocation = Nothing
    Dim rngEnd As DataModel.Locations.ExcelLocation = Nothing


    Try
      ' Columns from the start reference to the end reference are hidden when State1 is False and
      ' shown when it is True. Only when they are shown is the start cell activated.
      rngStart = New DataModel.Locations.ExcelLocation(_wkbk, _startRef)
      rngEnd = New DataModel.Locations.ExcelLocation(_wkbk, _endRef)
      ProtectSheet(rngStart.Worksheet, "narses_sheets", False)
      ' The sheet is unprotected just before and protected again in the Finally block. That block
      ' does so only when the start location could be built.
      rngStart.Worksheet.Range(rngStart.Range, rngEnd.Range).Columns.Hidden = _toggle.State1.Equals(False)
      If _toggle.State1 Then rngStart.Range.Activate()
    Catch ex As Exception
      ReportException(ex)
      Throw ex
    Finally
      If (rngStart IsNot Nothing) Then
        ProtectSheet(rngStart.Worksheet, "narses_sheets", True)
      End If
    End Try
  End Sub
#End Region

#Region "Test to see if Workbook is in edit mode"
  Public Function InEditMode(ByRef _xlapp As Microsoft.Office.Interop.Excel.Application) As Boolean
    Dim result As Boolean = False
    Dim btn As Microsoft.Office.Core.CommandBarControl = Nothing
    Try
      ' Looks up one built-in control on the worksheet menu bar by its type and id. A missing menu
      ' bar, which throws ArgumentException, or a missing control leaves btn as Nothing.
      btn = _xlapp.CommandBars("Worksheet Menu Bar").FindControl(1, 18, System.Reflection.Missing.Value, System.Reflection.Missing.Value, True)
    Catch ex As ArgumentException
    End Try

    ' Only a control that is found and disabled gives True.
    If (Not (btn Is Nothing)) AndAlso (Not btn.Enabled) Then
        result = True
    End If
    Return result
  End Function

#End Region

#Region "Excel Math type functions"
  ''' <summary>
  ''' Tests if an object (_check) can be successfully converted to a Date type variable
  ''' without causing an Exception and returns a Boolean variable
  ''' </summary>
  ''' <param name="_check"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function CheckIsDate(ByVal _check As Object) As Boolean
    '' for a date variable, need to handle exceptions, so
    '' check if variable is a date before we try to use it
    Dim result As Boolean = True
    ' Anything CDate converts, such as a Date or date text in the current culture, gives True, and
    ' a conversion error gives False. The date callers test for Nothing before calling.
    Dim checkDate As Date = Nothing
    Try
      checkDate = CDate(_check)
    Catch ex As Exception
      result = False
    End Try
    Return result
  End Function

  Public Function ArrayAppendRight(Of T)(ByVal _left(,) As T, ByVal _right(,) As T, Optional ByVal _space As Integer = 0) As T(,)
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' appends _right to the right of _left with an optional space
    ' ==> both input arguments must have the same number of rows
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    If _space < 0 Then
      ' A negative gap counts as no gap.
      _space = 0
    End If
    Dim result(,) As T = Nothing
    ' A Nothing side returns the other array itself, not a copy, so its own bounds are kept.
    If _left Is Nothing Then
      result = _right
    ElseIf _right Is Nothing Then
      result = _left
    Else
      Dim nofRows As Integer = _left.GetLength(0)
      If nofRows <> _right.GetLength(0) Then
        Throw New ArgumentException("Inputs have unequal 1st dimension")
      End If
      Dim leftCols As Integer = _left.GetLength(1)
      Dim rightCols As Integer = _right.GetLength(1)
      ' The result is zero-based with leftCols + _space + rightCols columns, while the inputs may
      ' have any lower bounds. Example: 2 by 2 and 2 by 3 with _space 1 give 2 by 6, with columns
      ' 0-1 from the left, column 2 at the default of T, and columns 3-5 from the right.
      ReDim result(0 To (nofRows - 1), 0 To (_space + leftCols + rightCols - 1))
      For r As Integer = 0 To (nofRows - 1)
        For c As Integer = 0 To _space + leftCols + rightCols - 1
          If (c < leftCols) Then
            result(r, c) = _left(_left.GetLowerBound(0) + r, _left.GetLowerBound(1) + c)
          ElseIf (c >= (leftCols + _space)) Then
            ' The right array's column is the result column minus leftCols and the gap, shifted by
            ' its own lower bound.
            result(r, c) = _right(_right.GetLowerBound(0) + r, _right.GetLowerBound(1) + c - leftCols - _space)
          End If
        Next
      Next
    End If
    Return result

  End Function
  ''' <summary>
  ''' Stacks the arrays by transposing both, appending them side by side and transposing back. A 2
  ''' by 3 top and a 1 by 3 bottom with _space 1 give 4 by 3, with row 2 at the default.
  ''' TranspMatrix assumes zero-based arrays, and a Nothing input lets the other one through.
  ''' </summary>
  Public Function ArrayAppendBelow(Of T)(ByVal _top(,) As T, ByVal _bottom(,) As T, Optional ByVal _space As Integer = 0) As T(,)
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' stacks _top with _bottom (optional space between the two matrices)
    ' ==> both input arguments must have the same number of columns
    ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Return TranspMatrix(ArrayAppendRight(TranspMatrix(_top), TranspMatrix(_bottom), _space))

  End Function

  ''' <summary>
  ''' Utility procedure used with LINQ which checks that both left and right entries are Nothing
  ''' </summary>
  ''' <typeparam name="T"></typeparam>
  ''' <param name="_left"></param>
  ''' <param name="_right"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function checkLeftAndRightNothing(Of T)(ByVal _left As T, ByVal _right As T) As Boolean
    ' For a value type T neither argument is ever Nothing, so the result is False.
    Return (_left Is Nothing) And (_right Is Nothing)
  End Function
  ''' <summary>
  ''' Utility procedure used with LINQ which checks that both left and right entries contain something
  ''' </summary>
  ''' <typeparam name="T"></typeparam>
  ''' <param name="_left"></param>
  ''' <param name="_right"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function checkLeftAndRightSomething(Of T)(ByVal _left As T, ByVal _right As T) As Boolean
    ' For a value type T the result is always True.
    Return (Not (_left Is Nothing)) And (Not (_right Is Nothing))
  End Function

#End Region

#Region "string routines for manipulating worksheet entries"
  Public Function Capitalise(ByVal _in As String) As String
    ' Trims and upper-cases, then lower-cases everything after the first character: '  hELLO wORLD
    ' ' becomes 'Hello world'. A single character stays upper case, an empty string stays empty,
    ' and Nothing gives Nothing.
    Dim result As String = Nothing
    If Not _in Is Nothing Then
      result = UCase(Trim(_in))
      If result.Length > 1 Then
        result = result(0) & LCase(result.Substring(1, result.Length - 1))
      End If
    End If
    Return result
  End Function

  Public Function CapitaliseAll(ByVal _in As String) As String
    Dim result As String = Nothing
    If Not _in Is Nothing Then
      ' Trims as well as upper-casing, and only the ends are trimmed.
      result = UCase(Trim(_in))
    End If
    Return result
  End Function
  Public Function CapitaliseSentance(ByVal _in As String) As String
    Dim result As String = Nothing
    If Not _in Is Nothing Then
      ' Splits on single spaces, so a run of spaces gives empty words that Capitalise keeps empty.
      ' Inner double spaces survive and only the ends are trimmed: 'the  red cat' becomes 'The
      ' Red Cat'. Empty input gives an empty string.
      Dim words() As String = _in.Split(CType(" ", Char))
      For Each word As String In words
        result += Capitalise(word) & " "
      Next
      result = Trim(result)
    End If
    Return result
  End Function
#End Region

#Region "subarray of 2-dim array"
  Public Function SubArray(Of T)(ByVal _arr(,) As T, ByVal _start As XlCoordinate, ByVal _end As XlCoordinate) As T(,)
    ' Start and end are inclusive, zero-based positions. Any start below 0 or end past the array
    ' gives Nothing instead of a clipped copy, and an end before its start throws. Example: on a 5
    ' by 5 array, (1,1) to (2,3) gives a 2 by 3 copy.
    If _arr Is Nothing Then
      Throw New ArgumentException("Invalid input array")
    End If
    Dim startRow As Integer = _start.Row
    Dim startCol As Integer = _start.Col
    Dim endRow As Integer = _end.Row
    Dim endCol As Integer = _end.Col
    If startRow > endRow Or startCol > endCol Then
      Throw New ArgumentException("Invalid start/end coordinates")
    End If
    '' clip the start coordinates to the input array boundaries
    '' otherwise select nothing (return an empty array or Nothing)
    If startRow < 0 Then
      SubArray = Nothing
    ElseIf startCol < 0 Then
      SubArray = Nothing
    Else '' clip the end coordinates to the input array boundaries
      '' otherwise select nothing (return an empty array or Nothing)
      Dim lenRow As Integer = _arr.GetLength(0)
      Dim lenCol As Integer = _arr.GetLength(1)
      ' Returns Nothing when the end passes the array's last row or column, so the copy below
      ' always stays inside the array.
      If endRow >= lenRow Then
        SubArray = Nothing
      ElseIf endCol >= lenCol Then
        SubArray = Nothing
      Else
        ' The upper bounds are the differences, so the copy has endRow - startRow + 1 rows and
        ' endCol - startCol + 1 columns.
        Dim copyData(endRow - startRow, endCol - startCol) As T
        '' make a copy of the relevant data table
        For r As Integer = startRow To endRow
          For c As Integer = startCol To endCol
            ' rows of dim(endRow - startRow)
            copyData(r - startRow, c - startCol) = _arr(r, c)
          Next
        Next
        SubArray = copyData
      End If
    End If
  End Function
#End Region

    ''' <summary>
    ''' Excel rows and columns are 1-based, so subtracting 1 gives zero-based positions: C3 becomes
    ''' row 2, column 2. For a multi-cell range only its top-left cell counts.
    ''' </summary>
    Public Function RangeToCoord(ByRef _rng As Microsoft.Office.Interop.Excel.Range) As XlCoordinate
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' ! converts excel.range to Base0_coordinates
        ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Return New XlCoordinate(_rng.Row - 1, _rng.Column - 1)

    End Function

    Public Sub ErrorReportHelper(ByRef BadCoords As Collection, ByRef startPoint As Integer, _
                                     ByVal message As String, ByVal sheetName As String, ByRef firstCellName As String, _
                                     ByRef addFunc As AddBadCoord)
        Dim errors As ValidationErrorReport
        ' Collection indexes are 1-based, and startPoint counts the coordinates already reported.
        ' When no new coordinate was added since then, the call returns without building a report.
        If BadCoords.Count <= startPoint Then Exit Sub
        errors = New ValidationErrorReport
        errors.SheetName = sheetName
        errors.FirstCellName = firstCellName
        errors.Message = message
        ' With 7 coordinates collected and startPoint 4, the report gets items 5 to 7. startPoint
        ' then becomes 7, so the next call reports only newer cells.
        For coordIndx As Integer = (startPoint + 1) To BadCoords.Count
            Dim tempCoord As XlCoordinate = CType(BadCoords.Item(coordIndx), XlCoordinate)
            ' Each coordinate is copied, so the report does not share objects with the collection.
            errors.BadCells.Add(New XlCoordinate(tempCoord.Row, tempCoord.Col))
        Next
        startPoint = BadCoords.Count
        ' The finished report goes to the caller's delegate, which decides where it is kept.
        addFunc.Invoke(errors)
    End Sub

    ''' <summary>
    ''' A plain holder of per-asset values in public fields. The parameterless constructor leaves
    ''' numbers at 0 and strings as Nothing.
    ''' </summary>
    Public Class AssetData
        Public parValue_ As Double
        Public wal_ As Integer
        Public pd_ As Double
        Public deliquent_ As Integer
        Public cltValue_ As Double
        Public industry_ As String
        Public country_ As String
        Public Sub New()
        End Sub
        Public Sub New(ByVal parValue As Double, ByVal wal As Integer, ByVal pd As Double, ByVal deliquent As Integer, _
                       ByVal cltValue As Double, ByVal industry As String, ByVal country As String)
            parValue_ = parValue
            wal_ = wal
            pd_ = pd
            deliquent_ = deliquent
            cltValue_ = cltValue
            industry_ = industry
            country_ = country
        End Sub
    End Class

#Region "Nested class to hold validation group report"
    ''' <summary>
    ''' One report per checked area: the sheet name, the name of the cell that the BadCells offsets
    ''' start from, a message and the cells. ProcessInvalidList reads these values.
    ''' </summary>
    Public Class ValidationErrorReport
        Private sheetName_ As String
        Public Property SheetName() As String
            Get
                Return sheetName_
            End Get
            Set(ByVal value As String)
                sheetName_ = value
            End Set
        End Property
        Private firstCellName_ As String
        Public Property FirstCellName() As String
            Get
                Return firstCellName_
            End Get
            Set(ByVal value As String)
                firstCellName_ = value
            End Set
        End Property
        Private message_ As String
        Public Property Message() As String
            Get
                Return message_
            End Get
            Set(ByVal value As String)
                message_ = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as an empty list, so BadCells.Add works on a new report.
        ''' </summary>
        Private badCells_ As New List(Of XlCoordinate)
        Public Property BadCells() As List(Of XlCoordinate)
            Get
                Return badCells_
            End Get
            Set(ByVal value As List(Of XlCoordinate))
                badCells_ = value
            End Set
        End Property
        ''' <summary>
        ''' Copies the fields from input. The BadCells list is shared, not duplicated, so later
        ''' changes to it show in both reports.
        ''' </summary>
        Sub Clone(ByRef input As ValidationErrorReport) '' a method to transfer from one weak report to a sorted report
            sheetName_ = input.SheetName
            firstCellName_ = input.FirstCellName
            message_ = input.Message
            badCells_ = input.BadCells
        End Sub
    End Class
#End Region
#Region "Routine to round data for presentation on web page"
    ''' <summary>
    ''' Round a single value of type double to 1 decimal place
    ''' </summary>
    ''' <param name="_result"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RoundResultToOneDecimal(ByVal _result As Double) As Double
        ' Multiplies by 1000, rounds with CInt and divides, which keeps three decimals: 2.34567
        ' gives 2.346. CInt rounds halves to the even integer and throws OverflowException once
        ' the product leaves the Integer range, which happens from about 2147483.65 upward.
        Return CInt(_result * 1000) / 1000
    End Function
    ''' <summary>
    ''' Round a 1D array of values of type double to 1 decimal place
    ''' </summary>
    ''' <param name="_result"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RoundResultsToOneDecimal(ByRef _result() As Double) As Double()
        ' Fills a new array and leaves the input unchanged. The input's bounds serve as indexes
        ' into the zero-based result.
        Dim newResult(_result.GetLength(0) - 1) As Double
        For r As Integer = _result.GetLowerBound(0) To _result.GetUpperBound(0)
            newResult(r) = (RoundResultToOneDecimal(_result(r)))
        Next
        Return newResult
    End Function

#End Region

  ''' <summary>
  ''' Receives each report built by ErrorReportHelper.
  ''' </summary>
  Public Delegate Sub AddBadCoord(ByVal vlist As ValidationErrorReport)
  Public Function GetCoordsRelativeToCellA1(ByVal _firstCell As XlCoordinate, ByVal _badCoords As Collection) As List(Of XlCoordinate)
        ' Returns new copies of the coordinates in collection order, without shifting them.
        Dim res As New List(Of XlCoordinate)
        For Each coord As XlCoordinate In _badCoords
            res.Add(New XlCoordinate(coord.Row, coord.Col))
        Next
        Return res
    End Function
    Public Function GetShiftedCoord(ByVal _locs As Dictionary(Of String, XlCoordinate), ByVal _coordName As String, ByVal _shiftRow As Integer, ByVal _shiftCol As Integer) As XlCoordinate
        Dim res As XlCoordinate = Nothing
        Try
            ' Copies the named coordinate before shifting it, so the dictionary entry stays
            ' unchanged: row 2, column 3 shifted by 1 and -1 gives row 3, column 2. A missing name
            ' yields Nothing, which callers need to test.
            res = New XlCoordinate(_locs(_coordName))
            res.Row += _shiftRow
            res.Col += _shiftCol
        Catch ex As System.Collections.Generic.KeyNotFoundException
            ReportException(ex)
        End Try
        Return res
    End Function
#Region "procedure to check if a range name exists"
    ''' <summary>
    ''' Checks whether the workbook contains the given name
    ''' </summary>
    ''' <param name="_wkbk"></param>
    ''' <param name="_name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WorkbookContainsName(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByVal _name As String) As Boolean
        '' this seems to be the way to do it as there is no _wkbk.Names.Contains method
        Dim nameList As New List(Of String)
        ' Collects every name's text and then tests with List.Contains, an exact, case-sensitive
        ' match against Name.Name.
        For Each thing As Microsoft.Office.Interop.Excel.Name In _wkbk.Names
            nameList.Contains(thing.Name)
            nameList.Add(thing.Name)
        Next
        Return (nameList.Contains(_name))
    End Function
#End Region

#Region "procedure to delete an excel worksheet - Used during premodel jobs (ReportingOnInstrument)"
    Public Function DeleteExcelWkSheet(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByVal _wksheetName As String) As Boolean

        For Each product As Microsoft.Office.Interop.Excel.Worksheet In _wkbk.Worksheets
            ' Sheet names are compared ignoring case. Names that refer to the sheet are removed
            ' first, so none is left pointing at the deleted sheet.
            If String.Compare(product.Name.ToString, _wksheetName, True) = 0 Then
                DeleteExcelWkSheetNames(_wkbk, _wksheetName)
                Try
                    ' A failure of the deletion itself is dropped, and the function returns True
                    ' in every case.
                    product.Delete()
                Catch ex As Exception

                End Try

            End If
        Next
        Return True

    End Function
#End Region

#Region "procedure to delete an excel worksheet - Used during premodel jobs (ReportingOnInstrument)"
    Public Function DeleteExcelWkSheetNames(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByVal _wksheetName As String) As Boolean

        ' Runs from the last index down to 1 because each Delete shifts the indexes of the later
        ' names. A name's Value is its refers-to text.
        For i As Integer = _wkbk.Names.Count To 1 Step -1
            Dim product As Microsoft.Office.Interop.Excel.Name = _wkbk.Names.Item(i)
            ' Matches a sheet reference in the refers-to text, such as Data!A1 or 'My Data'!A1.
            If RefersToSheet(product.Value.ToString(), _wksheetName) Then
                product.Delete()
            End If
        Next
        Return True

    End Function

    Private Function RefersToSheet(ByVal _refersTo As String, ByVal _sheetName As String) As Boolean
        ' Matches either the quoted form, with apostrophes doubled as Excel writes them, or the
        ' bare name, each followed by '!'. The character before it has to be the start of the text
        ' or something other than a word character, dot or apostrophe, so for sheet 'Data',
        ' '=Data!A1' matches and '=OldData!A1' does not. Both forms are regex-escaped, and
        ' matching is case-sensitive.
        Dim quoted As String = "'" & _sheetName.Replace("'", "''") & "'"
        Return System.Text.RegularExpressions.Regex.IsMatch(_refersTo, "(^|[^\w.'])(" & System.Text.RegularExpressions.Regex.Escape(quoted) & "|" & System.Text.RegularExpressions.Regex.Escape(_sheetName) & ")!")
    End Function
#End Region
#Region "routine to ask for xml files from local directory"
    Public Function getFilesToOpen(ByVal _multiselect As Boolean, ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook) As List(Of String)

        ' Alerts are switched off for the dialog and switched back on in the Finally block,
        ' whatever happens.
        _wkbk.Application.DisplayAlerts = False

        Dim result As New List(Of String)
        Dim fd As Microsoft.Office.Core.FileDialog = Nothing
        Try
            Dim title As String = "Select input files"
            If Not _multiselect Then
                title = "Select one input file"
            End If


            fd = _wkbk.Application.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogOpen)

            fd.AllowMultiSelect = _multiselect
            fd.Title = title
            fd.InitialFileName = ""
            ' Clearing the filters first leaves only the XML and .pcm filters on offer.
            fd.Filters.Clear()
            fd.Filters.Add("XML files", "*.xml")
            fd.Filters.Add("PCM Input Files", "*.pcm")
            ' Show returns 0 on cancel, which leaves the list empty. Otherwise every selected path
            ' is added, and with single selection that is one path.
            If fd.Show <> 0 Then
                For Each fileName As String In fd.SelectedItems
                    result.Add(fileName)
                Next
            End If

        Catch ex As Exception
            ReportException(ex)
            result = Nothing
            Throw ex
        Finally
            ReleaseAnyComObject(fd)
            _wkbk.Application.DisplayAlerts = True
        End Try
        Return result

    End Function

#End Region


#Region "Methods to get fixed list of names from NARSES sheet"
    Public Function getNames(ByRef _wksh As Microsoft.Office.Interop.Excel.Worksheet, ByVal reference As String) As String()

        ' Both limits are above 1, so the private GetData scans down and then right from the
        ' reference to find the contiguous block. The 9999 values only choose that scan direction.
        Dim MaxRows As Integer = 9999
        Dim MaxCols As Integer = 9999

        Dim OrgData(,) As Object = GetData(Of Object)(_wksh, reference, MaxRows, MaxCols, False)

        Dim result(UBound(OrgData, 1)) As String

        For i As Integer = 0 To UBound(OrgData, 1)
            ' Column 1 holds each name's 1-based position and column 0 the name, so rows ('A',2)
            ' and ('B',1) give {'B','A'}. Positions have to run from 1 to the row count: a larger
            ' one throws, and a repeated one overwrites and leaves a gap as Nothing.
            result(CInt(OrgData(i, 1)) - 1) = CStr(OrgData(i, 0))
        Next
        Return result
    End Function
#End Region

#Region "Generic Helper Methods."
    ''' <summary>
    ''' The casing StringListToCsvString applies to each item.
    ''' </summary>
    Public Enum CapitaliseChoice
        AllSame
        AllUpper
        AllLower
        FirstLetterUpper
    End Enum

    ''' <summary>
    ''' Converts List of String to comma separated String
    ''' </summary>
    ''' <param name="_in"></param>
    ''' <param name="_sort"></param>
    ''' <param name="_capitalsChoice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function StringListToCsvString(ByVal _in As List(Of String), ByVal _sort As Boolean, ByVal _capitalsChoice As CapitaliseChoice) As String
        ' The list is sorted in place, so the caller's list is reordered too. Nothing and empty
        ' items are skipped, and each kept item gets a comma: {'b', Nothing, 'a'} with sorting and
        ' AllUpper gives 'A,B'. A Nothing or all-blank list returns Nothing.
        Dim result As String = Nothing

        If Not _in Is Nothing Then

            If _sort Then
                _in.Sort()
            End If

            For Each line As String In _in
                If Not ((line Is Nothing) OrElse (line = "")) Then
                    Select Case _capitalsChoice
                        Case CapitaliseChoice.AllSame
                            result += line
                        Case CapitaliseChoice.AllLower
                            result += LCase(line)
                        Case CapitaliseChoice.AllUpper
                            result += UCase(line)
                        Case CapitaliseChoice.FirstLetterUpper
                            result += CapitaliseSentance(line)

                    End Select
                    result += ","
                End If
            Next
            ' The Length > 1 test holds for every non-blank result, because a kept item plus its
            ' comma is at least two characters, so the trailing comma is always removed.
            If Not (result Is Nothing) AndAlso result.Length > 1 Then
                result = result.Remove(result.Length - 1, 1)
            End If
        End If
        Return result
    End Function
#End Region

#Region "make temporary named range for use in pane validation"
    Public Sub MakeTemporaryNamedRange(ByRef _startCell As Microsoft.Office.Interop.Excel.Range, _
                                       ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, _
                                       ByVal _list As List(Of String), _
                                       ByVal _startCoord As XlCoordinate, _
                                       ByVal _endCoord As XlCoordinate, _
                                       ByVal _name As String) 'uses the _startCell as an initial place to write the data to
        '' be careful here, cannot have a _startCell beyond the end of the relevant sheet
        Dim tempWriteList(_list.Count - 1) As String
        ' The list is written as one row of _list.Count cells from _startCell, while the name's
        ' size comes from the coordinates. The name covers max(|row difference|,1) rows by
        ' max(|column difference|,1) columns, so (0,0) to (0,4) names four cells. An empty list
        ' writes nothing, but the name is still added.
        _list.CopyTo(tempWriteList)
        ArrayToRange(_startCell, tempWriteList, False) 'False => output as a ROW

        _wkbk.Names.Add(_name, _startCell.Resize(Math.Max(Math.Abs(_endCoord.Row - _startCoord.Row), 1), Math.Max(Math.Abs(_endCoord.Col - _startCoord.Col), 1)))

    End Sub

    Public Sub RemoveTemporaryNamedRange(ByRef _wksh As Microsoft.Office.Interop.Excel.Worksheet, ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByVal _name As String)
        ' Clear removes both the values and the formatting of the named cells on _wksh before the
        ' name itself is deleted. A name that is not in the workbook, by WorkbookContainsName's
        ' case-sensitive test, leaves everything unchanged.
        If WorkbookContainsName(_wkbk, _name) Then
            _wksh.Range(_name).Clear()
            _wkbk.Names.Item(_name).Delete()
        End If
    End Sub
    ''' <summary> 
    ''' Converts List of String to Paragraph String
    ''' </summary>
    ''' <param name="_in"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function StringListToParagraph(ByVal _in As List(Of String)) As String
        ' Every kept line, the last included, ends with a carriage return and line feed. Blank
        ' entries are skipped, and an empty or all-blank list gives Nothing.
        Dim result As String = Nothing
        If Not _in Is Nothing Then
            For Each line As String In _in
                If Not ((line Is Nothing) OrElse (line = "")) Then
                    result += line + vbCrLf
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' The heading is inserted at the front of the caller's own list, which keeps it afterwards.
    ''' One message gets the singular 'sheet:', and more get 'sheets:'. An empty or Nothing list
    ''' returns Nothing.
    ''' </summary>
    Public Function ProcessErrorList(ByVal _errorMessages As List(Of String)) As String
        Dim result As String = Nothing
        If ((Not _errorMessages Is Nothing) AndAlso (_errorMessages.Count > 0)) Then
            Dim lead As String = "Please check highlighted cells on sheet"
            If _errorMessages.Count = 1 Then
                lead += ":"
            Else
                lead += "s:"
            End If
            _errorMessages.Insert(0, lead)
            result = StringListToParagraph(_errorMessages)
        End If
        Return result
    End Function
    Public Function ActiveSheetName(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook) As String
        ' Throws InvalidCastException when the active sheet is a chart sheet, because that is not
        ' a Worksheet.
        Return CType(_wkbk.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet).Name
    End Function

    Public Function ProcessInvalidList(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByVal _badCells As List(Of ValidationErrorReport), Optional ByVal _colour As Integer = 7) As String

        ' For each report with cells, the bad cells are located as offsets from the report's first
        ' cell, joined into one range and coloured, and one message line is collected per report.
        ' ProcessErrorList then turns the lines into text, which is Nothing when no report had any
        ' cells.
        Dim confLines As New List(Of String)
        For Each list As ValidationErrorReport In _badCells
            If list.BadCells.Count > 0 Then
                Dim knownSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
                Dim firstCell As Microsoft.Office.Interop.Excel.Range = Nothing
                Dim allCells As Microsoft.Office.Interop.Excel.Range = Nothing
                Try
                    knownSheet = CType(_wkbk.Worksheets(list.SheetName), Microsoft.Office.Interop.Excel.Worksheet)
                    ' A sheet or cell name that is not found throws from here. The Finally block
                    ' still runs, and the exception then leaves the function.
                    firstCell = knownSheet.Range(list.FirstCellName)
                    Dim i As Integer = 1
                    For Each coord As XlCoordinate In list.BadCells
                        If i = 1 Then
                            allCells = firstCell.Offset(coord.Row, coord.Col)
                        ElseIf i < 1000 Then
                            allCells = _wkbk.Application.Union(allCells, firstCell.Offset(coord.Row, coord.Col))
                        End If
                        i = i + 1
                    Next
                    ''Added protect for PV RCW leak
                    ProtectSheet(knownSheet, "narses_sheets", False)
                    If Not allCells Is Nothing Then
                        With allCells.Interior
                            ' _colour is an Excel colour index, applied with a solid pattern.
                            .ColorIndex = _colour
                            .Pattern = Microsoft.Office.Interop.Excel.XlPattern.xlPatternSolid
                        End With
                        ' The message line starts with a tab and names the sheet, with the
                        ' report's message appended when it has one.
                        Dim lineText As String = vbTab + knownSheet.Name
                        If Not (list.Message Is Nothing) AndAlso list.Message <> "" Then
                            lineText += " - " + list.Message
                        End If
                        confLines.Add(lineText)
                    End If
                Finally
                    ' Protects the sheet again and releases the wrappers, also when a lookup
                    ' failed.
                    ProtectSheet(knownSheet, "narses_sheets", True)
                    ReleaseAnyComObject(firstCell)
                    ReleaseAnyComObject(allCells)
                    ReleaseAnyComObject(knownSheet)
                End Try
            End If
        Next
        Return ProcessErrorList(confLines)
    End Function

#End Region


#Region "Methods to find and set path to top level ResiGlobal installation"
    ' Display folder selection dialog box.

    Public Function SetAndValidatePathResiEMEA() As Boolean

        ' The chosen folder counts as valid only when it has the xml subfolder. In that case the
        ' location, and the version map read from its config file, are stored in ValidationData. A
        ' cancelled dialog or a folder without that subfolder returns False and stores nothing.
        Dim result As Boolean = False

        Dim fd As New FolderBrowserDialog

        Try
            fd.Description = "Please select the ResiGlobal folder (should contain subfolders Files, Reports, ResiGlobal, Sample Data and save)"
            fd.ShowNewFolderButton = False
            If Not (fd.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                result = False
            Else
                Dim strResiGlobalPath As String = fd.SelectedPath

                If (IO.Directory.Exists(strResiGlobalPath & "\ResiGlobal\xml")) Then
                    ValidationData.Instance.SetResiGlobalLocation(strResiGlobalPath)
                    ValidationData.Instance.SetResiGlobalPackageVersions(GetResiVersionNumbers(strResiGlobalPath & "\ResiGlobal\xml\ResiEMEA_Config.xml"))


                    Dim UKver As String = Nothing
                    Dim ESPver As String = Nothing
                    Dim versions As Dictionary(Of String, String) = ValidationData.Instance.GetResiGlobalPackageVersions()
                    If (versions.TryGetValue("ESE", ESPver)) Then
                        ' Only the part after the first dot is compared, so '1.2.3' gives '2.3'.
                        ' Text without a dot is kept whole, because IndexOf returns -1.
                        ESPver = ESPver.Substring(ESPver.IndexOf(".") + 1)
                        ' CheckModelVersion returns True only when the service lists versions and
                        ' this one is not among them, which is when the warning appears.
                        If CheckModelVersion(ESPver, "3625") Then
                            ShowMessage("Warning:" + vbCrLf + "ResiEMEA version does not match Rating Cart.", MessageBoxButtons.OK)
                        End If
                    Else
                        ' A missing country code only informs the user; result still becomes True.
                        ShowMessage("Info: " + vbCrLf + "ResiEMEA component is missing from this model.", MessageBoxButtons.OK)
                    End If

                    If (versions.TryGetValue("UKB", UKver)) Then
                        UKver = UKver.Substring(UKver.IndexOf(".") + 1)
                        If CheckModelVersion(UKver, "3764") Then
                            ShowMessage("Warning:" + vbCrLf + "ResiUK version does not match Rating Cart.", MessageBoxButtons.OK)
                        End If
                    Else
                        ShowMessage("Info: " + vbCrLf + "ResiUK component is missing from this model.", MessageBoxButtons.OK)
                    End If

                    result = True
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The dialog is disposed. The release call after it only clears the variable, because
            ' a Windows Forms dialog is not a COM object.
            fd.Dispose()
            ReleaseAnyComObject(fd)
        End Try
        Return result

    End Function

    Public Function SetAndValidatePathResiEMEA(ByRef wkbkGui_ As Microsoft.Office.Interop.Excel.Workbook, ByRef strPathResiEMEA_ As String) As Boolean

        wkbkGui_.Application.DisplayAlerts = False

        Dim result As Boolean = False

        Dim fd As Microsoft.Office.Core.FileDialog = Nothing
        Dim strInstallsPath As String
        Try
            ' Uses the Office folder picker instead of the Windows Forms one, and tests for the
            ' engine subfolder instead of the xml one. No versions are read here.
            fd = wkbkGui_.Application.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFolderPicker)
            fd.Title = "Please select the ResiGlobal folder (should contain subfolders Files, Reports, ResiGlobal, Sample Data and save)"
            If fd.Show = 0 Then
                result = False
            Else
                ' SelectedItems is 1-based.
                strInstallsPath = fd.SelectedItems.Item(1).ToString
                If System.IO.Directory.Exists(strInstallsPath & "\ResiGlobal\Model\engine") Then
                    ' On success the path goes both to the ByRef argument and to ValidationData;
                    ' on failure neither changes.
                    strPathResiEMEA_ = strInstallsPath
                    ValidationData.Instance.SetResiGlobalLocation(strInstallsPath)
                    result = True
                End If

            End If


        Catch ex As Exception
            Throw ex

        Finally
            ' Alerts are restored even after a cancel or an exception.
            wkbkGui_.Application.DisplayAlerts = True
            ReleaseAnyComObject(fd)
        End Try
        Return result
    End Function

    Public Function GetResiVersionNumbers(ByVal xmlPath As String) As Dictionary(Of String, String)
        Dim readerSettings As New System.Xml.XmlReaderSettings()
        readerSettings.DtdProcessing = System.Xml.DtdProcessing.Parse
        readerSettings.XmlResolver = Nothing
        readerSettings.IgnoreWhitespace = True
        Dim xDoc As XDocument
        ' DTDs are parsed, but with no resolver set, no external resource is fetched.
        Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(xmlPath, readerSettings)
            xDoc = XDocument.Load(reader)
        End Using

        Dim versions As New Dictionary(Of String, String)

        For Each element As XElement In xDoc.XPathSelectElements("/Config/Country")
            ' Each Country element under the Config root adds its Code text as key and its
            ' VersionID text as value. A repeated code throws ArgumentException, and a missing
            ' child element throws NullReferenceException.
            versions.Add(element.Element("Code").Value, element.Element("VersionID").Value)
        Next

        Return versions
    End Function
    Public Sub SaveWholeWorkbook(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, Optional ByVal _name As String = "")

        Dim fd As Microsoft.Office.Core.FileDialog = Nothing
        ' SaveCopyAs writes a copy and leaves the open workbook at its own path and name.
        Try
            _wkbk.Application.DisplayAlerts = False
            ' An empty name opens a Save As dialog. Show returning 0 means cancel, and Exit Sub
            ' still runs the Finally block.
            If _name = "" Then

                fd = _wkbk.Application.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogSaveAs)
                Dim initialDir As String = ""
                fd.InitialFileName = initialDir
                If fd.Show = 0 Then
                    Exit Sub
                End If
                ' The book is unprotected just before the copy is written, so the copy is saved
                ' without protection. The Finally block protects the open book again.
                ProtectBook(_wkbk, "narses_sheets", False)
                _wkbk.SaveCopyAs(fd.SelectedItems.Item(1))

            Else
                ProtectBook(_wkbk, "narses_sheets", False)

                _wkbk.SaveCopyAs(_name)
            End If

        Catch ex As Exception
            ReportException(ex)
            Throw ex
        Finally
            ReleaseAnyComObject(fd)
            _wkbk.Application.DisplayAlerts = True
            ProtectBook(_wkbk, "narses_sheets", True)
        End Try



    End Sub
#End Region


    Public Sub HideSheet(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook, ByVal _name As String, ByVal _hide As Boolean)
        Try
            ' Workbook protection is lifted so the visibility can change, and it is restored in
            ' the Finally block. ProtectBook also unprotects and protects again every visible
            ' sheet.
            ProtectBook(_wkbk, "narses_sheets", False)
            If _hide Then
                CType(_wkbk.Worksheets(_name), Microsoft.Office.Interop.Excel.Worksheet).Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden
            Else
                CType(_wkbk.Worksheets(_name), Microsoft.Office.Interop.Excel.Worksheet).Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
            End If
        Finally
            ProtectBook(_wkbk, "narses_sheets", True)
        End Try
    End Sub

    Public Function IsSovereignIndustry(ByRef _check As Object) As Boolean
        Dim result As Boolean = False

        ' Trimmed, case-insensitive equality with 'sovereign'; Nothing gives False.
        If Not _check Is Nothing Then
            If LCase(Trim(_check.ToString)) = "sovereign" Then
                result = True
            End If
        End If
        Return result
    End Function

    Public Function NumberItems(ByVal crd As XlCoordinate, ByVal dataIn(,) As Object) As Integer
        Dim result As Integer = 0
        If (Not crd Is Nothing) Then
            Dim lenFirstDim As Integer = dataIn.GetLength(0)
            result = 0

            ' Counts filled cells straight down from crd until the first Nothing or the end of the
            ' array. With values in rows 3, 4 and 5 and Nothing in row 6, crd at row 3 gives 3.
            ' Empty text counts as filled, and a Nothing crd gives 0.
            While crd.Row + result < lenFirstDim
                If (dataIn(crd.Row + result, crd.Col) Is Nothing) Then
                    Exit While
                End If
                result += 1
            End While
        End If
        Return result
    End Function

    Public Function DictValueSortDesc(ByVal SourceDictionary As Dictionary(Of VBAdaptor.pvXML.IODataPtflAsst, Double)) As Dictionary(Of VBAdaptor.pvXML.IODataPtflAsst, Double)
        ' A working copy of the caller's dictionary. The loop removes every entry from the copy,
        ' so SourceDictionary keeps its entries.
        Dim workSourceDictionary As New Dictionary(Of VBAdaptor.pvXML.IODataPtflAsst, Double)(SourceDictionary)
        Dim OrderedDictionary As New Dictionary(Of VBAdaptor.pvXML.IODataPtflAsst, Double)
        Dim selectedKey As VBAdaptor.pvXML.IODataPtflAsst = Nothing
        Dim highValue As Double = Double.NegativeInfinity
        ' A selection sort: each pass scans the copy for the largest value, moves that entry to
        ' the result and removes it, so n entries take n passes over a shrinking copy. Because of
        ' the >= test, the entry seen last among equal values is taken first. The result is filled
        ' from the largest value to the smallest.
        While workSourceDictionary.Keys.Count > 0
            For Each kvp In workSourceDictionary
                If kvp.Value >= highValue Then
                    selectedKey = kvp.Key
                    highValue = kvp.Value
                End If
            Next
            OrderedDictionary.Add(selectedKey, highValue)
            workSourceDictionary.Remove(selectedKey)
            ' Reset before each pass so that any value, even negative infinity, can be selected.
            highValue = Double.NegativeInfinity
        End While
        Return OrderedDictionary
    End Function

    Public Function GetExcelColumnName(ByVal columnNumber As Integer) As String
        Dim dividend As Integer = columnNumber
        Dim columnName As String = String.Empty
        Dim modulo As Integer
        ' Converts a 1-based column number to letters in bijective base 26, where A is 1 and Z is
        ' 26. For 28, the modulo is 1, giving 'B', and (28-1)/26 becomes 1, giving 'A', so the
        ' result is 'AB'; 52 gives 'AZ'. Zero or a negative number gives an empty string.
        While (dividend > 0)
            modulo = (dividend - 1) Mod 26
            columnName = Convert.ToChar(65 + modulo).ToString() & columnName
            ' dividend minus modulo is always one more than a multiple of 26. The division is
            ' therefore that multiple plus 1/26, and CInt rounds it down to the whole part.
            dividend = CInt((dividend - modulo) / 26)
        End While
        Return columnName
    End Function
#Region "PostCode to DistrictX Geographic Area XML Processing"
    '***************************************************************************************************************
    'Purpose: Recover Postcodes and Resi Geographic Areas from specified ResiGlobal config XML
    '****************************************************************************************************************

    Public Function GetResiPostCodesFromXML() As List(Of Tuple(Of String, String, String))

        ' Requires the location stored by SetAndValidatePathResiEMEA; an empty location throws
        ' before any file is read.
        If ValidationData.Instance.GetResiGlobalLocation = "" Then Throw New Exception("Error: Invalid path to ResiGlobal Model. The subfolder \ResiGlobal\Model\engine could not be found or has not been set.")
        Dim ConfigLabelCountry As String = ""
        Dim subConfigs As New Dictionary(Of String, String)
        ' Only countries whose code is in this table are processed. The name here becomes the
        ' first value of every tuple for that country.
        subConfigs.Add("BEE", "Belgium")
        subConfigs.Add("ESE", "Spain")
        subConfigs.Add("FRE", "France")
        subConfigs.Add("GEE", "Germany")
        subConfigs.Add("GRE", "Greece")
        subConfigs.Add("IEE", "Ireland")
        subConfigs.Add("ITE", "Italy")
        subConfigs.Add("NLE", "Netherlands")
        subConfigs.Add("PTE", "Portugal")
        subConfigs.Add("UKB", "United Kingdom")

        Dim readerSettings As New System.Xml.XmlReaderSettings()
        readerSettings.DtdProcessing = System.Xml.DtdProcessing.Parse
        readerSettings.XmlResolver = Nothing
        readerSettings.IgnoreWhitespace = True
        Dim xDoc As XDocument
        Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(ValidationData.Instance.GetResiGlobalLocation() & "\ResiGlobal\xml\ResiEMEA_Config.xml", readerSettings)
            xDoc = XDocument.Load(reader)
        End Using
        Dim SubConfig As New Dictionary(Of String, String)

        ' Each listed Country element gives its LocalConfig file name, which ProcessCountryConfig
        ' reads from the same xml folder. A country code that appears twice throws on Add.
        For Each node In xDoc.Descendants("Country")
            If subConfigs.TryGetValue((node.Element("Code").Value), ConfigLabelCountry) Then
                SubConfig.Add(ConfigLabelCountry, node.Element("LocalConfig").Value)
            End If
        Next

        Dim PCMScriptParameters As New List(Of Tuple(Of String, String, String)) 'List of Tuples

        Dim PostCodeData As New List(Of String)     ' This will be obsolete once System Tray is moved to ResiGlobal

        ' The results of all countries are joined into one list, country by country.
        For Each Country In SubConfig
            PCMScriptParameters.AddRange(ProcessCountryConfig(Country.Key, Country.Value))
        Next

        Return PCMScriptParameters
    End Function
    Public Function ProcessCountryConfig(ByVal country As String, ByVal config As String) As List(Of Tuple(Of String, String, String))
        ' Reads three lists from the country file, each mapping ID to name: postcodes, property
        ' regions and geographic areas. It also reads two assumption tables, region to area and
        ' postcode to region. It then emits one (country, name, area name) tuple per region and
        ' per postcode.
        Dim readerSettings As New System.Xml.XmlReaderSettings()
        readerSettings.DtdProcessing = System.Xml.DtdProcessing.Parse
        readerSettings.XmlResolver = Nothing
        readerSettings.IgnoreWhitespace = True
        Dim xDocGB As XDocument
        Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(ValidationData.Instance.GetResiGlobalLocation() & "\ResiGlobal\xml\" & config, readerSettings)
            xDocGB = XDocument.Load(reader)
        End Using

        Dim PostCodeData As New List(Of String)     ' This will be obsolete once System Tray is moved to ResiGlobal
        Dim IODgeoRegionToResiGeoArea As New Dictionary(Of Integer, String)
        Dim IODpostcodeToGeoRegion As New Dictionary(Of Integer, String)
        Dim LstPostcode As New Dictionary(Of Integer, String)
        Dim LstPropRegion As New Dictionary(Of Integer, String)
        Dim LstGeoArea As New Dictionary(Of Integer, String)

        Dim GeoAreaCode As String = ""

        ' The geographic area list is chosen by this fixed list code.
        GeoAreaCode = "lstGallemexGeoArea"
        For Each element In xDocGB.XPathSelectElements("/Config/Country/Lists/List")
            If element.Element("Code").Value = "lstPostcode" Then
                For Each subElement In element.Descendants("Item")
                    Dim value As String = subElement.Element("Name").Value
                    ' Names shorter than two characters get a leading zero, so '5' becomes '05'.
                    If value.Length < 2 Then
                        value = "0" & value
                    End If
                    ' A duplicate ID within a list throws on Add, and a non-numeric ID fails in
                    ' CInt.
                    LstPostcode.Add(CInt(subElement.Element("ID").Value), value)
                Next
            End If
            If element.Element("Code").Value = "lstPropRegion" Then
                For Each subElement In element.Descendants("Item")
                    LstPropRegion.Add(CInt(subElement.Element("ID").Value), subElement.Element("Name").Value)
                Next
            End If
            If element.Element("Code").Value = GeoAreaCode Then
                For Each subElement In element.Descendants("Item")
                    LstGeoArea.Add(CInt(subElement.Element("ID").Value), subElement.Element("Name").Value)
                Next
            End If
        Next

        ' Only assumptions inside the group whose Code is 'Geographic Assumptions' are read. Each
        ' Cell's IDX1 is the source ID and its Value the target ID, kept as text.
        For Each element In xDocGB.XPathSelectElements("/Config/Country/Model/Assumptions/DealAssumptions/AssumptionGroup[Code = 'Geographic Assumptions']/Assumption")

            If element.Element("Code").Value = "aGeoRegionToGeoArea" Then
                For Each subElement In element.Descendants("Cell")
                    IODgeoRegionToResiGeoArea.Add(CInt(subElement.Element("IDX1").Value), subElement.Element("Value").Value)
                Next
            End If
            If element.Element("Code").Value = "aPostcodeToGeoRegion" Then
                For Each subElement In element.Descendants("Cell")
                    IODpostcodeToGeoRegion.Add(CInt(subElement.Element("IDX1").Value), subElement.Element("Value").Value)
                Next
            End If
        Next
        Dim PCMScriptParameters As New List(Of Tuple(Of String, String, String)) 'List of Tuples

        For Each mapGeoArea As KeyValuePair(Of Int32, String) In LstPropRegion
            ' A region name that contains 'ZZZ' gets a fixed error label instead of an area
            ' lookup.
            If mapGeoArea.Value.Contains("ZZZ") Then
                PCMScriptParameters.Add(New Tuple(Of String, String, String)(country, mapGeoArea.Value, "Resi Error Code"))
            Else
                ' The region ID is mapped to an area ID through the region table, and then to the
                ' area name. A missing entry in either table throws KeyNotFoundException.
                PCMScriptParameters.Add(New Tuple(Of String, String, String)(country, mapGeoArea.Value, LstGeoArea(CInt(IODgeoRegionToResiGeoArea(mapGeoArea.Key)))))
            End If
        Next
        For Each mapGeoArea As KeyValuePair(Of Int32, String) In LstPostcode
            ' Postcode id to region id, then region id to area id, then area name.
            PCMScriptParameters.Add(New Tuple(Of String, String, String)(country, mapGeoArea.Value, LstGeoArea(CInt(IODgeoRegionToResiGeoArea(CInt(IODpostcodeToGeoRegion(mapGeoArea.Key)))))))
        Next
        Return PCMScriptParameters

    End Function
#End Region

#Region "check to see if latest model engines being used - parse methods"
    ''' <summary>
    ''' Parses the version column out of a model check response
    ''' </summary>
    ''' <param name="r"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function parseModelCheckResult(ByVal r As String) As List(Of String)
        ' Expects tab-separated rows split by carriage returns, with a header row, and keeps the
        ' index of the 'VERSION' column. An empty response returns Nothing.
        If r = "" Then Return Nothing

        Dim vIdx As Integer = 0
        Dim lines As New List(Of String)(r.Split(Chr(13)))
        Dim headerLine As New List(Of String)(lines.Item(0).Split(Chr(9)))

        For Each item As String In headerLine
            If item = "VERSION" Then
                vIdx = headerLine.IndexOf(item)
                Exit For
            End If
        Next

        ' Requires more than two lines and a version column other than the first; otherwise the
        ' result is Nothing, because index 0 also stands for 'not found'. Example:
        ' 'NAME<tab>VERSION<CR>A<tab>1.2<CR>B<tab>1.3' yields {'1.2','1.3'}.
        If (lines.Count > 2 And vIdx <> 0) Then
            Dim vers As New List(Of String)
            For Each line As String In lines
                ' IndexOf finds the first equal line, so the header, and any later line whose text
                ' equals the header, are skipped.
                If lines.IndexOf(line) <> 0 Then
                    Dim cSetting As New List(Of String)(line.Split(Chr(9)))
                    ' A row is kept only when it reaches the version column.
                    ' Shorter rows are dropped without notice.
                    If cSetting.Count > vIdx Then
                        vers.Add(cSetting.Item(vIdx))
                    End If
                End If
            Next
            Return vers
        End If
        Return Nothing

    End Function

#End Region


    ''' <summary>
    ''' Compares the current ResiGlobal Model engine with the latest available release
    ''' </summary>
    ''' <param name="thisVersion">Version of the ResiGlobal Model engine this PCM is packaged with</param>
    ''' <param name="strModelID">NUMBER of the ModelID: Currently supported: 3625 - ResiEMEA, 3764 - ResiUK</param>
    ''' <returns>TRUE - engine not current; FALSE - current or not available</returns>
    ''' <remarks></remarks>
    Public Function CheckModelVersion(ByVal thisVersion As String, ByVal strModelID As String) As Boolean

        ' The model ID is sent as the query string of a POST with an empty body, the current
        ' Windows credentials and an extra custom header.
        Dim getQuery As String = "MODEL_ID=" & strModelID

        ' The service's base address: the environment variable FPCM_VERSION_SERVICE when set.
        Dim baseUrl As String = Environment.GetEnvironmentVariable("FPCM_VERSION_SERVICE")
        If String.IsNullOrEmpty(baseUrl) Then baseUrl = "http://model-versions.example:3001"
        Dim url As String = baseUrl & "/srvcdata/ModelCartVersion/SF_current?" & getQuery
        Dim request As System.Net.WebRequest = System.Net.HttpWebRequest.Create(url)
        ' The timeout is in milliseconds, so a silent service delays the caller by up to 10
        ' seconds.
        request.Timeout = 10000
        request.Method = "POST"
        ' Content-Length 0 for the empty body: Mono sends none otherwise, and servers answer 411.
        request.ContentLength = 0
        request.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
        request.Headers("dwbi-header") = "true"

        Try
            Dim response As System.Net.HttpWebResponse = CType(request.GetResponse(), System.Net.HttpWebResponse)
            If response.StatusCode = Net.HttpStatusCode.OK Then
                Dim dataStream As System.IO.Stream = response.GetResponseStream()
                Dim reader As System.IO.StreamReader = New System.IO.StreamReader(dataStream)

                ' Read the content.
                Dim responseFromServer As String = reader.ReadToEnd()

                ' Clean up the streams.
                reader.Close()
                dataStream.Close()

                Dim availableVersions As List(Of String) = parseModelCheckResult(responseFromServer)

                If availableVersions IsNot Nothing Then
                    ' True only when the answer is 200 OK, parses into a version list, and that
                    ' list lacks thisVersion. The match is exact text, so '2.3' and '2.30' differ.
                    Return (Not availableVersions.Contains(thisVersion))
                End If
            End If
        Catch ex As Exception
            ' Any failure, whether network, an HTTP error status or parsing, ends in False, the
            ' same answer as 'current'. An unreachable service therefore never triggers the
            ' version warning.
            Dim message As String = ex.Message
            ' LOG this exception
            ' LOG the message
        End Try
        Return False


    End Function


End Module
