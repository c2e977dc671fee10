Imports Microsoft.Office.Interop.Excel

Namespace DataModel.Wrappers
Public Module SimulationParams
    Function MakeWrapper(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook) As WrapperBase
        MakeWrapper = New pvWrapperParametersSimulation(_wkbk)
    End Function

    ''' <summary>
    ''' Wraps the simulation settings block anchored at the named cell "SimParamFirstCell". It keeps
    ''' the sheet, the cached block data, the XML input and the shared SimPara instance in step.
    ''' </summary>
    Public Class pvWrapperParametersSimulation : Inherits ExcelWrapperBase
        Protected ReadOnly makeLowerCase As Converter(Of String, String) = AddressOf LCase

        'original constructors / destructors etc
        Public Sub New(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook)
            MyBase.New(_wkbk, "SimParamFirstCell")
            blockName_ = "SimulationParametersTop"
        End Sub

        ''' <summary>
        ''' The order matters. coords_ must exist before Refresh can read the block. The current
        ''' sheet values reach SimPara before the loading flags are forced to "yes". The reset
        ''' snapshot is taken only after the XML values have been published.
        ''' </summary>
        Public Overrides Sub Initialise(ByRef xmlInput As pvXML.IOData)
            'need to instantiate coords
            coords_ = New DataModel.Locations.LocationsParametersSimulation(topLeft_)
            'and use them to import the data
            Refresh() 'add the data from the sheet to the wrapper
            updatedSimParaClass()
            'SimPara Trigger(s)
            SimPara.Instance().setLoadCorrelations = "yes"
            SimPara.Instance().setLoadSimParameters = "yes"
            'and use the set/get to write the mapped data to the back end SimPara class
            Clear()
            ReadFromXML(xmlInput)
            Publish() 'flush the data to the sheet
            'this initial data is also what we wish to set resets to 
            ReDim originalData_(block_.AllData.GetLength(0) - 1, block_.AllData.GetLength(1) - 1)
            Array.Copy(block_.AllData, originalData_, block_.AllData.Length)
        End Sub

        Public Overrides Sub Clear()
            If IsValidWrapper() Then
                Refresh()
                ClearEvalDate()
                Publish()
                ' The block must be published before ClearColours runs, because ClearColours is
                ' also what unlocks the entry cells for the user.
                ClearColours() 'always call clear colours every time, as this is how the data entry locations get set
            End If
        End Sub

        ''' <summary>
        ''' Blanks only the evaluation date. It works on a fresh copy of the cache, writes it back
        ''' with Refresh and publishes it, so the sheet shows the blank at once.
        ''' </summary>
        Public Sub ClearEvalDate()
            Dim data(,) As Object = RefreshCacheHelper(coords_, topLeft_)
            Dim evalDateCoord As PcmTypes.CoordinatePair = coords_.Item("SimParamEvaluationDate")
            data(evalDateCoord.TopLeft.Row, evalDateCoord.TopLeft.Col) = ""
            Refresh(data)
            Publish()
        End Sub

        ''' <summary>
        ''' Writes into the cache only. Nothing reaches the sheet until a later Publish, as
        ''' Initialise does. An XML element that is Nothing leaves its cell unchanged.
        ''' </summary>
        Public Overrides Sub ReadFromXML(ByRef xmlInput As VBAdaptor.pvXML.IOData)
            Dim para As PcmTypes.CoordinatePair = Nothing
            'added for Spring 2013 release, where two additional user entries are needed
            '(i) Observation end of simulation deal cashflow analysis (Default/Current)
            '(ii) Transaction/Loss (Gains - ABS) analysis simulation parameters (Load/Do not load)
            'In addition, modify the deal mode dropdowns to have shortened names as specified
            Dim modeTranslation As Dictionary(Of String, String) = globalData.ValidationData.Instance().GetMapDealMode()
            Dim data(,) As Object = RefreshCacheHelper(coords_, topLeft_)

            With xmlInput.Para
                'write via the PcmTypes.CoordinatePair's
                If (Not .TransactionName Is Nothing) Then
                    ' The portfolio name is mapped whatever the loading flag says. Every other
                    ' parameter below needs getLoadSimParameters.
                    para = coords_.Item("SimParamPortfolioName")
                    data(para.TopLeft.Row, para.TopLeft.Col) = .TransactionName.v
                End If

                If SimPara.Instance.getLoadSimParameters Then
                    If (Not .EvalDateCDO Is Nothing) Then
                        para = coords_.Item("SimParamEvaluationDate")
                        data(para.TopLeft.Row, para.TopLeft.Col) = .EvalDateCDO.v
                    End If
                    If (Not .AnalysisMode Is Nothing) Then
                        'need to translate deal mode name
                        Dim dealMode As String = .AnalysisMode.v.ToLower.Trim
                        Dim english As String = ""
                        'it is also possible to have this flag as "portfolio default" 
                        If Not modeTranslation.TryGetValue(dealMode, english) Then english = .AnalysisMode.v
                        para = coords_.Item("SimParamDealMode")
                        data(para.TopLeft.Row, para.TopLeft.Col) = english
                    End If
                    If (Not .NumTrials Is Nothing) Then
                        para = coords_.Item("SimParamNumberSimulations")
                        data(para.TopLeft.Row, para.TopLeft.Col) = .NumTrials.v
                    End If
                    If (Not .NumThreads Is Nothing) Then
                        para = coords_.Item("SimParamNumberOfThreads")
                        data(para.TopLeft.Row, para.TopLeft.Col) = .NumThreads.v
                    End If
                    If (Not .ShowDefaultTiming Is Nothing) Then
                        para = coords_.Item("SimParamShowPortfolioDefaultTiming")
                        data(para.TopLeft.Row, para.TopLeft.Col) = .ShowDefaultTiming.v
                    End If
                    'LIMITED: only load these once per instance (ensuring that other calcs are not reset call to base method)
                    'have added a touch of defensive coding, so that these can be reset when needed (else these parameters are only loaded for testing purposes)
                    'introduced the Resets used in the Sharpoint related changes (reset on Excel opening and this one for other instances?)
                    If SimPara.Instance.InitializeParas Then
                        ' These two flags are written only while InitializeParas is true. That
                        ' flag is cleared straight after, so later imports keep whatever the user
                        ' has chosen.
                        If (Not .LoadSimPara Is Nothing) Then
                            para = coords_.Item("SimParamLoadSimParams")
                            data(para.TopLeft.Row, para.TopLeft.Col) = .LoadSimPara.v
                        End If
                        If (Not .LoadCorrelation Is Nothing) Then
                            para = coords_.Item("SimParamLoadCorrelations")
                            data(para.TopLeft.Row, para.TopLeft.Col) = .LoadCorrelation.v
                        End If
                        'use a flag to avoid re-writing these parameters
                        SimPara.Instance.InitializeParas = False
                    End If
                End If
            End With
            'write data back to the cache's set of data
            Refresh(data)
        End Sub

        ''' <summary>
        ''' Each XML element is replaced only when its cell converts to the required type. If a
        ''' conversion fails, any value the XML already held for that element stays as it was. The
        ''' model choice is always written, in lower case.
        ''' </summary>
        Public Overrides Sub WriteToXML(ByRef xmlInput As pvXML.IOData)
            Dim iStr As Integer = 0
            Dim str As String = ""
            Dim dbl As String = CStr(0.0)
            Dim dt As Date

            'if available, write the values back to the XML
            xmlInput.Para.PCMModelChoice.v = SimPara.Instance().ModelChoice.ToString().ToLower()

            ' str is reused by every call below. Each value is copied into a new TyStr element
            ' before the next Get call overwrites str.
            If GetObjectStr("SimParamPortfolioName", str, 0, 0) Then
                xmlInput.Para.TransactionName = New pvXML.TyStr
                xmlInput.Para.TransactionName.v = str
            End If
            If GetObjectStr("SimParamLoadCorrelations", str, 0, 0) Then
                xmlInput.Para.LoadCorrelation = New pvXML.TyStr
                xmlInput.Para.LoadCorrelation.v = str
            End If
            If GetObjectStr("SimParamLoadSimParams", str, 0, 0) Then
                xmlInput.Para.LoadSimPara = New pvXML.TyStr
                xmlInput.Para.LoadSimPara.v = str
            End If
            If GetObjectStr("SimParamShowPortfolioDefaultTiming", str, 0, 0) Then
                xmlInput.Para.ShowDefaultTiming = New pvXML.TyStr
                xmlInput.Para.ShowDefaultTiming.v = str
            End If
            If GetObjectStr("SimParamDealMode", str, 0, 0) Then
                xmlInput.Para.AnalysisMode = New pvXML.TyStr
                ' The deal mode goes out as displayed on the sheet. ReadFromXML does not reverse
                ' this step.
                xmlInput.Para.AnalysisMode.v = str
            End If
            ' The evaluation date must convert to a Date, so a blank date cell leaves EvalDateCDO
            ' untouched.
            If GetObjectDate("SimParamEvaluationDate", dt, 0, 0) Then
                xmlInput.Para.EvalDateCDO = New pvXML.TyDate
                xmlInput.Para.EvalDateCDO.v = dt
            End If
            If GetObjectInt("SimParamNumberSimulations", iStr, 0, 0) Then
                xmlInput.Para.NumTrials = New pvXML.TyInt
                xmlInput.Para.NumTrials.v = iStr
            End If
            If GetObjectInt("SimParamNumberOfThreads", iStr, 0, 0) Then
                xmlInput.Para.NumThreads = New pvXML.TyInt
                xmlInput.Para.NumThreads.v = iStr
            End If
        End Sub

        Public Overrides Sub ClearColours()
            If IsValidWrapper() Then
                'remove the drop down list coloured cells from the spreadsheet
                ProtectSheet(topLeft_.Worksheet, "<SHEET_PASSWORD>", False)
                For Each item As KeyValuePair(Of String, PcmTypes.CoordinatePair) In coords_.DataEntryAreas()
                    If (Not item.Value Is Nothing) Then
                        'TL and BR should be the same but allow as a cell range (because it makes the offset easier to code)
                        With item.Value.BottomRight
                            ' The offset is taken from BottomRight relative to the block's
                            ' top-left cell. This only targets the right cell while each entry
                            ' area is a single cell.
                            With topLeft_.Range.Offset(.Row, .Col)
                                .Interior.ColorIndex = XlColorIndex.xlColorIndexNone
                                ' Unlocked cells stay editable once the sheet is protected again.
                                ' That is why Clear and Reset always end up here.
                                .Locked = False
                            End With
                        End With
                    End If
                Next item
                'finally, reprotect sheet
                ProtectSheet(topLeft_.Worksheet, "<SHEET_PASSWORD>", True)
            End If
        End Sub

        ''' <summary>
        ''' Deliberately empty. Simulation parameters have no forecast curves to zero.
        ''' </summary>
        Public Overrides Sub Zero()
            'not important in this instance, as parameters do not have forecast curves
        End Sub

        Public Overrides Function Validate() As pvUtilities.ValidationErrorReport
            If (IsValidWrapper()) Then
                'some blocks HAVE Booleans (Boolean != Lookup options) while others are requiring text such as yes/no to translate through
                Dim fatal As New Collection
                ' All checks add the cells they reject to the same fatal collection, so a single
                ' report lists every bad cell.
                ValidateNonLookupsHelper(fatal)
                ValidateLookupsHelper(fatal)
                'special rules
                ValidateLoadingFlagsHelper(fatal)
                ' The dropdowns are rebuilt even when the entries are invalid, so the user can
                ' pick a valid value.
                ValidateDropDownMenus()
                ' SimPara is updated only from a block with no fatal errors, so bad entries never
                ' reach it.
                If fatal.Count = 0 Then updatedSimParaClass()
                'NOTE TIME-STEP NOT VALIDATED AS OF YET (relies on files which are not yet available to compete this test successfully)
                Return New pvUtilities.ValidationErrorReport With {.SheetName = coords_.SheetName, .FirstCellName = coords_.FirstCellName, _
                    .BadCells = New List(Of PcmTypes.XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, fatal))}
            Else
                Return MyBase.Validate
            End If
        End Function

        ''' <summary>
        ''' Checks only the two loading flags. Only those two flags are copied to SimPara once they
        ''' pass.
        ''' </summary>
        Public Function ValidateLoadingFlags() As pvUtilities.ValidationErrorReport
            If (IsValidWrapper()) Then
                'do not validate the input data (just the loading flags) when the simulation type does not have observation end
                'some blocks HAVE Booleans (Boolean != Lookup options) while others are requiring text such as yes/no to translate through
                Dim fatal As New Collection
                ValidateLoadingFlagsHelper(fatal)
                If fatal.Count = 0 Then updatedSimParaLoadingFlags()
                Return New pvUtilities.ValidationErrorReport With {.SheetName = coords_.SheetName, .FirstCellName = coords_.FirstCellName, _
                    .BadCells = New List(Of PcmTypes.XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, fatal))}
            Else
                Return MyBase.Validate
            End If
        End Function

        ''' <summary>
        ''' Restores the values captured at the end of Initialise, then blanks the evaluation date.
        ''' After a reset the date is empty, even though the snapshot held one.
        ''' </summary>
        Public Overrides Sub Reset()
            If IsValidWrapper() Then
                Refresh(originalData_)
                Publish()
                ClearColours()
                ClearEvalDate()
            End If
        End Sub

#Region "Specific Methods for Simulation Parameters Only"
        'NOTE temporary(?) solution: if the Load simulation parameters flag is not true, then do not go to the 
        'spreadsheet to retrieve the data but rather respond with the defaults transferred here from (simparapage.cs)
        Private Function SimParamBlocksPresentHelper(ByVal coords_ As DataModel.Locations.LocationsParametersSimulation) As Dictionary(Of String, PcmTypes.CoordinatePair)
            Dim subset As New Dictionary(Of String, PcmTypes.CoordinatePair)
            Dim para As PcmTypes.CoordinatePair = coords_.Item("SimParamPortfolioName")
            If para IsNot Nothing Then subset.Item("SimParamPortfolioName") = New PcmTypes.CoordinatePair(para.TopLeft, para.BottomRight)
            para = coords_.Item("SimParamEvaluationDate")
            If para IsNot Nothing Then subset.Item("SimParamEvaluationDate") = New PcmTypes.CoordinatePair(para.TopLeft, para.BottomRight)
            If SimPara.Instance.getLoadSimParameters Then
                'import original remaining DEFAULT simulation parameters if requested by the user 
                'OR real values if a sheet has been imported for this purpose (use Instance().getLoadSimParameters())
                'add them directly to the subset of importable parameters (at Cache level - as WrapperBase.Refresh later writes to Cache)
                For Each item As KeyValuePair(Of String, PcmTypes.CoordinatePair) In coords_.DataEntryAreas
                    If (Not item.Value Is Nothing) Then subset.Item(item.Key) = New PcmTypes.CoordinatePair(item.Value.TopLeft, item.Value.BottomRight)
                Next
                'remove two variables left over (to be internally processed and not written to the spreadsheet)
                If subset.ContainsKey("SimParamLoadCorrelations") Then subset.Remove("SimParamLoadCorrelations")
                If subset.ContainsKey("SimParamLoadSimParams") Then subset.Remove("SimParamLoadSimParams")
            End If
            'return the (filtered) set of entries to the calling procedure
            Return subset
        End Function

        ''' <summary>
        ''' Copies only the two loading flags from the cache into SimPara. The other parameters are
        ''' left as they are.
        ''' </summary>
        Private Sub updatedSimParaLoadingFlags()
            Dim para As PcmTypes.CoordinatePair = Nothing
            'locate the data in the cache, reading from the frontend spreadsheet (if appropriate to do so)
            para = coords_.Item("SimParamLoadCorrelations")
            SimPara.Instance().setLoadCorrelations = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), String)
            para = coords_.Item("SimParamLoadSimParams")
            SimPara.Instance().setLoadSimParameters = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), String)
        End Sub

        ''' <summary>
        ''' Reads every parameter from the cache, not from the sheet. Call it after a Refresh so the
        ''' values are current.
        ''' </summary>
        Private Sub updatedSimParaClass()
            Dim para As PcmTypes.CoordinatePair = Nothing
            'locate the data in the cache, reading from the frontend spreadsheet (if appropriate to do so)
            para = coords_.Item("SimParamPortfolioName")
            SimPara.Instance().DealName = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), String)
            para = coords_.Item("SimParamDealMode")
            SimPara.Instance().DealMode = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), String)
            para = coords_.Item("SimParamEvaluationDate")
            ' The date is stored twice: as text using the current culture's format, and as a Date.
            ' Both come from the same cell.
            SimPara.Instance().EvaluationDateStr = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), Date).ToString
            para = coords_.Item("SimParamEvaluationDate")
            SimPara.Instance().EvaluationDateDate = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), Date)
            para = coords_.Item("SimParamNumberSimulations")
            SimPara.Instance().NumSimulations = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), Integer)
            para = coords_.Item("SimParamNumberOfThreads")
            SimPara.Instance().NumThreads = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), Integer)
            para = coords_.Item("SimParamLoadCorrelations")
            SimPara.Instance().setLoadCorrelations = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), String)
            para = coords_.Item("SimParamLoadSimParams")
            SimPara.Instance().setLoadSimParameters = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), String)
            para = coords_.Item("SimParamShowPortfolioDefaultTiming")
            SimPara.Instance().ShowPortfolioDefaultTiming = CType(block_.AllData.GetValue(para.TopLeft.Row, para.TopLeft.Col), String)
            'At present, there is no binding between the spreadsheet parameters and the relevant model (ie BB) other than a FAS implementation
            'Consider binding selected parameters, ie allow locking of sheet parameters for deal 'type(s)' only
        End Sub

        Private Sub ValidateDropDownMenus()
            ProtectSheet(topLeft_.Worksheet, "<SHEET_PASSWORD>", False)

            'common routine to check the dropdowns at the Excel level
            Dim yesNoDropDown As List(Of String) = globalData.ValidationData.Instance().GetYesNoList()
            Dim dealModeDropDown As List(Of String) = globalData.ValidationData.Instance().getDealModeList()
            'deleted as no longer applicable (value is used to lookup ratings behind the scenes) 
            Dim union As List(Of String) = globalData.ValidationData.Instance().GetOCURatingList()

            'determine what is locations is on the sheet in terms of XlCoordinates
            Dim present As Dictionary(Of String, PcmTypes.CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)
            'order of inquiries
            Dim coords As New PcmTypes.CoordinatePair(Nothing, Nothing)
            Dim row As Integer = 0
            ' The helper lists are written five columns to the right of the block's last column,
            ' so they never overlap the entry cells.
            Dim column As Integer = coords_.LastCell.Col + 5

            'simulation parameters
            If present.TryGetValue("SimParamDealMode", coords) Then
                With coords.TopLeft
                    pvUtilities.ResetValidationListWithRangeFormula(topLeft_.Range.Offset(.Row, .Col), _
                                                                    "dealModeList", _
                                                                    False, _
                                                                    topLeft_.Range.Offset(row + 1, column), _
                                                                    topLeft_.Workbook(), _
                                                                    topLeft_.Worksheet(), _
                                                                    dealModeDropDown.ConvertAll(Of String)(AddressOf pvUtilities.CapitaliseSentance), _
                                                                    New PcmTypes.XlCoordinate(row + 1, column), _
                                                                    New PcmTypes.XlCoordinate(row + 1, (column + dealModeDropDown.Count)), _
                                                                    True)
                End With
            End If

            ' "yesNoSimParaList" is created only in this branch, on row 3 of the helper area. The
            ' two dropdowns below refer to it by name.
            If present.TryGetValue("SimParamLoadSimParams", coords) Then
                With coords.TopLeft
                    pvUtilities.ResetValidationListWithRangeFormula(topLeft_.Range.Offset(.Row, .Col), _
                                                                    "yesNoSimParaList", _
                                                                    False, _
                                                                    topLeft_.Range.Offset(row + 3, column), _
                                                                    topLeft_.Workbook(), _
                                                                    topLeft_.Worksheet(), _
                                                                    yesNoDropDown.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), _
                                                                    New PcmTypes.XlCoordinate(row + 3, column), _
                                                                    New PcmTypes.XlCoordinate(row + 3, (column + yesNoDropDown.Count)), _
                                                                    True)

                End With
            End If

            'loading particular substeps flags
            If present.TryGetValue("SimParamLoadCorrelations", coords) Then
                With coords.TopLeft
                    ' This reuses the named yes/no list, so it relies on the LoadSimParams cell
                    ' being present on the sheet.
                    pvUtilities.ResetValidationList(topLeft_.Range.Offset(.Row, .Col), "=" & "yesNoSimParaList", True, True)
                End With
            End If

            If present.TryGetValue("SimParamShowPortfolioDefaultTiming", coords) Then
                With coords.TopLeft
                    pvUtilities.ResetValidationList(topLeft_.Range.Offset(.Row, .Col), "=" & "yesNoSimParaList", True, True)
                End With
            End If

            'add passwords protection back into the Excel Sheet
            ProtectSheet(topLeft_.Worksheet, "<SHEET_PASSWORD>", True)

        End Sub

        ''' <summary>
        ''' Free entries: a portfolio name, an evaluation date and at least one simulation and one
        ''' thread, all required because updatedSimParaClass converts each of them.
        ''' </summary>
        Private Sub ValidateNonLookupsHelper(ByRef _fatal As Collection)
            Dim present As Dictionary(Of String, PcmTypes.CoordinatePair) = InnerBlocksPresentHelper(coords_)
            Dim para As PcmTypes.CoordinatePair = Nothing
            If present.TryGetValue("SimParamPortfolioName", para) Then
                With para.TopLeft
                    pvUtilities.BadPortfolioCheckStringInput(block_.AllData(.Row, .Col), New PcmTypes.XlCoordinate(.Row, .Col), False, _fatal)
                End With
            End If
            If present.TryGetValue("SimParamEvaluationDate", para) Then
                With para.TopLeft
                    pvUtilities.BadPortfolioDateInput(block_.AllData(.Row, .Col), New PcmTypes.XlCoordinate(.Row, .Col), _fatal, False)
                End With
            End If
            For Each key As String In New String() {"SimParamNumberSimulations", "SimParamNumberOfThreads"}
                If present.TryGetValue(key, para) Then
                    With para.TopLeft
                        pvUtilities.CheckIntInput(block_.AllData(.Row, .Col), New PcmTypes.XlCoordinate(.Row, .Col), False, _fatal, 1)
                    End With
                End If
            Next
        End Sub

        ''' <summary>
        ''' Drop-down entries: the deal mode is one of the deal modes, showing the portfolio default
        ''' timing is yes or no.
        ''' </summary>
        Private Sub ValidateLookupsHelper(ByRef _fatal As Collection)
            Dim present As Dictionary(Of String, PcmTypes.CoordinatePair) = InnerBlocksPresentHelper(coords_)
            Dim para As PcmTypes.CoordinatePair = Nothing
            If present.TryGetValue("SimParamDealMode", para) Then
                With para.TopLeft
                    pvUtilities.BadPortfolioStringInput(block_.AllData(.Row, .Col), New PcmTypes.XlCoordinate(.Row, .Col), globalData.ValidationData.Instance().getDealModeList(), False, _fatal)
                End With
            End If
            If present.TryGetValue("SimParamShowPortfolioDefaultTiming", para) Then
                With para.TopLeft
                    pvUtilities.BadPortfolioStringInput(block_.AllData(.Row, .Col), New PcmTypes.XlCoordinate(.Row, .Col), globalData.ValidationData.Instance().GetYesNoList(), False, _fatal)
                End With
            End If
        End Sub

        ''' <summary>
        ''' The two loading flags must read yes or no: SimPara loads only on "yes".
        ''' </summary>
        Private Sub ValidateLoadingFlagsHelper(ByRef _fatal As Collection)
            Dim present As Dictionary(Of String, PcmTypes.CoordinatePair) = InnerBlocksPresentHelper(coords_)
            Dim para As PcmTypes.CoordinatePair = Nothing
            For Each key As String In New String() {"SimParamLoadSimParams", "SimParamLoadCorrelations"}
                If present.TryGetValue(key, para) Then
                    With para.TopLeft
                        pvUtilities.BadPortfolioStringInput(block_.AllData(.Row, .Col), New PcmTypes.XlCoordinate(.Row, .Col), globalData.ValidationData.Instance().GetYesNoList(), False, _fatal)
                    End With
                End If
            Next
        End Sub
#End Region

    End Class
End Module
End Namespace
