' Maps the portfolio-correlation parameter block of an Excel sheet to and from an XML data object.
' MakeWrapper builds the wrapper. Initialise locates the inner blocks, clears the sheet, loads it
' from XML, publishes it and snapshots the result into originalData_, which Reset later restores.
' ReadFromXML and WriteToXML work on a cached 2-D array addressed through named coordinate pairs:
' four correlation tables (base and emerging-market as one-row tables, plus region, country and
' regional-local) and single OCU cells. Validate checks the correlations and rebuilds a dropdown,
' ValidateOutput compares the block with a static XML file, and ClearColours clears fill and
' unlocks the editable cells while the sheet is unprotected.
Imports Microsoft.Office.Interop
Imports VBAdaptor.PcmTypes

Namespace DataModel.Wrappers
    Public Module PFParameters


        ''' <summary>
        ''' Returns the wrapper typed as WrapperBase, so callers can hold it like any other sheet
        ''' wrapper; the workbook is passed straight to the constructor.
        ''' </summary>
        Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
            Return New pvWrapperParametersPF(_wkbk)
        End Function

        Partial Public Class pvWrapperParametersPF
            Inherits ExcelWrapperBase

            ''' <summary>
            ''' Holds LCase as a Converter delegate, the shape that List(Of String).ConvertAll
            ''' accepts.
            ''' </summary>
            Protected ReadOnly makeLowerCase As Converter(Of String, String) = AddressOf LCase

            Public Sub New(ByRef _wkbk As Excel.Workbook)
                ' The base constructor receives the start-cell name, and blockName_ is then set
                ' separately to the top-cell name.
                MyBase.New(_wkbk, "PFCorrelationStart")
                blockName_ = "PFCorrelationTop"
            End Sub

            Overrides Sub Initialise(ByRef xmlInput As pvXML.IOData)
                ' coords_ is built first because ReadFromXML, WriteToXML, Validate, ClearColours
                ' and ValidateAgainstStaticData all look up inner blocks in it by name.
                coords_ = New Locations.LocationsParametersPF(Me.topLeft_)
                Refresh()
                ' When the wrapper is not valid, nothing is loaded and originalData_ is never
                ' filled; Reset checks the same flag, so it then does nothing either.
                If IsValidWrapper Then
                    Clear()
                    ReadFromXML(xmlInput)
                    Publish()
                    ' The snapshot gets the same two bounds as AllData. Array.Copy treats 2-D
                    ' arrays as flat row-major sequences, so equal shapes give a cell-for-cell
                    ' copy: a 10 by 4 block has Length 40 and all 40 cells are copied.
                    ReDim originalData_(0 To block_.AllData.GetLength(0) - 1, 0 To block_.AllData.GetLength(1) - 1)
                    Array.Copy(block_.AllData, originalData_, block_.AllData.Length)
                End If
            End Sub


            ''' <summary>
            ''' Starts from the current cache, overwrites only the cells the XML supplies, then
            ''' hands the whole array back through Refresh(d) at the end.
            ''' </summary>
            Overrides Sub ReadFromXML(ByRef xmlInput As pvXML.IOData)

                Dim coords As CoordinatePair = Nothing
                ' d is indexed relative to topLeft_, and every coordinate pair below is expressed
                ' in that same frame.
                Dim d As Object(,) = Me.RefreshCacheHelper(coords_, Me.topLeft_)
                Dim iCount As Integer = 0

                ' Maps lower-case rating names to one-year PDs; it is used only to turn a
                ' RatingStress text into a number.
                Dim ratingsToPD As Dictionary(Of String, Double) = _
                    globalData.ValidationData.Instance.GetMappingRatingsToOneYearPds

                Dim hasData As Boolean = False
                ' Correlation tables are loaded only when CTblPFRegionLocal is present. If XML
                ' carries the other tables without it, none of them reach the sheet.
                If xmlInput.Correl IsNot Nothing AndAlso xmlInput.Correl.CTblPFRegionLocal IsNot Nothing Then
                    hasData = True
                End If

                If hasData Then
                    ' d was taken before this Clear, so clearing the block does not empty d
                    ' itself.
                    Clear()

                    ' Data in "Correl". Alternative starting point "" in the comments is to show where the 
                    ' blocks come from in the cell XML.

                    If xmlInput.Correl IsNot Nothing Then '"Correl"

                        ' The basic correlations
                        coords = coords_.Item("GlobalBasePFStart")    ' "Correl.CTblGlobBase"
                        If xmlInput.Correl.CTblGlobBase IsNot Nothing Then
                            ' One-row table: name in column 0, an index fixed at 1 in column 1,
                            ' value in column 2. Only the first XML element is read.
                            d(coords.TopLeft.Row, coords.TopLeft.Col + 0) = xmlInput.Correl.CTblGlobBase(0).s
                            d(coords.TopLeft.Row, coords.TopLeft.Col + 1) = 1
                            d(coords.TopLeft.Row, coords.TopLeft.Col + 2) = xmlInput.Correl.CTblGlobBase(0).pv
                        End If

                        coords = coords_.Item("EmergingMarketBasePFStart")    ' "Correl.CTblEMBase"
                        If xmlInput.Correl.CTblEMBase IsNot Nothing Then
                            d(coords.TopLeft.Row, coords.TopLeft.Col + 0) = xmlInput.Correl.CTblEMBase(0).s
                            d(coords.TopLeft.Row, coords.TopLeft.Col + 1) = 1
                            d(coords.TopLeft.Row, coords.TopLeft.Col + 2) = xmlInput.Correl.CTblEMBase(0).pv
                        End If

                        ' iCount is reset for each table. It is both the row offset and, plus one,
                        ' the 1-based index in column 1: the third region goes to TopLeft.Row + 2
                        ' with index 3.
                        iCount = 0
                        coords = coords_.Item("RegionPFStart")    ' "Correl.CTblRegion"
                        If xmlInput.Correl.CTblRegion IsNot Nothing Then
                            For Each o As pvXML.CEL In xmlInput.Correl.CTblRegion
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 0) = o.s
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 1) = iCount + 1
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 2) = o.pv
                                iCount += 1
                            Next
                        End If

                        iCount = 0
                        coords = coords_.Item("CountryPFStart")    ' "Correl.CTblCountry"
                        If xmlInput.Correl.CTblCountry IsNot Nothing Then
                            ' Country rows are four columns wide: name, running index, o.m in
                            ' column 2 and the value in column 3.
                            For Each o As pvXML.CEL In xmlInput.Correl.CTblCountry
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 0) = o.s
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 1) = iCount + 1
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 2) = o.m
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 3) = o.pv
                                iCount += 1
                            Next
                        End If

                        iCount = 0
                        ' The key is spelled with "REgion" and must match exactly in WriteToXML,
                        ' Validate, ClearColours and ValidateAgainstStaticData.
                        coords = coords_.Item("PFCorrelationREgionLocalStart")    ' "Correl.CTblPFRegionLocal"
                        If xmlInput.Correl.CTblPFRegionLocal IsNot Nothing Then
                            For Each o As pvXML.CEL In xmlInput.Correl.CTblPFRegionLocal
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 0) = o.s
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 1) = iCount + 1
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 2) = o.m
                                d(coords.TopLeft.Row + iCount, coords.TopLeft.Col + 3) = o.pv
                                iCount += 1
                            Next
                        End If

                    End If

                End If

                ' From the ICS parameters.
                If xmlInput.ParaICS IsNot Nothing Then
                    ' ICS parameters are loaded whether or not the correlation tables were.
                    If xmlInput.ParaICS.PFICSPara IsNot Nothing Then

                        Dim oPFICS As pvXML.TyICS = xmlInput.ParaICS.PFICSPara
                        Dim tmp As Double = 0

                        ' RatingStress takes precedence over PDStress, and both feed the same
                        ' cell. The rating is lower-cased before lookup; if it maps to 0.02, the
                        ' cell gets 0.02. An unknown rating leaves the cell as it was, and
                        ' PDStress is not tried in that case.
                        If oPFICS.RatingStress IsNot Nothing Then
                            If ratingsToPD.TryGetValue(oPFICS.RatingStress.v.ToLower(), tmp) Then
                                coords = coords_.Item("OCURatingStressPF")
                                d(coords.TopLeft.Row, coords.TopLeft.Col) = tmp
                            End If
                        ElseIf oPFICS.PDStress IsNot Nothing Then
                            coords = coords_("OCURatingStressPF")
                            d(coords.TopLeft.Row, coords.TopLeft.Col) = oPFICS.PDStress.v
                        End If

                        If oPFICS.RRStress IsNot Nothing Then
                            coords = coords_("OCURRStressPF")
                            d(coords.TopLeft.Row, coords.TopLeft.Col) = oPFICS.RRStress.v
                        End If

                        If oPFICS.CorrelStress IsNot Nothing Then
                            coords = coords_("OCUCorrelStressPF")
                            d(coords.TopLeft.Row, coords.TopLeft.Col) = oPFICS.CorrelStress.v
                        End If

                        If oPFICS.MinNum IsNot Nothing Then
                            coords = coords_("OCUMinNumIssuersPF")
                            d(coords.TopLeft.Row, coords.TopLeft.Col) = oPFICS.MinNum.v
                        End If

                        If oPFICS.IssSizeThreshold IsNot Nothing Then
                            coords = coords_("OCUIssSizeThresPF")
                            d(coords.TopLeft.Row, coords.TopLeft.Col) = oPFICS.IssSizeThreshold.v
                        End If

                        If oPFICS.SelectBasis IsNot Nothing Then
                            coords = coords_("OCUSelectionBasisPF")
                            d(coords.TopLeft.Row, coords.TopLeft.Col) = oPFICS.SelectBasis.v
                        End If

                        ' Unlike the other OCU fields, a missing AggNtlThreshold does not leave
                        ' the cell untouched; it is written as 0.
                        If oPFICS.AggNtlThreshold IsNot Nothing Then
                            coords = coords_("OCUAggNtlThresholdPF")
                            d(coords.TopLeft.Row, coords.TopLeft.Col) = oPFICS.AggNtlThreshold.v
                        Else
                            coords = coords_("OCUAggNtlThresholdPF")
                            d(coords.TopLeft.Row, coords.TopLeft.Col) = 0.0
                        End If

                        oPFICS = Nothing

                    End If
                End If

                ' Passes the merged array back to the wrapper, so cells the XML did not supply
                ' keep the values read at the start.
                Me.Refresh(d)

            End Sub

            ''' <summary>
            ''' Builds new arrays from the sheet and assigns them over the existing ones. Region and
            ''' country elements that match by name are reused, so fields the sheet does not hold
            ''' are kept.
            ''' </summary>
            Overrides Sub WriteToXML(ByRef xmlInput As pvXML.IOData)

                Dim intScratch As Integer = 0
                Dim strScratch As String = ""
                Dim decScratch As Decimal = 0

                ' Creates Correl when it is missing, so the table assignments below have an object
                ' to hang on.
                If xmlInput.Correl Is Nothing Then xmlInput.Correl = New pvXML.IODataCorrel

                Dim itemName As String = "GlobalBasePFStart"
                Dim coords As CoordinatePair = coords_.Item(itemName)

                ' Data in Correl. The weird ICS starting point "" in the comments is to show 
                ' where the blocks come from in the cell XML.

                ' The basic correlations
                ' "Correl.CTblGlobBase"
                Dim tab(0 To 1) As pvXML.CEL
                ' Slot 0 starts as an empty CEL, so an empty element is still stored when the name
                ' cell cannot be read. The bounds 0 To 1 give two slots, and only slot 0 is
                ' filled.
                tab(0) = New pvXML.CEL  ' Needed, notably for the regions.
                If GetObjectStr(itemName, strScratch) Then
                    If xmlInput.Correl.CTblGlobBase IsNot Nothing Then
                        ' Reuses the existing first element, so any fields besides s and pv come
                        ' from the incoming XML.
                        tab(0) = xmlInput.Correl.CTblGlobBase(0)
                    End If
                    tab(0).s = strScratch
                    ' The omitted third argument is the row, which the loops below pass as i. The
                    ' last argument is the column, here the value column 2.
                    Call GetObjectDec(itemName, decScratch, , 2)
                    tab(0).pv = decScratch
                End If
                xmlInput.Correl.CTblGlobBase = tab

                itemName = "EmergingMarketBasePFStart"    ' "Correl.CTblEMBase"
                coords = coords_.Item(itemName)
                Dim tab1(0 To 1) As pvXML.CEL
                tab1(0) = New pvXML.CEL  ' Needed, notably for the regions.
                If GetObjectStr(itemName, strScratch) Then
                    If xmlInput.Correl.CTblEMBase IsNot Nothing Then
                        tab1(0) = xmlInput.Correl.CTblEMBase(0)
                    End If
                    tab1(0).s = strScratch
                    GetObjectDec(itemName, decScratch, , 2)
                    tab1(0).pv = decScratch
                End If
                xmlInput.Correl.CTblEMBase = tab1

                itemName = "RegionPFStart"    ' "Correl.CTblRegion"
                coords = coords_.Item(itemName)
                ' The row count comes from the sheet block, not from the XML, counted inclusively:
                ' rows 5 to 9 give 5 entries.
                Dim iNum As Integer = coords.BottomRight.Row - coords.TopLeft.Row + 1
                ' Existing regions are indexed by name so that rows can pick up their element.
                ' Nothing entries are skipped, and Dictionary.Add throws on a repeated name.
                Dim oDict As New Dictionary(Of String, pvXML.CEL)
                If xmlInput.Correl.CTblRegion IsNot Nothing Then
                    For Each a As pvXML.CEL In xmlInput.Correl.CTblRegion
                        If a IsNot Nothing Then oDict.Add(a.s, a)
                    Next
                End If

                Dim tabReg(0 To iNum - 1) As pvXML.CEL
                For i As Integer = 0 To iNum - 1
                    ' A row whose name cannot be read leaves Nothing in its slot of the array.
                    If GetObjectStr(itemName, strScratch, i) Then
                        tabReg(i) = New pvXML.CEL
                        ' TryGetValue sets its output to Nothing when the name is missing, which
                        ' is why a new CEL is created again on that branch.
                        If oDict.TryGetValue(strScratch, tabReg(i)) = False Then
                            tabReg(i) = New pvXML.CEL
                            tabReg(i).s = strScratch
                        End If
                        Call GetObjectDec(itemName, decScratch, i, 2)
                        tabReg(i).pv = decScratch
                    End If
                Next
                xmlInput.Correl.CTblRegion = tabReg

                itemName = "CountryPFStart"    ' "Correl.CTblCountry"
                coords = coords_.Item(itemName)
                iNum = coords.BottomRight.Row - coords.TopLeft.Row + 1
                Dim oDict1 As New Dictionary(Of String, pvXML.CEL)
                ' Countries are indexed by name the same way; a repeated name makes Add throw.
                If xmlInput.Correl.CTblCountry IsNot Nothing Then
                    For Each a As pvXML.CEL In xmlInput.Correl.CTblCountry
                        oDict1.Add(a.s, a)
                    Next
                End If

                Dim tabCtry(0 To iNum - 1) As pvXML.CEL
                For i As Integer = 0 To iNum - 1
                    If GetObjectStr(itemName, strScratch, i) Then
                        tabCtry(i) = New pvXML.CEL
                        If oDict1.TryGetValue(strScratch, tabCtry(i)) = False Then
                            tabCtry(i) = New pvXML.CEL
                            tabCtry(i).s = strScratch
                            ' m (column 2) is read from the sheet only for countries not found in
                            ' the XML. Matched countries keep their XML m, and only pv (column 3)
                            ' is refreshed from the sheet.
                            GetObjectInt(itemName, intScratch, i, 2)
                            tabCtry(i).m = intScratch
                        End If
                        GetObjectDec(itemName, decScratch, i, 3)
                        tabCtry(i).pv = decScratch
                    End If
                Next
                xmlInput.Correl.CTblCountry = tabCtry

                itemName = "PFCorrelationREgionLocalStart"    ' "Correl.CTblPFRegionLocal"
                coords = coords_.Item(itemName)
                iNum = coords.BottomRight.Row - coords.TopLeft.Row + 1
                ' The regional-local table is rebuilt from sheet cells only, with no reuse of XML
                ' elements, so s, m and pv are all the sheet provides.
                Dim tabPFLoc(0 To iNum - 1) As pvXML.CEL
                For i As Integer = 0 To iNum - 1
                    If GetObjectStr(itemName, strScratch, i) Then
                        tabPFLoc(i) = New pvXML.CEL
                        tabPFLoc(i).s = strScratch
                        GetObjectInt(itemName, intScratch, i, 2)
                        tabPFLoc(i).m = intScratch
                        GetObjectDec(itemName, decScratch, i, 3)
                        tabPFLoc(i).pv = decScratch
                    End If
                Next
                xmlInput.Correl.CTblPFRegionLocal = tabPFLoc


                ' Data in ICS Parms 
                intScratch = 0
                strScratch = ""
                ' dblScratch holds each value as read, and each is converted with CDec before it
                ' is stored.
                Dim dblScratch As String = 0.0


                ' A fresh TyICS replaces PFICSPara as a whole. Only fields whose cell read
                ' succeeds are set; the rest stay Nothing.
                Dim oPFICS As New pvXML.TyICS

                With oPFICS
                    ' The rating/PD cell is always written back as PDStress, never RatingStress. A
                    ' rating read in as 0.02 by ReadFromXML therefore round-trips as PDStress
                    ' 0.02.
                    If GetObjectStr("OCURatingStressPF", dblScratch) Then
                        .PDStress = New pvXML.TyDec
                        .PDStress.v = CDec(dblScratch)
                    End If

                    ' MinNum is set only when GetObjectInt returns a nonzero result.
                    If GetObjectInt("OCUMinNumIssuersPF", intScratch) <> 0 Then
                        .MinNum = New pvXML.TyInt
                        .MinNum.v = intScratch
                    End If

                    ' "Decimal" instead of "Double" with a .Net binary representation of "0.9" that creates
                    ' random issues when comparing two XML files... See TT 817647.
                    If GetObjectDec("OCURRStressPF", dblScratch) Then
                        .RRStress = New pvXML.TyDec
                        .RRStress.v = CDec(dblScratch)
                    End If

                    If GetObjectDec("OCUCorrelStressPF", dblScratch) Then
                        .CorrelStress = New pvXML.TyDec
                        .CorrelStress.v = CDec(dblScratch)
                    End If

                    If GetObjectDec("OCUIssSizeThresPF", dblScratch) Then
                        .IssSizeThreshold = New pvXML.TyDec
                        .IssSizeThreshold.v = CDec(dblScratch)
                    End If

                    ' The selection basis goes back as the text read from the cell.
                    If GetObjectStr("OCUSelectionBasisPF", strScratch) Then
                        .SelectBasis = New pvXML.TyStr
                        .SelectBasis.v = strScratch
                    End If

                    ' With no value read, AggNtlThreshold stays Nothing, and a later ReadFromXML
                    ' turns that into a 0 in the cell.
                    If GetObjectDec("OCUAggNtlThresholdPF", dblScratch) Then
                        .AggNtlThreshold = New pvXML.TyDec
                        .AggNtlThreshold.v = CDec(dblScratch)
                    End If
                End With

                ' Do not erase non-mapped data.
                If xmlInput.ParaICS Is Nothing Then
                    ' ParaICS is created only when absent, so other ICS sections already in it
                    ' survive and only PFICSPara is replaced.
                    xmlInput.ParaICS = New pvXML.IODataParaICS
                End If
                xmlInput.ParaICS.PFICSPara = oPFICS

            End Sub


            ''' <summary>
            ''' Each table is checked using its value column: 2 for the base, emerging-market and
            ''' region tables, 3 for country and regional-local. Offending cells go into coll and
            ''' are then turned into coordinates relative to A1 for the report. a.Item throws if a
            ''' named block is absent from the returned dictionary.
            ''' </summary>
            Overrides Function Validate() As pvUtilities.ValidationErrorReport

                If Me.IsValidWrapper Then
                    Dim coll As New Collection
                    Dim a As Dictionary(Of String, CoordinatePair) = _
                        Me.InnerBlocksPresentHelper(Me.coords_)
                    Dim coords As Locations.ILocations = Me.coords_

                    pvUtilities.ValidateCorrelationsHelper(block_.AllData, a.Item("GlobalBasePFStart"), coll, 2)

                    pvUtilities.ValidateCorrelationsHelper(block_.AllData, a.Item("EmergingMarketBasePFStart"), coll, 2)

                    pvUtilities.ValidateCorrelationsHelper(block_.AllData, a.Item("RegionPFStart"), coll, 2)

                    pvUtilities.ValidateCorrelationsHelper(block_.AllData, a.Item("CountryPFStart"), coll, 3)

                    pvUtilities.ValidateCorrelationsHelper(block_.AllData, a.Item("PFCorrelationREgionLocalStart"), coll, 3)

                    Me.ValidateOCUFields(coll)
                    ' Rebuilds the selection-basis dropdown; it adds nothing to coll.
                    Me.ValidateDropDownMenus()

                    Dim report As New pvUtilities.ValidationErrorReport With {
                        .SheetName = Me.coords_.SheetName,
                        .FirstCellName = Me.coords_.FirstCellName,
                        .BadCells = New List(Of PcmTypes.XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(Me.coords_.FirstCell, coll))
                    }
                    Return report
                Else
                    ' An invalid wrapper gets the base class report.
                    Return MyBase.Validate
                End If

            End Function

            ' Resets by wiping out all data.
            Overrides Sub Reset()
                If IsValidWrapper Then
                    ' Restores the snapshot taken at the end of Initialise, republishes it and
                    ' clears the highlighting.
                    Refresh(originalData_)
                    Publish()
                    ClearColours()
                End If
            End Sub

            Overrides Sub Clear()
                If IsValidWrapper Then
                    ' The block is emptied in memory first and then published, so the sheet shows
                    ' the cleared state.
                    Me.block_.ClearAllData()
                    Me.Publish()
                    Me.ClearColours()
                End If
            End Sub

            Overrides Function ValidateOutput() As pvUtilities.ValidationErrorReport
                ' The static comparison runs only when at least one inner block exists; otherwise
                ' the result comes from MyBase.Validate.
                If Me.IsValidWrapper AndAlso Me.block_.NumberInnerBlocks > 0 Then
                    Dim coll As New Collection
                    Dim report As New pvUtilities.ValidationErrorReport
                    Me.ValidateAgainstStaticData(Me.block_.AllData, coll)
                    report.SheetName = Me.coords_.SheetName
                    report.FirstCellName = Me.coords_.FirstCellName
                    report.BadCells = New List(Of PcmTypes.XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(Me.coords_.FirstCell, coll))
                    Return report
                Else
                    Return MyBase.Validate
                End If
            End Function

            Overrides Sub Zero()
            End Sub

            ''' <summary>
            ''' Tables are widened to the same column counts used in Validate (2 or 3), and each OCU
            ''' item contributes the cell at its bottom-right corner. All of them are gathered into
            ''' one union so that a single format call clears fill and unlocks them.
            ''' </summary>
            Overrides Sub ClearColours()
                If IsValidWrapper Then
                    pvUtilities.ProtectSheet(Me.topLeft_.Worksheet, "<sheet-password>", False)
                    Dim coords As Locations.ILocations = Me.coords_
                    Dim x As Excel.Range = Nothing
                    Dim y As Excel.Range = Nothing
                    Try
                        Me.ResizeRange(coords("GlobalBasePFStart"), 2, x)
                        Me.ResizeRange(coords("EmergingMarketBasePFStart"), 2, y)
                        ' Union accumulates into x while y is reused for each next table range.
                        x = Me.topLeft_.Workbook.Application.Union(x, y)
                        Me.ResizeRange(coords("RegionPFStart"), 2, y)
                        x = Me.topLeft_.Workbook.Application.Union(x, y)
                        Me.ResizeRange(coords("CountryPFStart"), 3, y)
                        x = Me.topLeft_.Workbook.Application.Union(x, y)
                        Me.ResizeRange(coords("PFCorrelationREgionLocalStart"), 3, y)
                        x = Me.topLeft_.Workbook.Application.Union(x, y)

                        Dim c As CoordinatePair = coords("OCUCorrelStressPF")
                        ' Offset from topLeft_ by the pair's bottom-right row and column gives a
                        ' single cell in the same frame as the data array.
                        x = Me.topLeft_.Workbook.Application.Union(x, Me.topLeft_.Range.Offset(c.BottomRight.Row, c.BottomRight.Col))
                        c = coords("OCURatingStressPF")
                        x = Me.topLeft_.Workbook.Application.Union(x, Me.topLeft_.Range.Offset(c.BottomRight.Row, c.BottomRight.Col))
                        c = coords("OCURRStressPF")
                        x = Me.topLeft_.Workbook.Application.Union(x, Me.topLeft_.Range.Offset(c.BottomRight.Row, c.BottomRight.Col))

                        c = coords("OCUMinNumIssuersPF")
                        x = Me.topLeft_.Workbook.Application.Union(x, Me.topLeft_.Range.Offset(c.BottomRight.Row, c.BottomRight.Col))

                        c = coords("OCUIssSizeThresPF")
                        x = Me.topLeft_.Workbook.Application.Union(x, Me.topLeft_.Range.Offset(c.BottomRight.Row, c.BottomRight.Col))

                        c = coords("OCUSelectionBasisPF")
                        x = Me.topLeft_.Workbook.Application.Union(x, Me.topLeft_.Range.Offset(c.BottomRight.Row, c.BottomRight.Col))

                        c = coords("OCUAggNtlThresholdPF")
                        x = Me.topLeft_.Workbook.Application.Union(x, Me.topLeft_.Range.Offset(c.BottomRight.Row, c.BottomRight.Col))

                        With x
                            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
                            .Locked = False
                        End With
                    Finally
                        ' x and y are released in Finally, so they are freed even when resizing or
                        ' union fails.
                        pvUtilities.ReleaseAnyComObject(y)
                        pvUtilities.ReleaseAnyComObject(x)
                    End Try
                    ' Protection is restored after the COM references are released.
                    pvUtilities.ProtectSheet(Me.topLeft_.Worksheet, "<sheet-password>", True)
                End If
            End Sub


            ' Validate against the original data we received.
            Private Sub ValidateAgainstStaticData(ByRef _data As Object(,), ByRef _badCoords As Collection)

                ' First get the data from the file StaticData.xml
                Dim oio As New pvXML.IOData
                Const xmlFileName As String = "StaticData.xml"
                Dim p As String = globalData.rootXlFolder
                ' Resolves to <rootXlFolder>\..\staticdata\XML\StaticData.xml, a staticdata folder
                ' beside the root folder.
                Dim path As String = pvUtilities.CombinePaths(p, "..", "staticdata\XML", xmlFileName)
                pvXML.xmlUtils.UnserialiseMe(oio, path)

                Dim dict As Dictionary(Of String, CoordinatePair) = _
                     Me.InnerBlocksPresentHelper(coords_)

                ' The OCU fields are checked before the shared store is cleared and before
                ' localIndex is taken.
                Me.CheckOCUFieldsEqualStaticXML(_badCoords, oio)

                ' Clears the shared store of parameter bad cells, so results from an earlier run
                ' do not build up.
                globalData.ValidationData.Instance.ClearPfParameterBadCoords()
                ' localIndex records the bad-cell count after the OCU checks and is passed to each
                ' ErrorReportHelper call that follows.
                Dim localIndex As Integer = _badCoords.Count

                pvUtilities.CheckStaticCorrelationsHelper(Me.block_.AllData, dict.Item("GlobalBasePFStart"), _badCoords, 2, oio.Correl.CTblGlobBase, 3)
                pvUtilities.CheckStaticCorrelationsHelper(block_.AllData, dict.Item("EmergingMarketBasePFStart"), _badCoords, 2, oio.Correl.CTblEMBase, 3)

                ' The base and emerging-market checks are reported together in one call under the
                ' GlobalBasePFStart name.
                Call pvUtilities.ErrorReportHelper(_badCoords, localIndex, "GlobalBasePFStart", Me.coords_.SheetName, Me.coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddPfParameterBadCoords)

                pvUtilities.CheckStaticCorrelationsHelper(Me.block_.AllData, dict.Item("RegionPFStart"), _badCoords, 2, oio.Correl.CTblRegion, 3)
                Call pvUtilities.ErrorReportHelper(_badCoords, localIndex, "RegionPFStart", Me.coords_.SheetName, Me.coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddPfParameterBadCoords)

                ' Country and regional-local use value column 3, matching Validate.
                pvUtilities.CheckStaticCorrelationsHelper(Me.block_.AllData, dict.Item("CountryPFStart"), _badCoords, 3, oio.Correl.CTblCountry, 3)
                Call pvUtilities.ErrorReportHelper(_badCoords, localIndex, "CountryPFStart", Me.coords_.SheetName, Me.coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddPfParameterBadCoords)

                pvUtilities.CheckStaticCorrelationsHelper(Me.block_.AllData, dict.Item("PFCorrelationREgionLocalStart"), _badCoords, 3, oio.Correl.CTblPFRegionLocal, 3)
                Call pvUtilities.ErrorReportHelper(_badCoords, localIndex, "PFCorrelationREgionLocalStart", Me.coords_.SheetName, Me.coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddPfParameterBadCoords)

            End Sub

            ''' <summary>
            ''' Unprotects the sheet, then rebuilds the validation list for the selection-basis cell
            ''' from a capitalised copy of the allowed values before protecting the sheet again.
            ''' </summary>
            Private Sub ValidateDropDownMenus()

                pvUtilities.ProtectSheet(Me.topLeft_.Worksheet, "<sheet-password>", False)

                globalData.ValidationData.Instance.GetOCURatingList()
                Dim selectionBasisList As List(Of String) = globalData.ValidationData.Instance.GetOCUSelectionBasisList

                Dim dataDict As Dictionary(Of String, CoordinatePair) = Me.InnerBlocksPresentHelper(Me.coords_, 0)
                Dim worksheetDropdownList As CoordinatePair
                Dim targetBlockName As String
                Dim rowIndex As Integer
                Dim colIndex As Integer

                worksheetDropdownList = New CoordinatePair(Nothing, Nothing)
                targetBlockName = Nothing
                rowIndex = 0
                ' The list is written in a helper area five columns right of the block's last
                ' column, one row below topLeft_: with LastCell.Col 10, the list starts at column
                ' offset 15, row offset 1.
                colIndex = Me.coords_.LastCell.Col + 5

                ' When the selection-basis block is not present, no dropdown is touched and only
                ' the protect/unprotect pair runs.
                If dataDict.TryGetValue("OCUSelectionBasisPF", worksheetDropdownList) Then

                    pvUtilities.ResetValidationListWithRangeFormula(Me.topLeft_.Range.Offset(worksheetDropdownList.TopLeft.Row, worksheetDropdownList.TopLeft.Col),
                                                                    "ICSPFSelectionBasisList",
                                                                     False,
                                                                     Me.topLeft_.Range.Offset(rowIndex + 1, colIndex),
                                                                     Me.topLeft_.Workbook,
                                                                     Me.topLeft_.Worksheet,
                                                                     selectionBasisList.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise),
                                                                     New PcmTypes.XlCoordinate(rowIndex + 1, colIndex),
                                                                     New PcmTypes.XlCoordinate(rowIndex + 1, colIndex + selectionBasisList.Count),
                                                                     True)

                End If

                ' Protection is put back after the dropdown has been rebuilt.
                pvUtilities.ProtectSheet(Me.topLeft_.Worksheet, "<sheet-password>", True)

            End Sub

        End Class

    End Module

End Namespace
