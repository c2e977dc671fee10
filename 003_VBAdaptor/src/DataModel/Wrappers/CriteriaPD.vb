' Fills the probability-of-default criteria block of a workbook from two CSV files in one folder.
' Initialise builds the named cell locations from the anchor cell, refreshes, and keeps a copy of
' the block when the wrapper is valid. LoadData takes a cached copy of the block array and lets
' ReadCSV write each file's header and chosen lines below a named start cell. It then passes the
' filled array back through Refresh. LoadData reads coords_, which Initialise assigns, so it must
' run after Initialise, as the factory's GetWrapper does.
Imports Microsoft.Office.Interop

Namespace DataModel.Wrappers


    Public Module CriteriaPD


        ''' <summary>
        ''' Matches the factory's WrapperConstructor delegate, so it can be registered by address.
        ''' </summary>
        Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
            Return New pvWrapperCriteriaPD(_wkbk)
        End Function

        Public Class pvWrapperCriteriaPD
            Inherits ExcelWrapperBase

            Public Sub New(ByRef _wkbk As Excel.Workbook)
                MyBase.New(_wkbk, "statDataPDFirstCell")
                Me.blockName_ = "RRDataTop"
            End Sub

            Public Overrides Sub Initialise(ByRef xmlInput As VBAdaptor.pvXML.IOData)

                ' LoadData looks up its named start cells in coords_, so those lookups depend on
                ' this assignment having run.
                MyBase.coords_ = New VBAdaptor.DataModel.Locations.LocationsCriteriaPD(MyBase.topLeft_)
                Me.Refresh()

                ' '' If the initial block is good then keep a copy
                If MyBase.IsValidWrapper() Then
                    ' The snapshot is a zero-based array of the same shape. Array.Copy walks both
                    ' arrays in row-major order, so a 3 by 4 block copies its 12 values cell for
                    ' cell, even when AllData is one-based.
                    Dim _data As Object(,) = MyBase.DataBlock.AllData
                    ReDim MyBase.originalData_(_data.GetLength(0) - 1, _data.GetLength(1) - 1)
                    Array.Copy(MyBase.DataBlock.AllData, MyBase.originalData_, _data.Length)
                End If

            End Sub

            Public Overrides Sub Clear()
                ' Clearing an invalid wrapper does nothing. Otherwise the emptied block is pushed
                ' out with Publish.
                If MyBase.IsValidWrapper Then
                    MyBase.DataBlock.ClearAllData()
                    Publish()
                End If
            End Sub

            Public Sub LoadData(ByVal pathName As String)
                Dim _coordPair As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                ' Both files write into this one array, so cells outside their target areas keep
                ' their cached values when the array reaches Refresh.
                Dim _data As Object(,) = Me.RefreshCacheHelper(Me.coords_, Me.topLeft_)

                'there are two csv's for these Criteria
                'DEFAULT PROBABILITIES - BASE
                _coordPair = Me.coords_.Item("statDataPDInputStart")
                ' If a file does not exist, ReadCSV writes nothing and its area keeps the cached
                ' values.
                ReadCSV(pvUtilities.CombinePaths(pathName, "DEFAULT_PROBABILITIES_BASE.csv"), _data, _coordPair)

                'confidence intervals for corporate Criteria
                _coordPair = Me.coords_.Item("statDataPDOutputStart")
                ReadCSV(pvUtilities.CombinePaths(pathName, "CORPORATE_CONFIDENCE_INTERVALS.csv"), _data, _coordPair)

                ' Refresh 
                MyBase.Refresh(_data)
            End Sub
            ''' <summary>
            ''' Each listed number is a zero-based line index in the file, counting blank and header
            ''' lines too. Chosen lines go one per row below the start cell, in file order. Each row
            ''' holds a counter value in the start column and the line's fields from the next column
            ''' on.
            ''' </summary>
            Public Sub ReadCSV(pathAndFileName As String, ByRef data(,) As Object, coords As VBAdaptor.PcmTypes.CoordinatePair)
                'Use this to hard-code the selection
                Dim _list1 As New List(Of Integer)
                ' The indices are 3, 14, then every 12 from 26 up to 362, which is 31 lines in
                ' all.
                _list1.Add(3)
                _list1.Add(14)
                _list1.Add(26)
                _list1.Add(38)
                _list1.Add(50)
                _list1.Add(62)
                _list1.Add(74)
                _list1.Add(86)
                _list1.Add(98)
                _list1.Add(110)
                _list1.Add(122)
                _list1.Add(134)
                _list1.Add(146)
                _list1.Add(158)
                _list1.Add(170)
                _list1.Add(182)
                _list1.Add(194)
                _list1.Add(206)
                _list1.Add(218)
                _list1.Add(230)
                _list1.Add(242)
                _list1.Add(254)
                _list1.Add(266)
                _list1.Add(278)
                _list1.Add(290)
                _list1.Add(302)
                _list1.Add(314)
                _list1.Add(326)
                _list1.Add(338)
                _list1.Add(350)
                _list1.Add(362)


                If IO.File.Exists(pathAndFileName) Then
                    ' Read lines 
                    Dim lines() As String = IO.File.ReadAllText(pathAndFileName).Split(Environment.NewLine)

                    Dim cells() As String
                    ' idx is the output row offset. Starting at 1 puts the first chosen line
                    ' directly below the header row.
                    Dim idx As Integer = 1
                    For rowIdx As Integer = 0 To UBound(lines)
                        'read to rowIdx

                        'split on comma letters
                        cells = lines(rowIdx).Trim.Split(",")
                        ' Blank lines are skipped, but rowIdx still advances, so they count
                        ' towards the listed indices.
                        If cells(0).Length = 0 Then Continue For

                        ' Check for special characters
                        Select Case cells(0)(0)

                            Case "/" ' Is a header line
                                'Writing this as entire row in one go
                                For colIdx As Integer = 0 To UBound(lines(0).Split(",")) 'header line
                                    data(coords.TopLeft.Row, coords.TopLeft.Col + colIdx + 1) = cells(colIdx)
                                Next colIdx

                        End Select


                        '' Note that these are protective validations to prevent us copying data in the template file that is already populated
                        If cells(0)(0) <> "@" And cells(0)(0) <> "/" _
                        AndAlso _list1.Contains(rowIdx) Then

                            'write to first cell in that line
                            data(coords.TopLeft.Row + idx, coords.TopLeft.Col) = Math.Max(1, (idx - 1) * 12)

                            ' Lines starting with "@" or "/" are never written as data, even when
                            ' listed. The line above writes Math.Max(1, (idx - 1) * 12) in the
                            ' start column: idx 1, 2 and 3 give 1, 12 and 24.
                            For colIdx As Integer = 0 To UBound(lines(0).Split(","))
                                data(coords.TopLeft.Row + idx, coords.TopLeft.Col + colIdx + 1) = cells(colIdx)
                            Next colIdx

                            ' Only written lines advance idx, so skipped lines leave no gaps in
                            ' the output.
                            idx += 1

                        End If
                    Next rowIdx
                End If
            End Sub

        End Class
    End Module
End Namespace
