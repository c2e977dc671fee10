' Keeps a worksheet region of six two-column mapping tables (keyed MapIndustryIN, MapCltTypeIN,
' MapBankIRIN, MapAmoMethodIN, MapPayFrequIN and MapSMEIRBasisIN) in step with the XML input, the
' global ValidationData singleton and the sheet. Initialise locates the region, blanks it, loads
' it from XML, rebuilds it and snapshots the result for Reset. ReadFromXML and ReadFromSingleton
' load data: each fills a cached array at every table's coordinates, rebuilds block_ through
' Refresh(data) and trims it to the longest table. WriteToXML and WriteToSingleton save data: each
' reads the rows back from block_ by table key. Refresh() sizes its sheet read by probing for data
' in 1000-row steps. Validate also sets up drop-down lists on the mapped columns while sheet
' protection is lifted.
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.Utilities
Imports vbExcel = Microsoft.Office.Interop.Excel

Namespace DataModel.Wrappers

    Public Module SMEMapping
        ''' <summary>
        '''   Make the specific mapping ExcelWrapperBase implementation - SME
        ''' </summary>
        Public Function MakeWrapper(ByRef _wkbk As vbExcel.Workbook) As WrapperBase
            ' The workbook goes straight to the constructor, which anchors the wrapper at the
            ' MapFirstCell name; callers receive it typed as WrapperBase.
            Return New pvWrapperMappingSME(_wkbk)
        End Function

        Partial Public Class pvWrapperMappingSME
            Inherits ExcelWrapperBase

            ''' <summary>
            ''' Validation list names; ValidateDropDownMenus passes the industry, amortisation,
            ''' frequency, basis and collateral names to ResetValidationListWithRangeFormula.
            ''' </summary>
            Protected Const CountryValidationListName As String = "SMECountryValidationListMappingName"
            Protected Const IndustryValidationListName As String = "SMEIndustryValidationListName"
            Protected Const AmoProfileListName As String = "SMEAmoProfileList"
            Protected Const PayFreqListName As String = "SMEPayFreqList"
            Protected Const LoanBasisIntName As String = "SMEBasInt"
            Protected Const collateralTypeListName As String = "SMECollateralType"
            Protected Const locationListName As String = "SMElocationListName"
            Protected ReadOnly makeLowerCase As Converter(Of String, String) = AddressOf LCase

            ''' <summary>
            ''' Set in the constructor from the same workbook that is handed to the base
            ''' constructor.
            ''' </summary>
            Private wkbkGui_ As vbExcel.Workbook
            ''' <summary>
            ''' Fetched from the singleton when the object is built, and fetched again on every
            ''' Validate call, so it follows later changes in the singleton.
            ''' </summary>
            Protected strPathResiEMEA_ As String = globalData.ValidationData.Instance().GetResiGlobalLocation()

            Sub New(ByRef _wkbk As vbExcel.Workbook)
                ' blockName_ is the name carried by every Block created in the two Refresh
                ' overloads.
                MyBase.New(_wkbk, "MapFirstCell")
                blockName_ = "SMEMappingTop"
                wkbkGui_ = _wkbk
            End Sub

            Public Overrides Sub Initialise(ByRef xmlInput As pvXML.IOData)

                ' coords_ must exist before any Refresh, because both Refresh overloads and
                ' NumberRows look up the table positions in it.
                coords_ = New DataModel.Locations.LocationsMappingSME(topLeft_)

                ' Builds block_ from the current sheet contents, so that Clear has a block to
                ' blank before the XML is loaded.
                Refresh()

                If IsValidWrapper Then
                    Clear()

                    ' Write the data to this wrapper
                    ReadFromXML(xmlInput)
                    ' ReadFromXML only rebuilds block_ in memory; Publish is what sends the loaded
                    ' block out.
                    Publish()

                    '---------Invoke Refresh again to take account of the change in number of rows --- need to re-set the block. 
                    Refresh()

                    ' Get the reference data 
                    ReDim originalData_(block_.AllData.GetUpperBound(0), block_.AllData.GetUpperBound(1))
                    ' Snapshot used by Reset. Both arrays have the same bounds, so copying Length
                    ' elements covers every cell; the cell objects themselves are copied as
                    ' references.
                    Array.Copy(block_.AllData, originalData_, block_.AllData.Length)
                End If

            End Sub
            ''' <summary>
            ''' Return the number of rows in 'coordsRange'
            ''' </summary>
            ''' <param name="_data">data array on which we are working</param>
            ''' <returns>number of rows</returns>
            Public Function NumberRows(_data(,) As Object, ByVal key As String) As Integer
                ' Counts entries with pvUtilities.NumberItems, starting from the key's top-left
                ' cell in the supplied array. This lets a table height be taken from an array
                ' before block_ is rebuilt from it.
                Return pvUtilities.NumberItems(coords_(key).TopLeft, _data)
            End Function

            ''' <summary>
            ''' Same count over the current block_; WriteToSingleton, WriteToXML and
            ''' ValidateDropDownMenus use it to bound their row loops.
            ''' </summary>
            Public Function NumberRows(ByVal key As String) As Integer
                Return pvUtilities.NumberItems(coords_(key).TopLeft, block_.AllData)
            End Function

            Public Overrides Sub ReadFromXML(ByRef xmlInput As pvXML.IOData)
                Dim pair As CoordinatePair = Nothing
                ' Starts from the array that RefreshCacheHelper returns; tables missing from the
                ' XML keep whatever that array holds.
                Dim data(,) As Object = RefreshCacheHelper(coords_, topLeft_)

                Dim count As Int64 = 0
                Dim mapBusCountry_Sme As New Dictionary(Of String, String)
                ' Replaces the empty dictionary created just above. It maps older industry codes
                ' to current ones and is consulted only for the industry table.
                mapBusCountry_Sme = globalData.ValidationData.Instance().GetMappingOldCorpIndustryToNewIndustry()

                With xmlInput
                    If xmlInput.Mapping IsNot Nothing Then

                        ' Each table is written downward from its pair's top-left cell, one row
                        ' per XML item: the label goes to offset 0 and the mapped value to offset
                        ' 1.
                        pair = coords_("MapIndustryIN")
                        If xmlInput.Mapping.tblIndustry IsNot Nothing Then
                            Dim subcount As Int64 = 0
                            ' Only the industry table rewrites its second column through the
                            ' old-to-new mapping; the other string tables copy s2 unchanged.
                            For Each item As pvXML.pSS In xmlInput.Mapping.tblIndustry
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = item.s1
                                'description

                                Dim NewCode = If(item.s2, "").ToLower.Trim()
                                Dim bscny As String = ""
                                ' The lookup key is s2 lowercased and trimmed, so keys in this
                                ' dictionary must be in that form to match. A missing s2 is
                                ' looked up as an empty string. On a match the replacement value is written;
                                ' otherwise s2 is written exactly as read, without lowercasing or
                                ' trimming.
                                If mapBusCountry_Sme.TryGetValue(NewCode, bscny) Then
                                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = bscny
                                Else
                                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = item.s2
                                End If


                                subcount += 1
                            Next
                            ' count tracks the longest table seen so far and is later used to trim
                            ' the block. Example: 5 industry rows then 8 collateral rows leave
                            ' count at 8.
                            count = Math.Max(count, subcount)
                        End If

                        pair = coords_("MapCltTypeIN")
                        If xmlInput.Mapping.tblCltType IsNot Nothing Then
                            Dim subcount As Int64 = 0
                            For Each item As pvXML.pSS In xmlInput.Mapping.tblCltType
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = item.s1
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = item.s2
                                subcount += 1
                            Next
                            count = Math.Max(count, subcount)

                        End If

                        pair = coords_("MapBankIRIN")
                        If xmlInput.Mapping.tblBankIR IsNot Nothing Then
                            Dim subcount As Int64 = 0
                            ' Bank-rate items hold a string and a number, so offset 1 receives the
                            ' numeric item.d rather than a second string.
                            For Each item As pvXML.pSD In xmlInput.Mapping.tblBankIR
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = item.s
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = item.d
                                subcount += 1
                            Next
                            count = Math.Max(count, subcount)
                        End If

                        'SME - Mapping Amortisation Profile
                        pair = coords_("MapAmoMethodIN")
                        If xmlInput.Mapping.tblAmoMethod IsNot Nothing Then
                            Dim subcount As Int64 = 0
                            For Each item As pvXML.pSS In xmlInput.Mapping.tblAmoMethod
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = item.s1
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = item.s2
                                subcount += 1
                            Next
                            count = Math.Max(count, subcount)
                        End If

                        'SME - Mapping Payment Frequency
                        pair = coords_("MapPayFrequIN")
                        If xmlInput.Mapping.tblPayFrequ IsNot Nothing Then
                            Dim subcount As Int64 = 0
                            For Each item As pvXML.pSS In xmlInput.Mapping.tblPayFrequ
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = item.s1
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = item.s2
                                subcount += 1
                            Next
                            count = Math.Max(count, subcount)
                        End If

                        'SME - Mapping Loan Interest Rate Basis
                        pair = coords_("MapSMEIRBasisIN")
                        If xmlInput.Mapping.tblLoanIntBasis IsNot Nothing Then
                            Dim subcount As Int64 = 0
                            For Each item As pvXML.pSS In xmlInput.Mapping.tblLoanIntBasis
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = item.s1
                                data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = item.s2
                                subcount += 1
                            Next
                            count = Math.Max(count, subcount)
                        End If

                    End If
                    ' Rebuilds block_ from the filled array; Refresh(data) sizes the block to the
                    ' longest of the six tables it finds there.
                    Refresh(data)

                    pair = coords_("MapIndustryIN")
                    ' The trim point is the industry table's first row plus count. Example: a top
                    ' row of 2 and a count of 8 trim at 10. When the XML has no Mapping section,
                    ' count stays 0 and the trim point is the industry start row.
                    block_.TrimData(pair.TopLeft.Row + count)
                End With

            End Sub

            Public Overrides Sub WriteToSingleton()
                ' Rereads the sheet first, so values the user has typed since the last load are
                ' the ones that reach the singleton.
                Refresh()

                'SME - Industry
                Dim NumRows As Integer = Me.NumberRows("MapIndustryIN")
                Dim localMapIndustry As New Dictionary(Of String, String)
                For i As Integer = 0 To NumRows - 1
                    Dim valueGallemex As String = ""
                    Dim valueIn As String = ""
                    If Me.GetObjectStr("MapIndustryIN", valueIn, i, 0) Then
                        If Me.GetObjectStr("MapIndustryGallemex", valueGallemex, i, 0) Then
                            ' Labels are read trimmed, so one repeated with a trailing space
                            ' takes the later row's category. Rows with no readable input label
                            ' are skipped. A missing standard category is stored as an empty
                            ' string.
                            localMapIndustry(valueIn) = valueGallemex
                        Else
                            localMapIndustry(valueIn) = ""
                        End If
                    End If
                Next
                ' Each table reaches the singleton as a new dictionary built here from the sheet
                ' rows.
                globalData.ValidationData.Instance.SetUMapIndustry(localMapIndustry)

                'Counterparty type
                NumRows = Me.NumberRows("MapCltTypeIN")
                Dim localMapCltType As New Dictionary(Of String, String)
                For i As Integer = 0 To NumRows - 1
                    Dim valueGallemex As String = ""
                    Dim valueIn As String = ""
                    ' Follows the industry pattern: a repeated label overwrites the earlier row
                    ' through the indexer, and an unreadable mapped cell is stored as an empty
                    ' string.
                    If Me.GetObjectStr("MapCltTypeIN", valueIn, i, 0) Then
                        If Me.GetObjectStr("MapCltTypeGallemex", valueGallemex, i, 0) Then
                            localMapCltType(valueIn) = valueGallemex
                        Else
                            localMapCltType(valueIn) = ""
                        End If
                    End If
                Next
                globalData.ValidationData.Instance.SetUMapCltType(localMapCltType)

                'SME - Amortisation Method
                NumRows = Me.NumberRows("MapAmoMethodIN")
                Dim localMapAmoMtd As New Dictionary(Of String, String)
                For i As Integer = 0 To NumRows - 1
                    Dim valueGallemex As String = ""
                    Dim valueIn As String = ""
                    If Me.GetObjectStr("MapAmoMethodIN", valueIn, i, 0) Then
                        If Me.GetObjectStr("MapAmoMethodGallemex", valueGallemex, i, 0) Then
                            localMapAmoMtd(valueIn) = valueGallemex
                        Else
                            localMapAmoMtd(valueIn) = ""
                        End If
                    End If
                Next
                globalData.ValidationData.Instance.SetUMapAmoMethod(localMapAmoMtd)

                'SME - Payment frequency
                NumRows = Me.NumberRows("MapPayFrequIN")
                Dim localMapPayFre As New Dictionary(Of String, String)
                For i As Integer = 0 To NumRows - 1
                    Dim valueGallemex As String = ""
                    Dim valueIn As String = ""
                    If Me.GetObjectStr("MapPayFrequIN", valueIn, i, 0) Then
                        If Me.GetObjectStr("MapPayFrequGallemex", valueGallemex, i, 0) Then
                            localMapPayFre(valueIn) = valueGallemex
                        Else
                            localMapPayFre(valueIn) = ""
                        End If
                    End If
                Next
                globalData.ValidationData.Instance.SetUMapPayFrequ(localMapPayFre)

                'Bank Interest Rate
                NumRows = Me.NumberRows("MapBankIRIN")
                Dim localMapBankIR As New Dictionary(Of String, String)
                For i As Integer = 0 To NumRows - 1
                    Dim valuePeriod As String = ""
                    Dim valueIn As String = ""
                    If Me.GetObjectStr("MapBankIRIN", valueIn, i, 0) Then
                        ' The bank-rate value column is MapBankIRPD and is read as a string here,
                        ' whereas WriteToXML reads the same column through GetObjectDec.
                        If Me.GetObjectStr("MapBankIRPD", valuePeriod, i, 0) Then
                            localMapBankIR(valueIn) = valuePeriod
                        Else
                            localMapBankIR(valueIn) = ""
                        End If
                    End If
                Next
                globalData.ValidationData.Instance.SetUMapBankIR(localMapBankIR)


                'SME - Loan Interest Rate Basis
                NumRows = Me.NumberRows("MapSMEIRBasisIN")
                Dim localMapIrBasis As New Dictionary(Of String, String)
                For i As Integer = 0 To NumRows - 1
                    Dim valueGallemex As String = ""
                    Dim valueIn As String = ""
                    If Me.GetObjectStr("MapSMEIRBasisIN", valueIn, i, 0) Then
                        If Me.GetObjectStr("MapSMEIRBasisGallemex", valueGallemex, i, 0) Then
                            localMapIrBasis(valueIn) = valueGallemex
                        Else
                            localMapIrBasis(valueIn) = ""
                        End If
                    End If
                Next
                globalData.ValidationData.Instance.SetUMapLoanIntBas(localMapIrBasis)

            End Sub

            Public Overrides Sub WriteToXML(ByRef xmlInput As pvXML.IOData)
                Dim temp As String = ""
                ' Receives the bank-rate value from GetObjectDec; it starts as 0 converted to a
                ' string.
                Dim txtNumber As String = CDbl(0)

                ' Creates the Mapping section if it is absent, so the table assignments below have
                ' a target.
                If xmlInput.Mapping Is Nothing Then
                    xmlInput.Mapping = New pvXML.IODataMapping
                End If

                'SME - Industry Mapping
                Dim NumRows As Integer = Me.NumberRows("MapIndustryIN")
                ' Sized from the block's row count. With zero rows, the upper bound of -1 gives an
                ' empty array, so the XML table becomes empty rather than Nothing.
                Dim mapIndustry(NumRows - 1) As pvXML.pSS
                For i As Integer = 0 To NumRows - 1
                    mapIndustry(i) = New pvXML.pSS
                    ' Every element is created new, so a field whose cell cannot be read keeps its
                    ' default instead of taking temp's value from an earlier row.
                    If Me.GetObjectStr("MapIndustryIN", temp, i, 0) Then
                        mapIndustry(i).s1 = temp
                    End If
                    If Me.GetObjectStr("MapIndustryGallemex", temp, i, 0) Then
                        mapIndustry(i).s2 = temp
                    End If
                Next
                ' Each XML table is replaced as a whole, so rows removed from the sheet also
                ' disappear from the XML.
                xmlInput.Mapping.tblIndustry = mapIndustry

                'Counterparty type
                NumRows = Me.NumberRows("MapCltTypeIN")
                Dim mapCltType(NumRows - 1) As pvXML.pSS
                For i As Integer = 0 To NumRows - 1
                    mapCltType(i) = New pvXML.pSS
                    If Me.GetObjectStr("MapCltTypeIN", temp, i, 0) Then
                        mapCltType(i).s1 = temp
                    End If
                    If Me.GetObjectStr("MapCltTypeGallemex", temp, i, 0) Then
                        mapCltType(i).s2 = temp
                    End If
                Next
                xmlInput.Mapping.tblCltType = mapCltType

                'SME - Mapping Amortisation Profile
                NumRows = Me.NumberRows("MapAmoMethodIN")
                Dim mapAmoMethod(NumRows - 1) As pvXML.pSS
                For i As Integer = 0 To NumRows - 1
                    mapAmoMethod(i) = New pvXML.pSS
                    If Me.GetObjectStr("MapAmoMethodIN", temp, i, 0) Then
                        mapAmoMethod(i).s1 = temp
                    End If
                    If Me.GetObjectStr("MapAmoMethodGallemex", temp, i, 0) Then
                        mapAmoMethod(i).s2 = temp
                    End If
                Next
                xmlInput.Mapping.tblAmoMethod = mapAmoMethod

                'SME - Mapping Payment Frequency 
                NumRows = Me.NumberRows("MapPayFrequIN")
                Dim mapPayFrequ(NumRows - 1) As pvXML.pSS
                For i As Integer = 0 To NumRows - 1
                    mapPayFrequ(i) = New pvXML.pSS
                    If Me.GetObjectStr("MapPayFrequIN", temp, i, 0) Then
                        mapPayFrequ(i).s1 = temp
                    End If
                    If Me.GetObjectStr("MapPayFrequGallemex", temp, i, 0) Then
                        mapPayFrequ(i).s2 = temp
                    End If
                Next
                xmlInput.Mapping.tblPayFrequ = mapPayFrequ

                'Bank Interest Rate
                NumRows = Me.NumberRows("MapBankIRIN")
                Dim mapBankIR(NumRows - 1) As pvXML.pSD
                For i As Integer = 0 To NumRows - 1
                    mapBankIR(i) = New pvXML.pSD()
                    If Me.GetObjectStr("MapBankIRIN", temp, i, 0) Then
                        mapBankIR(i).s = temp
                    End If
                    ' Bank rates are read through GetObjectDec into d; every other table stores
                    ' both of its columns as strings.
                    If Me.GetObjectDec("MapBankIRPD", txtNumber, i, 0) Then
                        mapBankIR(i).d = txtNumber
                    End If
                Next
                xmlInput.Mapping.tblBankIR = mapBankIR


                'SME - Mapping Loan Interest Rate Basis
                NumRows = Me.NumberRows("MapSMEIRBasisIN")
                Dim mapLoanIntBasis(NumRows - 1) As pvXML.pSS
                For i As Integer = 0 To NumRows - 1
                    mapLoanIntBasis(i) = New pvXML.pSS
                    If Me.GetObjectStr("MapSMEIRBasisIN", temp, i, 0) Then
                        mapLoanIntBasis(i).s1 = temp
                    End If
                    If Me.GetObjectStr("MapSMEIRBasisGallemex", temp, i, 0) Then
                        mapLoanIntBasis(i).s2 = temp
                    End If
                Next
                xmlInput.Mapping.tblLoanIntBasis = mapLoanIntBasis

            End Sub

            Public Overrides Sub ReadFromSingleton()

                ' Fetches the stored mappings. Each table below is written in its dictionary's
                ' enumeration order, one key/value row per entry.
                Dim localMapIndustry As Dictionary(Of String, String) = globalData.ValidationData.Instance.GetUMapIndustry()
                'Counterparty Country
                Dim localMapCountry As Dictionary(Of String, String) = globalData.ValidationData.Instance.GetUMapCountry()
                'SME - Amortisation Method
                Dim localMapAmoMtd As Dictionary(Of String, String) = globalData.ValidationData.Instance.GetUMapAmoMethod()
                'SME - Payment frequency
                Dim localMapPayFre As Dictionary(Of String, String) = globalData.ValidationData.Instance.GetUMapPayFrequ()
                'Counterparty type
                Dim localMapCltType As Dictionary(Of String, String) = globalData.ValidationData.Instance.GetUMapCltType()
                'Counterparty Location
                Dim localMapCltLoc As Dictionary(Of String, String) = globalData.ValidationData.Instance.GetUMapCltLoc()
                'Bank Interest Rate
                Dim localMapBankIR As Dictionary(Of String, String) = globalData.ValidationData.Instance.GetUMapBankIR()
                'Loan Interest Rate Basis
                Dim localMapIrBasis As Dictionary(Of String, String) = globalData.ValidationData.Instance.GetUMapLoanIntBas()

                Dim pair As CoordinatePair = Nothing
                ' Same starting array as ReadFromXML, so any table this method does not write
                ' keeps its cached contents.
                Dim data(,) As Object = RefreshCacheHelper(coords_, topLeft_)

                pair = coords_("MapIndustryIN")

                Dim count As Int64 = 0
                Dim subcount As Int64 = 0
                'Industry Mapping

                For Each ps As KeyValuePair(Of String, String) In localMapIndustry
                    ' The dictionary key goes to the input column and the value to the mapped
                    ' column.
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = ps.Key
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = ps.Value
                    subcount += 1
                Next
                ' count ends as the largest dictionary size and sets the trim point, as in
                ' ReadFromXML.
                count = Math.Max(count, localMapIndustry.Count)

                'Counterparty type
                pair = coords_("MapCltTypeIN")
                subcount = 0
                For Each ps As KeyValuePair(Of String, String) In localMapCltType
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = ps.Key
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = ps.Value
                    subcount += 1
                Next
                count = Math.Max(count, localMapCltType.Count)

                'Bank Interest Rate
                pair = coords_("MapBankIRIN")
                subcount = 0
                For Each ps As KeyValuePair(Of String, String) In localMapBankIR
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = ps.Key
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = ps.Value
                    subcount += 1
                Next
                count = Math.Max(count, localMapBankIR.Count)

                'SME - Amortisation Method Mapping
                pair = coords_("MapAmoMethodIN")
                subcount = 0
                For Each ps As KeyValuePair(Of String, String) In localMapAmoMtd
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = ps.Key
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = ps.Value
                    subcount += 1
                Next
                count = Math.Max(count, localMapAmoMtd.Count)

                'SME - Payment Frequency Mapping
                pair = coords_("MapPayFrequIN")
                subcount = 0
                For Each ps As KeyValuePair(Of String, String) In localMapPayFre
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = ps.Key
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = ps.Value
                    subcount += 1
                Next
                count = Math.Max(count, localMapPayFre.Count)

                'SME - Loan Interest Rate Basis
                pair = coords_("MapSMEIRBasisIN")
                subcount = 0
                For Each ps As KeyValuePair(Of String, String) In localMapIrBasis
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 0) = ps.Key
                    data(pair.TopLeft.Row + subcount, pair.TopLeft.Col + 1) = ps.Value
                    subcount += 1
                Next
                count = Math.Max(count, localMapIrBasis.Count)

                Refresh(data)

                pair = coords_("MapIndustryIN")
                block_.TrimData(pair.TopLeft.Row + count)

                ' This path publishes the block itself, whereas a ReadFromXML load is published by
                ' Initialise.
                Publish()
            End Sub
            ''' <summary>
            ''' Refresh this Wrapper with a datafield.
            ''' </summary>
            Public Overrides Sub Refresh(_data(,) As Object)
                ' On an invalid wrapper this returns at once and leaves block_ unchanged.
                If Not IsValidWrapper Then Exit Sub

                Dim coordsRange = Me.coords_
                ' The caller's array is passed through RefreshCacheHelper: the cache filled by a
                ' load path, or originalData_ when called from Reset.
                Dim newData(,) As Object = RefreshCacheHelper(coords_, topLeft_, _data)

                Dim pairGallemex As CoordinatePair = coordsRange("MapIndustryGallemex")
                ' The block height is the longest of the six tables, measured in newData.
                Dim nrows As Integer = NumberRows(newData, "MapIndustryIN")
                nrows = Math.Max(NumberRows(newData, "MapCltTypeIN"), nrows)
                nrows = Math.Max(NumberRows(newData, "MapBankIRIN"), nrows)
                nrows = Math.Max(NumberRows(newData, "MapAmoMethodIN"), nrows)
                nrows = Math.Max(NumberRows(newData, "MapPayFrequIN"), nrows)
                nrows = Math.Max(NumberRows(newData, "MapSMEIRBasisIN"), nrows)

                Dim data(,) As Object
                ' The upper row bound is nrows plus the row of the MapIndustryGallemex top-left,
                ' measured against FirstCell. Example: an offset of 2 and nrows of 10 give row
                ' bounds 0 to 12, which is 13 rows.
                ReDim data(nrows + pairGallemex.TopLeft(coords_.FirstCell).Row, newData.GetUpperBound(1))
                ' Both arrays have the same column bound, so the row-major copy of data.Length
                ' elements takes newData's leading rows whole and drops the rows below them.
                Array.Copy(newData, data, data.Length)

                ' A new Block replaces block_. Inner blocks are added only when some table has
                ' rows, so an empty region gets none and Validate falls back to the base class.
                block_ = New Block(topLeft_, data, blockName_)

                If (nrows > 0) Then
                    For Each kvp As KeyValuePair(Of String, CoordinatePair) In InnerBlocksPresentHelper(coords_, nrows)
                        block_.Add(kvp.Value, kvp.Key)
                    Next kvp
                End If
            End Sub

            ''' <summary>
            ''' Refresh this Wrapper with its own data.
            ''' </summary>
            ''' <remarks>
            ''' If data is requested from some worksheet space without any values in it (None of FirstCellName, etc defined in _publishedCoords, 
            ''' then it will simply be throrwn away, and _block_ might be Nothing.
            ''' If _block is Nothing all Wrappers' operations should be disabled
            ''' </remarks>
            Public Overrides Sub Refresh()
                If Not IsValidWrapper Then Exit Sub

                Dim coordsRange = coords_

                ' Full declared height and width of the region, taken from coords_.
                Dim nrows As Integer = coordsRange.LastCell.Row - coordsRange.FirstCell.Row + 1
                Dim _cols As Integer = coordsRange.LastCell.Col - coordsRange.FirstCell.Col + 1
                ' Probe offset: while searching, the loop reads only one row in every 1000.
                Dim countblank As Integer = 1000

                ' The loop advances while the probe row lies inside the region and holds any
                ' value. Example: height 3500, data on row 1000 but none on row 2000 gives
                ' countblank 2000. Data below an empty probe row is not reached, and a region
                ' shorter than 1000 rows skips the loop entirely.
                While (countblank < nrows)
                    Dim ws As vbExcel.Worksheet = topLeft_.Worksheet
                    Dim lastRows(,) As Object = GetData(Of Object)(ws, topLeft_.Range.Offset(countblank, 0), 1, _cols, True, Nothing)
                    Dim anydatainrows As Boolean = False
                    ' r walks the columns of the single probe row.
                    For r As Integer = 0 To lastRows.GetUpperBound(1)
                        If (lastRows(0, r) IsNot Nothing) Then
                            anydatainrows = True
                            Exit For
                        End If
                    Next r
                    If Not anydatainrows Then Exit While
                    countblank += 1000
                End While

                ' Clamps the read so it never passes the declared height; for a region under 1000
                ' rows this makes it the full height.
                countblank = Math.Min(countblank, nrows)
                Dim pairGallemex As CoordinatePair = coords_("MapIndustryGallemex")
                Dim offset As Integer = pairGallemex.TopLeft(coords_.FirstCell).Row

                Dim raw(,) As Object
                Dim ws1 As vbExcel.Worksheet = topLeft_.Worksheet
                Dim wrange As vbExcel.Range = topLeft_.Range
                ' Reads countblank rows plus the same MapIndustryGallemex offset that is used
                ' below to size the block.
                raw = GetData(Of Object)(ws1, wrange, countblank + offset, _cols, True, Nothing)

                ' The sizing and copying from here on match Refresh(data).
                nrows = NumberRows(raw, "MapIndustryIN")
                nrows = Math.Max(NumberRows(raw, "MapCltTypeIN"), nrows)
                nrows = Math.Max(NumberRows(raw, "MapBankIRIN"), nrows)
                nrows = Math.Max(NumberRows(raw, "MapAmoMethodIN"), nrows)
                nrows = Math.Max(NumberRows(raw, "MapPayFrequIN"), nrows)
                nrows = Math.Max(NumberRows(raw, "MapSMEIRBasisIN"), nrows)
                Dim data(,) As Object
                ReDim data(nrows + pairGallemex.TopLeft(coords_.FirstCell).Row, raw.GetUpperBound(1))
                Array.Copy(raw, data, data.Length)

                block_ = New Block(topLeft_, data, blockName_)
                If (nrows > 0) Then
                    For Each kvp As KeyValuePair(Of String, CoordinatePair) In InnerBlocksPresentHelper(coords_, nrows)
                        block_.Add(kvp.Value, kvp.Key)
                    Next kvp
                End If

            End Sub

            Public Overrides Function Validate() As pvUtilities.ValidationErrorReport
                ' The SME checks run only when the block has inner blocks; otherwise the base
                ' class result is returned.
                If IsValidWrapper AndAlso block_.NumberInnerBlocks > 0 Then
                    Dim collMapCountryListITA As New Collection
                    Dim collMapCountryDefListITA As New Collection
                    Dim collMapCountryListESP As New Collection
                    Dim collMapCountryListIRL As New Collection
                    Dim collMapCountryListNED As New Collection

                    Dim collMapCountryDefListIRL As New Collection

                    Dim valErrorReport As New pvUtilities.ValidationErrorReport

                    ' Refetched from the singleton on every validation.
                    strPathResiEMEA_ = globalData.ValidationData.Instance().GetResiGlobalLocation()

                    ' Fills the collections passed in; only collMapCountryListITA feeds the report
                    ' built below.
                    ValidateMappingTables(block_.AllData, collMapCountryListITA, collMapCountryDefListITA, collMapCountryListESP, collMapCountryListIRL, collMapCountryListNED, _
                                             collMapCountryDefListIRL)

                    ' Sets up drop-down validation on the mapped columns of the tables that are
                    ' present.
                    ValidateDropDownMenus(collMapCountryListESP, collMapCountryListIRL, collMapCountryListNED, collMapCountryDefListIRL)

                    valErrorReport.SheetName = coords_.SheetName
                    valErrorReport.FirstCellName = coords_.FirstCellName
                    ' Bad-cell positions, which are relative to FirstCell, are converted to
                    ' coordinates relative to cell A1.
                    valErrorReport.BadCells = New List(Of XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, collMapCountryListITA))
                    Return valErrorReport
                End If
                Return MyBase.Validate()
            End Function

            Public Overrides Sub Reset()
                If Not IsValidWrapper Then Exit Sub

                ' Restores the snapshot taken at the end of Initialise, then publishes it.
                Refresh(originalData_)
                Publish()
                ' Runs last, so any fill applied to the region is removed after the restore.
                ClearColours()
            End Sub

            Public Overrides Sub Clear()

                If Not IsValidWrapper Then Exit Sub
                ' Blanks the block in memory; Publish then sends out the blanks and ClearColours
                ' removes the fills.
                block_.ClearAllData()
                Publish()
                ClearColours()
            End Sub

            Public Overrides Sub ClearColours()
                If Not IsValidWrapper Then Exit Sub

                Dim ws As vbExcel.Worksheet = topLeft_.Worksheet
                ' Sheet protection is lifted for the formatting change and turned back on
                ' afterwards.
                pvUtilities.ProtectSheet(ws, "SHEET_PASSWORD", False)
                Dim b As vbExcel.Range = Nothing
                Try
                    Dim indPair As CoordinatePair = coords_("MapIndustryIN")
                    If indPair IsNot Nothing Then
                        Dim tlxlPair As XlCoordinate = indPair.TopLeft
                        ' The range starts at the industry table's top row and spans every column
                        ' of the region; its height is LastCell.Row minus that row.
                        b = topLeft_.Range.Offset(tlxlPair.Row, 0).Resize(coords_.LastCell.Row - tlxlPair.Row, coords_.LastCell.Col - coords_.FirstCell.Col + 1)
                    End If
                    With b
                        ' Removes the fill and unlocks the cells, so they stay editable once
                        ' protection is back on.
                        .Interior.ColorIndex = vbExcel.XlColorIndex.xlColorIndexNone
                        .Locked = False
                    End With
                Finally
                    ' The Range COM reference is released even when the formatting throws.
                    pvUtilities.ReleaseAnyComObject(b)
                End Try

                ws = topLeft_.Worksheet
                pvUtilities.ProtectSheet(ws, "SHEET_PASSWORD", True)
            End Sub

            Public Overrides Sub HideRegion(ByVal _region As DataModel.Locations.HidableRegions, _hide As Boolean, _bycols As Boolean)
                ' Delegates to the shared helper using this wrapper's coordinates.
                HideRegionHelper(_region, _hide, _bycols, coords_)
            End Sub
            ''' <summary>
            ''' If drop down menus have been set for each column then turn validation rules on and set list range
            ''' </summary>
            Private Sub ValidateDropDownMenus(ByRef _coordsRMBSLocsITA As Collection, _
                                              ByRef _coordsRMBSLocsESP As Collection, _
                                              ByRef _coordsRMBSLocsIRL As Collection, _
                                              ByRef _coordsRMBSLocsNED As Collection)

                ' The industry choices come from the corporate industry list held by the
                ' singleton.
                Dim countryList As List(Of String) = globalData.ValidationData.Instance().GetCorpIndustryList()

                'SME - Amortisation Profile
                Dim SMEAmortisationProfileList As List(Of String) = globalData.ValidationData.Instance().GetSMEAmoProfileList()
                'SME - Payment Frequency
                Dim SMEPaymentFrequencyList As List(Of String) = globalData.ValidationData.Instance().GetSMEPayFreqList()
                'SME - Collateral Type
                Dim SMECollateralTypeList As List(Of String) = globalData.ValidationData.Instance().GetSMECollateralTypeList()
                'SME - Loan Interest Rate Basis
                Dim SMELoanInterestRateBasisList As List(Of String) = globalData.ValidationData.Instance().GetSAbasisRateList()

                ' Inner blocks found present with a row count of 0; a drop-down is set up only for
                ' the mapped columns that appear here.
                Dim _ip00 As Dictionary(Of String, CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)
                Dim pair As CoordinatePair = New CoordinatePair(Nothing, Nothing)
                Dim idx As Int32 = 0
                ' Helper list cells are laid out to the right of the region, starting five columns
                ' past its last column.
                Dim functionNameCol As Integer = coords_.LastCell.Col + 5
                Dim maxRows As Integer

                Dim ws As vbExcel.Worksheet = topLeft_.Worksheet
                ProtectSheet(ws, "SHEET_PASSWORD", False)


                'Setup - Industry Mapping 
                maxRows = Math.Max(25, NumberRows("MapIndustryIN"))
                If _ip00.TryGetValue("MapIndustryGallemex", pair) Then
                    Dim pairtl As XlCoordinate = pair.TopLeft
                    Dim currRngValList As vbExcel.Range = topLeft_.Range.Offset(pairtl.Row, pairtl.Col).Resize(maxRows, 1)
                    ' Passes the target column range, the list name, the first helper cell and a
                    ' helper span on row idx + 1 running from functionNameCol to functionNameCol
                    ' plus the list count.
                    ResetValidationListWithRangeFormula(currRngValList,
                        IndustryValidationListName,
                        False,
                        topLeft_.Range.Offset(idx + 1, functionNameCol),
                        topLeft_.Workbook,
                        topLeft_.Worksheet,
                        countryList,
                        New XlCoordinate(idx + 1, functionNameCol),
                        New XlCoordinate(idx + 1, functionNameCol + countryList.Count),
                        True)
                    pairtl = Nothing
                    ' The next list starts after this span. Example: last region column 10 gives
                    ' 15; a 4-item list spans 15 to 19 and the next list starts at 20.
                    functionNameCol += countryList.Count + 1
                End If
                'Setup - Amortisation Method Mapping
                maxRows = Math.Max(25, NumberRows("MapAmoMethodIN"))
                If _ip00.TryGetValue("MapAmoMethodGallemex", pair) Then
                    Dim pairtl As XlCoordinate = pair.TopLeft
                    Dim currRngValList As vbExcel.Range = topLeft_.Range.Offset(pairtl.Row, pairtl.Col).Resize(maxRows, 1)
                    ResetValidationListWithRangeFormula(currRngValList,
                        AmoProfileListName,
                        False,
                        topLeft_.Range.Offset(idx + 1, (functionNameCol)),
                        topLeft_.Workbook,
                        topLeft_.Worksheet,
                        SMEAmortisationProfileList.ConvertAll(New Converter(Of String, String)(AddressOf Capitalise)),
                        New XlCoordinate(idx + 1, (functionNameCol)),
                        New XlCoordinate(idx + 1, functionNameCol + SMEAmortisationProfileList.Count),
                        True)
                    pairtl = Nothing
                    functionNameCol += (SMEAmortisationProfileList.Count) + 1
                End If
                'Setup - Payment Frequency
                maxRows = Math.Max(25, NumberRows("MapPayFrequIN"))
                If _ip00.TryGetValue("MapPayFrequGallemex", pair) Then
                    Dim pairtl As XlCoordinate = pair.TopLeft
                    Dim currRngValList As vbExcel.Range = topLeft_.Range.Offset(pairtl.Row, pairtl.Col).Resize(maxRows, 1)
                    ResetValidationListWithRangeFormula(currRngValList,
                        PayFreqListName,
                        False,
                        topLeft_.Range.Offset(idx + 1, (functionNameCol)),
                        topLeft_.Workbook,
                        topLeft_.Worksheet,
                        SMEPaymentFrequencyList.ConvertAll(New Converter(Of String, String)(AddressOf Capitalise)),
                        New XlCoordinate(idx + 1, (functionNameCol)),
                        New XlCoordinate(idx + 1, (functionNameCol + SMEPaymentFrequencyList.Count)),
                        True)
                    pairtl = Nothing
                    functionNameCol += (SMEPaymentFrequencyList.Count) + 1
                End If
                'Setup - Loan Interest Rate Basis
                maxRows = Math.Max(25, NumberRows("MapSMEIRBasisIN"))
                If _ip00.TryGetValue("MapSMEIRBasisGallemex", pair) Then
                    Dim pairtl As XlCoordinate = pair.TopLeft
                    Dim currRngValList As vbExcel.Range = topLeft_.Range.Offset(pairtl.Row, pairtl.Col).Resize(maxRows, 1)
                    ResetValidationListWithRangeFormula(currRngValList,
                        LoanBasisIntName,
                        False,
                        topLeft_.Range.Offset(idx + 1, (functionNameCol)),
                        topLeft_.Workbook,
                        topLeft_.Worksheet,
                        SMELoanInterestRateBasisList.ConvertAll(New Converter(Of String, String)(AddressOf Capitalise)),
                        New XlCoordinate(idx + 1, (functionNameCol)),
                        New XlCoordinate(idx + 1, (functionNameCol + SMELoanInterestRateBasisList.Count)),
                        True)
                    pairtl = Nothing
                    functionNameCol += SMELoanInterestRateBasisList.Count + 1
                End If
                'Setup - Collateral Type
                maxRows = Math.Max(25, NumberRows("MapCltTypeIN"))
                If _ip00.TryGetValue("MapCltTypeGallemex", pair) Then
                    Dim pairtl As XlCoordinate = pair.TopLeft
                    Dim currRngValList As vbExcel.Range = topLeft_.Range.Offset(pairtl.Row, pairtl.Col).Resize(maxRows, 1)
                    ResetValidationListWithRangeFormula(currRngValList,
                        collateralTypeListName,
                        False,
                        topLeft_.Range.Offset(idx + 1, functionNameCol),
                        topLeft_.Workbook,
                        topLeft_.Worksheet,
                        SMECollateralTypeList,
                        New XlCoordinate(idx + 1, functionNameCol),
                        New XlCoordinate(idx + 1, functionNameCol + SMECollateralTypeList.Count),
                        True)
                    pairtl = Nothing
                    functionNameCol += SMECollateralTypeList.Count + 1
                End If

                ws = topLeft_.Worksheet
                ' Protection is turned back on only after every list has been set up.
                ProtectSheet(ws, "SHEET_PASSWORD", True)

            End Sub

            ''' <summary>
            ''' Sets the singleton's residential-collateral flag when any of the first numCltType
            ''' mapped collateral cells equals "residential property" after lower-casing and
            ''' trimming. The cells are read from the MapCltTypeGallemex pair's BottomRight row
            ''' downward. The method only ever sets True; when no cell matches, the flag is left as
            ''' it was.
            ''' </summary>
            Private Sub HasResiCollateral(ByVal numCltType As Integer)
                Dim pair As New CoordinatePair(Nothing, Nothing)
                Dim ipPresent As Dictionary(Of String, CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)
                For i As Integer = 0 To numCltType - 1
                    If ipPresent.TryGetValue("MapCltTypeGallemex", pair) Then
                        With pair.BottomRight
                            If LCase(Trim(block_.AllData(.Row + i, .Col))) = "residential property" Then
                                globalData.ValidationData.Instance().SetSMEHasResidentialCollateral(True)
                            End If
                        End With
                    End If
                Next

            End Sub

        End Class
    End Module
End Namespace
