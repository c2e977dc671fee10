Imports Microsoft.Office.Interop

Namespace DataModel.Wrappers


    Public Module CriteriaSME


        Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
            Return New pvWrapperCriteriaSME(_wkbk)
        End Function

        Public Class pvWrapperCriteriaSME
            Inherits ExcelWrapperBase

            Public Sub New(ByRef _wkbk As Excel.Workbook)
                MyBase.New(_wkbk, "statDataSMEFirstCell")
                Me.blockName_ = "SMEDataTop"
            End Sub

            Public Overrides Sub Initialise(ByRef xmlInput As VBAdaptor.pvXML.IOData)

                ' These location offsets are measured from topLeft_. LoadData's start-cell lookups
                ' all go through the object built here.
                MyBase.coords_ = New VBAdaptor.DataModel.Locations.LocationsCriteriaSME(MyBase.topLeft_)
                Me.Refresh()

                ' '' If the initial block is good then keep a copy
                If MyBase.IsValidWrapper() Then
                    ' The copy is zero-based and taken in row-major order, so the snapshot matches
                    ' the block cell for cell.
                    Dim _data As Object(,) = MyBase.DataBlock.AllData
                    ReDim MyBase.originalData_(_data.GetLength(0) - 1, _data.GetLength(1) - 1)
                    Array.Copy(MyBase.DataBlock.AllData, MyBase.originalData_, _data.Length)
                End If

            End Sub

            Public Sub LoadData(ByVal pathName As String)
                Dim _coordPair As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                ' All writes below go into this single array. Cells outside the written areas keep
                ' their cached values when the array reaches Refresh.
                Dim _data As Object(,) = Me.RefreshCacheHelper(Me.coords_, Me.topLeft_)

                'Read SMEs
                Dim _list1 As New List(Of Integer)
                For _idx As Integer = 2 To 826
                    _list1.Add(_idx)
                Next
                _coordPair = Me.coords_.Item("statDataSMENACECodesStart")
                ReadCSV(pvUtilities.CombinePaths(pathName, "NACE_CODE_CORP_INDUSTRY_MAP.csv"), _data, _coordPair, _list1)

                'Get SMEs      
                Dim _smeMapping As List(Of Tuple(Of String, String, String)) = New List(Of Tuple(Of String, String, String))(globalData.ValidationData.Instance().GetSMERMBSDDLocALL())

                'Set the coordinate pairs
                Dim _belgium As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                Dim _spain As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                Dim _france As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                Dim _germany As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                Dim _greece As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                Dim _ireland As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                Dim _italy As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                Dim _netherlands As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                Dim _portugal As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                Dim _uk As VBAdaptor.PcmTypes.CoordinatePair = Nothing

                ' Each lookup gives the start cell of one country's column. Labels go below that
                ' cell, never on it.
                _belgium = coords_.Item("statDataSMEMVDBELStart")
                _spain = coords_.Item("statDataSMEMVDESPStart")
                _france = coords_.Item("statDataSMEMVDFRAStart")
                _germany = coords_.Item("statDataSMEMVDGERStart")
                _greece = coords_.Item("statDataSMEMVDGREStart")
                _ireland = coords_.Item("statDataSMEMVDIRLStart")
                _italy = coords_.Item("statDataSMEMVDITAStart")
                _netherlands = coords_.Item("statDataSMEMVDNEDStart")
                _portugal = coords_.Item("statDataSMEMVDPORStart")
                _uk = coords_.Item("statDataSMEMVDUKStart")

                'Iterators
                Dim iterBel As Long = 1
                ' Each counter is the next row offset for its country. Starting at 1 puts the
                ' first label directly below the start cell.
                Dim iterSpa As Long = 1
                Dim iterFra As Long = 1
                Dim iterGer As Long = 1
                Dim iterGre As Long = 1
                Dim iterIrl As Long = 1
                Dim iterIta As Long = 1
                Dim iterNet As Long = 1
                Dim iterPor As Long = 1
                Dim iterUk As Long = 1

                ' The tuples were copied into a new list, so the loop walks that copy. The first
                ' item is lowercased and tested with Contains in a fixed order: the first country
                ' name found wins, and a tuple naming none is skipped. For example, ("Belgium",
                ' "A", "B") writes "A - B" one row below the Belgian start, and the next Belgian
                ' tuple goes a row lower.
                For Each _sme As Tuple(Of String, String, String) In _smeMapping

                    If _sme.Item1.ToLower.Contains("belgium") Then
                        _data(_belgium.TopLeft.Row + iterBel, _belgium.TopLeft.Col) = _sme.Item2 & " - " & _sme.Item3
                        iterBel = iterBel + 1

                    ElseIf _sme.Item1.ToLower.Contains("spain") Then
                        _data(_spain.TopLeft.Row + iterSpa, _spain.TopLeft.Col) = _sme.Item2 & " - " & _sme.Item3
                        iterSpa = iterSpa + 1

                    ElseIf _sme.Item1.ToLower.Contains("france") Then
                        _data(_france.TopLeft.Row + iterFra, _france.TopLeft.Col) = _sme.Item2 & " - " & _sme.Item3
                        iterFra = iterFra + 1

                    ElseIf _sme.Item1.ToLower.Contains("germany") Then
                        _data(_germany.TopLeft.Row + iterGer, _germany.TopLeft.Col) = _sme.Item2 & " - " & _sme.Item3
                        iterGer = iterGer + 1

                    ElseIf _sme.Item1.ToLower.Contains("greece") Then
                        _data(_greece.TopLeft.Row + iterGre, _greece.TopLeft.Col) = _sme.Item2 & " - " & _sme.Item3
                        iterGre = iterGre + 1

                    ElseIf _sme.Item1.ToLower.Contains("ireland") Then
                        _data(_ireland.TopLeft.Row + iterIrl, _ireland.TopLeft.Col) = _sme.Item2 & " - " & _sme.Item3
                        iterIrl = iterIrl + 1

                    ElseIf _sme.Item1.ToLower.Contains("italy") Then
                        _data(_italy.TopLeft.Row + iterIta, _italy.TopLeft.Col) = _sme.Item2 & " - " & _sme.Item3
                        iterIta = iterIta + 1

                    ElseIf _sme.Item1.ToLower.Contains("netherlands") Then
                        _data(_netherlands.TopLeft.Row + iterNet, _netherlands.TopLeft.Col) = _sme.Item2 & " - " & _sme.Item3
                        iterNet = iterNet + 1

                    ElseIf _sme.Item1.ToLower.Contains("portugal") Then
                        _data(_portugal.TopLeft.Row + iterPor, _portugal.TopLeft.Col) = _sme.Item2 & " - " & _sme.Item3
                        iterPor = iterPor + 1

                    ElseIf _sme.Item1.ToLower.Contains("united kingdom") Then
                        _data(_uk.TopLeft.Row + iterUk, _uk.TopLeft.Col) = _sme.Item2 & " - " & _sme.Item3
                        iterUk = iterUk + 1

                    End If
                Next

                ' Refresh 
                MyBase.Refresh(_data)

            End Sub
            ''' <summary>
            ''' Listed numbers are zero-based file line indices. Chosen lines are written from the
            ''' start cell's own column, one row per line below it, in file order, regardless of
            ''' list order. A missing file writes nothing.
            ''' </summary>
            Public Sub ReadCSV(pathAndFileName As String, ByRef data(,) As Object, coords As VBAdaptor.PcmTypes.CoordinatePair, ByRef selectIdxList As List(Of Integer))
                If IO.File.Exists(pathAndFileName) Then
                    ' Read lines 
                    Dim lines() As String = IO.File.ReadAllText(pathAndFileName).Split(Environment.NewLine)

                    Dim cells() As String
                    Dim idx As Integer = 1
                    For rowIdx As Integer = 0 To UBound(lines)

                        cells = lines(rowIdx).Trim.Split(",")
                        ' Skipped blank lines still advance rowIdx, so a blank line shifts which
                        ' content the later indices point at.
                        If cells(0).Length = 0 Then Continue For

                        ' Check for special characters
                        Select Case cells(0)(0)

                            ' Header lines go into the start row itself, so each "/" line
                            ' overwrites the one before.
                            Case "/" ' Is a header line
                                ' The column count is that of the file's first line, so a header
                                ' line needs at least that many fields.
                                For colIdx As Integer = 0 To UBound(lines(0).Split(","))
                                    data(coords.TopLeft.Row, coords.TopLeft.Col + colIdx) = cells(colIdx) ' Write the whole thing
                                Next colIdx

                        End Select


                        '' Note that these are protective validations to prevent us copying data in the template file that is already populated
                        If cells(0)(0) <> "@" And cells(0)(0) <> "/" _
                            AndAlso selectIdxList.Contains(rowIdx) Then

                            ' Lines starting with "@" or "/" are never written as data, even when
                            ' listed. Each written line also needs as many fields as the first
                            ' line.
                            For colIdx As Integer = 0 To UBound(lines(0).Split(","))
                                data(coords.TopLeft.Row + idx, coords.TopLeft.Col + colIdx) = cells(colIdx)
                            Next colIdx

                            ' idx advances only for written lines and restarts at 1 on each call,
                            ' so the rows below the start cell have no gaps.
                            idx += 1

                        End If
                    Next rowIdx
                End If

            End Sub

        End Class

    End Module

End Namespace
