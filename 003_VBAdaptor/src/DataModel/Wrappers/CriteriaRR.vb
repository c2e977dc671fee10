' Fills the recovery-rate criteria block of a workbook from four CSV files, one of which is read
' twice into two different areas. Initialise builds the named locations from the anchor cell,
' refreshes, and keeps a copy of a valid block. LoadData writes each file's header and chosen
' lines into one cached array at named start cells, then passes the array to Refresh. Each
' section's lines come from a list of zero-based line indices built just before its ReadCSV call.
' LoadData reads coords_, so it must follow Initialise.
Imports Microsoft.Office.Interop
Imports VBAdaptor.PcmTypes

Namespace DataModel.Wrappers


    Public Module CriteriaRR


        Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
            Return New pvWrapperCriteriaRR(_wkbk)
        End Function


        Public Class pvWrapperCriteriaRR
            Inherits ExcelWrapperBase
            Public Sub New(ByRef _wkbk As Excel.Workbook)
                MyBase.New(_wkbk, "statDataRRFirstCell")
                Me.blockName_ = "RRDataTop"
            End Sub
            Public Overrides Sub Initialise(ByRef xmlInput As VBAdaptor.pvXML.IOData)
                MyBase.coords_ = New VBAdaptor.DataModel.Locations.LocationsCriteriaRR(MyBase.topLeft_)
                Me.Refresh()

                ' '' If the initial block is good then keep a copy
                If MyBase.IsValidWrapper() Then
                    ' The snapshot is taken the same way as in the other criteria wrappers: a
                    ' zero-based, row-major copy of the block's values.
                    Dim _data As Object(,) = MyBase.DataBlock.AllData
                    ReDim MyBase.originalData_(_data.GetLength(0) - 1, _data.GetLength(1) - 1)
                    Array.Copy(MyBase.DataBlock.AllData, MyBase.originalData_, _data.Length)
                End If
            End Sub


            Public Sub LoadData(ByVal pathName As String)

                Dim _coordPair As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                ' Every section below writes into this single array. A missing file leaves its
                ' area as cached.
                Dim _data As Object(,) = Me.RefreshCacheHelper(Me.coords_, Me.topLeft_)

                ' Use this to hard-code the selection
                Dim _list1 As New List(Of Integer)
                _list1.Add(3)
                _coordPair = Me.coords_.Item("statDataRRABSSeniorStart")
                ReadCSV(pvUtilities.CombinePaths(pathName, "ABS_RECOVERY_RATES.csv"), _data, _coordPair, _list1)

                Dim _list2 As New List(Of Integer)            'Can also use this approach
                With _list2
                    .Add(97)
                    .Add(98)
                End With
                _coordPair = Me.coords_.Item("statDataRRABSNonSeniorStart")
                ReadCSV(pvUtilities.CombinePaths(pathName, "ABS_RECOVERY_RATES.csv"), _data, _coordPair, _list2)

                Dim _list3 As New List(Of Integer)
                With _list3
                    ' The order here does not matter, because ReadCSV only tests membership. Lines
                    ' go out in file order (9, 31, 32, 44, 63, 74, 86, 94) at row offsets 1 to 8.
                    .Add(31)
                    .Add(32)
                    .Add(86)
                    .Add(94)
                    .Add(44)
                    .Add(9)
                    .Add(63)
                    .Add(74)
                End With
                _coordPair = Me.coords_.Item("statDataRRMVDCMCLStart")
                ReadCSV(pvUtilities.CombinePaths(pathName, "SME_MVDS_CMCL_POST2010.csv"), _data, _coordPair, _list3)

                Dim _list4 As New List(Of Integer)
                For idx As Integer = 78 To 562 Step 1
                    _list4.Add(idx)
                Next
                _coordPair = Me.coords_.Item("statDataRRCorpStart")
                ReadCSV(pvUtilities.CombinePaths(pathName, "CORPORATE_RECOVERY_RATES.csv"), _data, _coordPair, _list4)

                Dim _list5 As New List(Of Integer)
                For idx As Integer = 2 To 7 Step 1
                    _list5.Add(idx)
                Next
                _coordPair = Me.coords_.Item("statDataRRRatingStart")
                ReadCSV(pvUtilities.CombinePaths(pathName, "RATING_RECOVERY_RATES.csv"), _data, _coordPair, _list5)
                ' Refresh 
                MyBase.Refresh(_data)

            End Sub
            ''' <summary>
            ''' Fields start at the start cell's own column, with no counter column. A line whose
            ''' first field is empty is not skipped: its lead is empty, so it is still written if
            ''' its index is listed.
            ''' </summary>
            Public Sub ReadCSV(pathAndFileName As String, ByRef data(,) As Object, coords As VBAdaptor.PcmTypes.CoordinatePair, ByRef selectIdxList As List(Of Integer))


                If IO.File.Exists(pathAndFileName) Then
                    ' Read lines 
                    Dim lines() As String = IO.File.ReadAllText(pathAndFileName).Split(Environment.NewLine)

                    Dim cells() As String
                    Dim idx As Integer = 1
                    For rowIdx As Integer = 0 To UBound(lines)

                        cells = lines(rowIdx).Trim.Split(",")
                        ' lead is empty when nothing comes before the first comma, so the code
                        ' never indexes into an empty first field.
                        Dim lead As String = If(cells(0).Length > 0, cells(0).Substring(0, 1), "")

                        ' Check for special characters
                        Select Case lead

                            Case "/" ' Is a header line
                                ' A header line overwrites the start row itself. The column count
                                ' comes from the file's first line, so a header line needs at
                                ' least that many fields.
                                For colIdx As Integer = 0 To UBound(lines(0).Split(","))
                                    data(coords.TopLeft.Row, coords.TopLeft.Col + colIdx) = cells(colIdx) ' Write the whole thing
                                Next colIdx

                        End Select


                        '' Note that these are protective validations to prevent us copying data in the template file that is already populated
                        If lead <> "@" And lead <> "/" _
                            AndAlso selectIdxList.Contains(rowIdx) Then

                            ' Lines whose lead is "@" or "/" are never written as data, even when
                            ' listed.
                            For colIdx As Integer = 0 To UBound(lines(0).Split(","))
                                data(coords.TopLeft.Row + idx, coords.TopLeft.Col + colIdx) = cells(colIdx)
                            Next colIdx

                            ' idx restarts at 1 on every call, so each section begins just below
                            ' its own start cell.
                            idx += 1

                        End If
                    Next rowIdx
                End If

            End Sub

        End Class

    End Module


End Namespace
