' Maps the ABS correlation tables and the ABS ICS settings on one Excel worksheet to and from the
' pvXML IOData model. ReadFromXML fills a 2D cell array from the XML and hands it to Refresh, and
' WriteToXML reads the same cells back into new CEL arrays and a new TyICS. Initialise runs the
' load in order: read the sheet, wipe it, load the XML, publish, then keep a snapshot that Reset
' restores. Validate checks correlation limits and rebuilds the selection-basis drop-down, while
' ValidateOutput compares the block with StaticData.xml and records ABS failures in the shared
' ValidationData instance. Each step that changes formatting or validation on the sheet unprotects
' the worksheet first and protects it again afterwards.
Imports VBAdaptor.pvXML
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.globalData
Imports VBAdaptor.pvUtilities
Imports Microsoft.Office.Interop

Namespace DataModel.Wrappers

    ''' <summary>
    ''' Holds the factory function and the wrapper class for the ABS parameter sheet.
    ''' </summary>
    Public Module ABSParameters

        ''' <summary>
        ''' Returns the ABS wrapper typed as WrapperBase, so callers reach it only through the base
        ''' type's overridable members; the workbook goes to the constructor unchanged.
        ''' </summary>
        Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
            Return (New pvWrapperParametersABS(_wkbk))
        End Function

        ''' <summary>
        ''' Wraps one cached block of sheet cells (block_) whose named sub-blocks are found through
        ''' coords_, relative to topLeft_. Each correlation table written here stores a name in
        ''' column 0, a 1-based position in column 1, and its value (av) in column 2. Countries and
        ''' global sub-sectors are the exceptions: they put an m value in column 2 and av in column
        ''' 3. The same column numbers reappear in Validate, ClearColours and the static-data
        ''' checks, so a change to the layout must be made in all of them.
        ''' </summary>
        Public Class pvWrapperParametersABS
            Inherits ExcelWrapperBase

            ' just used when we call this variant as something else:
            Protected ReadOnly makeLowerCase As Converter(Of String, String) = AddressOf LCase

            Public Sub New(ByRef _wkbk As Excel.Workbook)
                ' Passes the start name to the base constructor, then sets blockName_ to the
                ' separate top-block name.
                MyBase.New(_wkbk, "ABSCorrelationStart")
                blockName_ = "ABSCorrelationTop"
            End Sub

            Public Overrides Sub Initialise(ByRef xmlInput As pvXML.IOData)
                ' coords_ is built first because ReadFromXML and Clear (through ClearColours) look
                ' up named blocks through it.
                coords_ = New LocationsParametersABS(topLeft_)
                ' copy the workbook data into .Data
                Me.Refresh()
                ' Everything below needs a sheet the base class accepted; otherwise nothing is
                ' loaded, originalData_ stays unset and Reset does nothing either.
                If Me.IsValidWrapper Then
                    ' Wipes cache and sheet before loading, so an XML table shorter than what the
                    ' sheet held leaves no stale rows below it.
                    Me.Clear()

                    ' copy xml data from IODAta structure into .Data
                    ReadFromXML(xmlInput)
                    ' write it back out, in case of gaps
                    Me.Publish()
                    ' Snapshot of the freshly published block with the same two dimensions; Reset
                    ' restores it to undo later edits.
                    ReDim originalData_(block_.AllData.GetLength(0) - 1, block_.AllData.GetLength(1) - 1)
                    ' Array.Copy walks both rank-2 arrays in the same row-major order, so with
                    ' equal bounds each cell lands in its own position; Length is the total cell
                    ' count, e.g. 40 rows by 5 columns copies 200 elements.
                    Array.Copy(block_.AllData, originalData_, block_.AllData.Length)
                End If
            End Sub

            ''' <summary>
            ''' Copies the ABS correlation tables and ABS ICS fields from xmlInput into the block's
            ''' cell array and passes the array to Refresh; it does not publish to the sheet, which
            ''' Initialise does next.
            ''' </summary>
            Public Overrides Sub ReadFromXML(ByRef xmlInput As pvXML.IOData)
                Dim tmpCoord As CoordinatePair
                ' The array returned for the cached block is indexed directly by absolute row and
                ' column taken from each named coordinate pair, and is handed to Refresh at the
                ' end of this method.
                Dim data(,) As Object = RefreshCacheHelper(coords_, topLeft_)
                Dim i As Integer
                ' Maps lowercased rating strings to one-year PD numbers; used below to turn a
                ' RatingStress into the number stored in the OCURatingStressABS cell.
                Dim MappingRatingsToOneYearPds As Dictionary(Of String, Double) = globalData.ValidationData.Instance.GetMappingRatingsToOneYearPds()

                ' in the original Narses code, they generate ABS default output correlations here, but don't output them as defaults, and need to clear them down.
                ' We want to output the XML from the Data-model as our XML, so there shouldn't be a problem with leaving any defaults that have actually come from our model.
                ' so we're going to write the ABS Default correlations, because nothing in the schema suggests they cannot be overwritten:~
                ' in any case, the ABS-parameter sheet exports default values in the AbsParameterStart, EmParameterStart, RegionParameterStart and RegionParameterEnd, and we're not using them.
                Dim isIOAbsSectionPresent = False
                ' checking 4 or 5 sections because a lot of the ABS param sheets don't seem to have an entry for CTblASBSSector or CTblABSSubSector 
                If (Not xmlInput.Correl Is Nothing AndAlso Not xmlInput.Correl.CTblABSSector Is Nothing AndAlso Not xmlInput.Correl.CTblABSSubSector Is Nothing AndAlso Not xmlInput.Correl.CTblABSLocalSector Is Nothing AndAlso Not xmlInput.Correl.CTblABSLocalSubSector Is Nothing AndAlso Not xmlInput.Correl.CTblABSLocalSubSectorVintage Is Nothing) Then
                    ' All five ABS sector tables must be present. If any one is missing, none of
                    ' the correlation tables is loaded, including the global, emerging-market,
                    ' region and country ones, and those cells keep their current contents.
                    isIOAbsSectionPresent = True
                End If

                If (isIOAbsSectionPresent) Then
                    ' Clears cache and sheet, and resets colours, before the tables are filled.
                    Clear()

                    If Not xmlInput.Correl Is Nothing Then

                        ' The base tables are single rows: only the first CEL is used, written as
                        ' name, position 1 and av, and any further elements are ignored.
                        tmpCoord = coords_.Item("GlobalBaseABSStart")
                        If Not xmlInput.Correl.CTblGlobBase Is Nothing Then
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col + 0) = xmlInput.Correl.CTblGlobBase(0).s
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col + 1) = 1
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col + 2) = xmlInput.Correl.CTblGlobBase(0).av
                        End If
                        tmpCoord = coords_.Item("EmergingMarketBaseABSStart")
                        If Not xmlInput.Correl.CTblEMBase Is Nothing Then
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col + 0) = xmlInput.Correl.CTblEMBase(0).s
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col + 1) = 1
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col + 2) = xmlInput.Correl.CTblEMBase(0).av
                        End If
                        ' i is the row offset inside the block and also gives the 1-based position
                        ' in column 1; e.g. the third region lands at TopLeft.Row + 2 with
                        ' position 3. It is reset before each table so that every table starts at
                        ' its own top row.
                        i = 0
                        tmpCoord = coords_.Item("RegionABSStart")
                        If Not xmlInput.Correl.CTblRegion Is Nothing Then
                            ' The array needs enough rows below TopLeft.Row for every entry; an
                            ' entry past the last row indexes beyond the array and raises
                            ' IndexOutOfRangeException.
                            For Each region As pvXML.CEL In xmlInput.Correl.CTblRegion
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 0) = region.s
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 1) = (i + 1)
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 2) = region.av
                                i += 1
                            Next
                        End If
                        i = 0
                        tmpCoord = coords_.Item("CountryABSStart")
                        If Not xmlInput.Correl.CTblCountry Is Nothing Then
                            For Each country As pvXML.CEL In xmlInput.Correl.CTblCountry
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 0) = country.s
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 1) = (i + 1)
                                ' Countries carry an extra m value, so av moves to column 3 for
                                ' this table.
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 2) = country.m
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 3) = country.av
                                i += 1
                            Next
                        End If

                        i = 0
                        tmpCoord = coords_.Item("ABSGlobSectorStart")
                        ' Global sectors use the plain layout: name, position, av in column 2.
                        If Not xmlInput.Correl.CTblABSSector Is Nothing Then
                            For Each absIndustry As pvXML.CEL In xmlInput.Correl.CTblABSSector
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 0) = absIndustry.s
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 1) = (i + 1)
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 2) = absIndustry.av
                                i += 1
                            Next
                        End If

                        i = 0
                        tmpCoord = coords_.Item("ABSGlobSubSectorStart")
                        If Not xmlInput.Correl.CTblABSSubSector Is Nothing Then
                            For Each absSubIndustry As pvXML.CEL In xmlInput.Correl.CTblABSSubSector
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 0) = absSubIndustry.s
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 1) = (i + 1)
                                ' Global sub-sectors, like countries, put m in column 2 and av in
                                ' column 3; the local sector, sub-sector and vintage tables below
                                ' have no m column.
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 2) = absSubIndustry.m
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 3) = absSubIndustry.av
                                i += 1
                            Next
                        End If

                        i = 0
                        tmpCoord = coords_.Item("ABSLocSectorStart")
                        If Not xmlInput.Correl.CTblABSLocalSector Is Nothing Then
                            For Each absIndustry As pvXML.CEL In xmlInput.Correl.CTblABSLocalSector
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 0) = absIndustry.s
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 1) = (i + 1)
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 2) = absIndustry.av
                                i += 1
                            Next
                        End If
                        i = 0
                        tmpCoord = coords_.Item("ABSLocSubSectorStart")
                        If Not xmlInput.Correl.CTblABSLocalSubSector Is Nothing Then
                            For Each absSubIndustry As pvXML.CEL In xmlInput.Correl.CTblABSLocalSubSector
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 0) = absSubIndustry.s
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 1) = (i + 1)
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 2) = absSubIndustry.av
                                i += 1
                            Next
                        End If
                        i = 0
                        tmpCoord = coords_.Item("ABSLocSubSectorVintStart")
                        If Not xmlInput.Correl.CTblABSLocalSubSectorVintage Is Nothing Then
                            ' Vintages follow the same name, position, value layout as the local
                            ' sector tables.
                            For Each absVintage As pvXML.CEL In xmlInput.Correl.CTblABSLocalSubSectorVintage
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 0) = absVintage.s
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 1) = (i + 1)
                                data(tmpCoord.TopLeft.Row + i, tmpCoord.TopLeft.Col + 2) = absVintage.av
                                i += 1
                            Next
                        End If
                    End If
                End If

                ' ABS ICS
                If ((Not xmlInput.ParaICS Is Nothing) AndAlso (Not xmlInput.ParaICS.AbsICSPara Is Nothing)) Then
                    ' The ICS settings load whenever ParaICS.AbsICSPara exists, whether or not the
                    ' correlation tables were loaded above.
                    With xmlInput.ParaICS.AbsICSPara

                        ' RatingStress takes precedence. When it is present, PDStress is never
                        ' consulted, even if the rating has no entry in the mapping; in that case
                        ' OCURatingStressABS keeps whatever it held.
                        If Not .RatingStress Is Nothing Then
                            Dim ocuRatingValueNumeric As Double
                            ' The rating is lowercased before lookup, so a mixed-case rating in
                            ' the XML finds the same entry as its lowercase form.
                            If (MappingRatingsToOneYearPds.TryGetValue(.RatingStress.v.ToLower, ocuRatingValueNumeric)) Then
                                tmpCoord = coords_("OCURatingStressABS")
                                ' The cell receives the mapped number, not the rating text.
                                data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col) = ocuRatingValueNumeric
                            End If
                        ElseIf Not .PDStress Is Nothing Then
                            tmpCoord = coords_("OCURatingStressABS")
                            ' Without a rating the PD value goes straight into the same cell, so
                            ' that cell holds a number on either path.
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col) = .PDStress.v
                        End If

                        ' Each remaining ICS field is copied only when present; an absent field
                        ' leaves its cell unchanged.
                        If Not .RRStress Is Nothing Then
                            tmpCoord = coords_("OCURRStressABS")
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col) = .RRStress.v
                        End If

                        If Not .CorrelStress Is Nothing Then
                            tmpCoord = coords_("OCUCorrelStressABS")
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col) = .CorrelStress.v
                        End If

                        If Not .MinNum Is Nothing Then
                            tmpCoord = coords_("OCUMinNumIssuersABS")
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col) = .MinNum.v
                        End If

                        If Not .IssSizeThreshold Is Nothing Then
                            tmpCoord = coords_("OCUIssSizeThresABS")
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col) = .IssSizeThreshold.v
                        End If

                        If Not .SelectBasis Is Nothing Then
                            tmpCoord = coords_("OCUSelectionBasisABS")
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col) = .SelectBasis.v
                        End If

                        If Not .AggNtlThreshold Is Nothing Then
                            tmpCoord = coords_("OCUAggNtlThresholdABS")
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col) = .AggNtlThreshold.v
                        Else ' default to a numeric value because excel will sometimes write a 0 here instead of a null string, and the macro thinks the field not empty.
                            tmpCoord = coords_("OCUAggNtlThresholdABS")
                            ' Writing 0.0 keeps the cell numeric even when the XML gives no
                            ' threshold.
                            data(tmpCoord.TopLeft.Row, tmpCoord.TopLeft.Col) = 0.0
                        End If
                    End With

                End If
                ' else we're done, because the ICS options aren't populated in Excel.
                Refresh(data)
            End Sub ' read

            ''' <summary>
            ''' Rebuilds each ABS correlation table and the ABS ICS block in xmlInput from the
            ''' cached cells, replacing the arrays already there. Only the two base entries, regions
            ''' and countries reuse existing CEL objects, so fields this sheet does not show survive
            ''' for those entries only.
            ''' </summary>
            Public Overrides Sub WriteToXML(ByRef xmlInput As pvXML.IOData)
                Dim i, j As Integer
                Dim intInputValue As Integer = 0
                Dim strInputString As String = ""
                Dim decInputValue As String = 0.0
                Dim countryConst As Integer
                Dim coordinates As CoordinatePair

                ' correlations
                If (xmlInput.Correl Is Nothing) Then
                    ' Creates the correlation container on first write so the table assignments
                    ' below have somewhere to go.
                    xmlInput.Correl = New pvXML.IODataCorrel
                End If

                Dim coord As String = "GlobalBaseABSStart"
                coordinates = coords_.Item(coord)
                Dim globalBaseABS(1) As pvXML.CEL
                globalBaseABS(0) = New CEL
                ' GetObjectStr reports whether column 0 held a name. With no name, the default new
                ' CEL is stored with neither name nor value.
                If (GetObjectStr(coord, strInputString, 0, 0) = True) Then
                    If Not xmlInput.Correl.CTblGlobBase Is Nothing Then
                        ' Reusing the existing first CEL keeps any fields the sheet does not show;
                        ' only s and av are overwritten.
                        globalBaseABS(0) = xmlInput.Correl.CTblGlobBase(0)
                    End If
                    globalBaseABS(0).s = strInputString
                    ' Column 2 is the value column in the layout ReadFromXML writes.
                    GetObjectDec(coord, decInputValue, 0, 2)
                    globalBaseABS(0).av = CDec(decInputValue)
                End If
                ' The new array replaces the previous table whether or not a name was found.
                xmlInput.Correl.CTblGlobBase = globalBaseABS

                coord = "EmergingMarketBaseABSStart"
                coordinates = coords_.Item(coord)
                Dim emBaseABS(1) As pvXML.CEL
                emBaseABS(0) = New CEL
                If (GetObjectStr(coord, strInputString, 0, 0) = True) Then
                    If Not xmlInput.Correl.CTblEMBase Is Nothing Then
                        emBaseABS(0) = xmlInput.Correl.CTblEMBase(0)
                    End If
                    emBaseABS(0).s = strInputString
                    GetObjectDec(coord, decInputValue, 0, 2)
                    emBaseABS(0).av = CDec(decInputValue)
                End If
                xmlInput.Correl.CTblEMBase = emBaseABS

                coord = "RegionABSStart"
                coordinates = coords_.Item(coord)
                ' Row count of the block from its corners, e.g. TopLeft.Row 10 and BottomRight.Row
                ' 14 give 5 slots; countryConst holds this count for every table below.
                countryConst = coordinates.BottomRight.Row - coordinates.TopLeft.Row + 1
                Dim regionsDictionaryABS As New Dictionary(Of String, CEL)
                If Not xmlInput.Correl.CTblRegion Is Nothing Then
                    For Each region As CEL In xmlInput.Correl.CTblRegion
                        ' Indexes existing regions by name so a matching sheet row reuses that
                        ' CEL; Dictionary.Add raises ArgumentException if the XML holds the same
                        ' name twice.
                        regionsDictionaryABS.Add(region.s, region)
                    Next
                End If
                ' One slot per sheet row. A row with an empty name leaves Nothing in its slot, so
                ' order and gaps follow the sheet, not the XML.
                Dim regionABS(countryConst - 1) As pvXML.CEL
                For i = 0 To (countryConst - 1)
                    If (GetObjectStr(coord, strInputString, i, 0) = True) Then
                        regionABS(i) = New CEL
                        ' for efficiency
                        If Not regionsDictionaryABS.TryGetValue(strInputString, regionABS(i)) Then
                            regionABS(i) = New CEL
                            regionABS(i).s = strInputString
                        End If
                        GetObjectDec(coord, decInputValue, i, 2)
                        ' av is refreshed from column 2 for reused and new regions alike.
                        regionABS(i).av = CDec(decInputValue)
                    End If
                Next i
                xmlInput.Correl.CTblRegion = regionABS

                coord = "CountryABSStart"
                coordinates = coords_.Item(coord)
                countryConst = coordinates.BottomRight.Row - coordinates.TopLeft.Row + 1
                ' for efficiency
                Dim countriesDictionaryABS = New Dictionary(Of String, CEL)
                If Not xmlInput.Correl.CTblCountry Is Nothing Then
                    For Each country As CEL In xmlInput.Correl.CTblCountry
                        ' Same name index as for regions, with the same failure on duplicate
                        ' names.
                        countriesDictionaryABS.Add(country.s, country)
                    Next
                End If

                Dim countryABS(countryConst - 1) As pvXML.CEL
                For i = 0 To (countryConst - 1)
                    If (GetObjectStr(coord, strInputString, i, 0) = True) Then
                        countryABS(i) = New CEL
                        ' for efficiency
                        If Not countriesDictionaryABS.TryGetValue(strInputString, countryABS(i)) Then
                            countryABS(i) = New CEL
                            countryABS(i).s = strInputString
                            GetObjectInt(coord, intInputValue, i, 2)
                            countryABS(i).m = intInputValue
                        End If
                        GetObjectDec(coord, decInputValue, i, 3)
                        countryABS(i).av = CDec(decInputValue)
                    End If
                Next i
                xmlInput.Correl.CTblCountry = countryABS

                coord = "ABSGlobSectorStart"
                coordinates = coords_.Item(coord)
                countryConst = coordinates.BottomRight.Row - coordinates.TopLeft.Row + 1
                ' The sector tables are rebuilt from scratch: every named row gets a new CEL, so
                ' only the fields set here reach the XML.
                Dim sectorABS(countryConst - 1) As pvXML.CEL
                For i = 0 To (countryConst - 1)
                    If (GetObjectStr(coord, strInputString, i, 0) = True) Then
                        sectorABS(i) = New CEL
                        sectorABS(i).s = strInputString
                        GetObjectDec(coord, decInputValue, i, 2)
                        sectorABS(i).av = CDec(decInputValue)
                    End If
                Next i
                xmlInput.Correl.CTblABSSector = sectorABS

                coord = "ABSGlobSubSectorStart"
                coordinates = coords_.Item(coord)
                countryConst = coordinates.BottomRight.Row - coordinates.TopLeft.Row + 1
                Dim subSectorABS(countryConst - 1) As pvXML.CEL
                For i = 0 To (countryConst - 1)
                    If (GetObjectStr(coord, strInputString, i, 0) = True) Then
                        subSectorABS(i) = New CEL
                        subSectorABS(i).s = strInputString
                        ' Global sub-sectors read m from column 2 and av from column 3, matching
                        ' ReadFromXML.
                        GetObjectInt(coord, intInputValue, i, 2)
                        subSectorABS(i).m = intInputValue
                        GetObjectDec(coord, decInputValue, i, 3)
                        subSectorABS(i).av = CDec(decInputValue)
                    End If
                Next i
                xmlInput.Correl.CTblABSSubSector = subSectorABS

                coord = "ABSLocSectorStart"
                coordinates = coords_.Item(coord)
                countryConst = coordinates.BottomRight.Row - coordinates.TopLeft.Row + 1
                ' Local sectors, local sub-sectors and vintages use the plain layout with av in
                ' column 2.
                Dim localSectorABS(countryConst - 1) As pvXML.CEL
                For i = 0 To (countryConst - 1)
                    If (GetObjectStr(coord, strInputString, i, 0) = True) Then
                        localSectorABS(i) = New CEL
                        localSectorABS(i).s = strInputString
                        GetObjectDec(coord, decInputValue, i, 2)
                        localSectorABS(i).av = CDec(decInputValue)
                    End If
                Next i
                xmlInput.Correl.CTblABSLocalSector = localSectorABS

                coord = "ABSLocSubSectorStart"
                coordinates = coords_.Item(coord)
                countryConst = coordinates.BottomRight.Row - coordinates.TopLeft.Row + 1
                Dim localSubSectorABS(countryConst - 1) As pvXML.CEL
                For i = 0 To (countryConst - 1)
                    If (GetObjectStr(coord, strInputString, i, 0) = True) Then
                        localSubSectorABS(i) = New CEL
                        localSubSectorABS(i).s = strInputString
                        GetObjectDec(coord, decInputValue, i, 2)
                        localSubSectorABS(i).av = CDec(decInputValue)
                    End If
                Next i
                xmlInput.Correl.CTblABSLocalSubSector = localSubSectorABS

                coord = "ABSLocSubSectorVintStart"
                coordinates = coords_.Item(coord)
                countryConst = coordinates.BottomRight.Row - coordinates.TopLeft.Row + 1
                Dim localSubSectorVintABS(countryConst - 1) As pvXML.CEL
                For i = 0 To (countryConst - 1)
                    If (GetObjectStr(coord, strInputString, i, 0) = True) Then
                        localSubSectorVintABS(i) = New CEL
                        localSubSectorVintABS(i).s = strInputString
                        GetObjectDec(coord, decInputValue, i, 2)
                        localSubSectorVintABS(i).av = CDec(decInputValue)
                    End If
                Next i
                xmlInput.Correl.CTblABSLocalSubSectorVintage = localSubSectorVintABS

                ' ABS ICS 
                ' moved this back to the ABS Tab because we no longer need the Static Data percentages to populate it.
                intInputValue = 0
                strInputString = ""
                decInputValue = 0.0

                ' A new TyICS replaces any existing AbsICSPara, so an ICS field whose cell cannot
                ' be read drops out of the XML instead of keeping its old value.
                Dim AbsICSParaPcm As New pvXML.TyICS
                With AbsICSParaPcm
                    ' The rating-stress cell is always written back as PDStress. Because
                    ' ReadFromXML stores the mapped number for a RatingStress, a rating given in
                    ' the XML comes back out as its numeric PD.
                    If (GetObjectStr("OCURatingStressABS", decInputValue, 0, 0) = True) Then
                        ' we might want to write the NumericStress value instead
                        .PDStress = New pvXML.TyDec
                        .PDStress.v = CDec(decInputValue)
                    End If
                    ' The <> False test passes exactly when the reader returns True.
                    If (GetObjectInt("OCUMinNumIssuersABS", intInputValue, 0, 0) <> False) Then
                        .MinNum = New pvXML.TyInt
                        .MinNum.v = intInputValue
                    End If
                    If (GetObjectDec("OCURRStressABS", decInputValue, 0, 0) = True) Then
                        .RRStress = New pvXML.TyDec
                        .RRStress.v = CDec(decInputValue)
                    End If
                    If (GetObjectDec("OCUCorrelStressABS", decInputValue, 0, 0) = True) Then
                        .CorrelStress = New pvXML.TyDec
                        .CorrelStress.v = CDec(decInputValue)
                    End If
                    If (GetObjectDec("OCUIssSizeThresABS", decInputValue, 0, 0) = True) Then
                        .IssSizeThreshold = New pvXML.TyDec
                        .IssSizeThreshold.v = CDec(decInputValue)
                    End If
                    ' Selection basis is the one ICS field read as text; the drop-down built in
                    ' ValidateDropDownMenus governs its allowed values.
                    If (GetObjectStr("OCUSelectionBasisABS", strInputString, 0, 0) = True) Then
                        .SelectBasis = New pvXML.TyStr
                        .SelectBasis.v = strInputString
                    End If
                    If (GetObjectDec("OCUAggNtlThresholdABS", decInputValue, 0, 0) = True) Then
                        .AggNtlThreshold = New pvXML.TyDec
                        .AggNtlThreshold.v = CDec(decInputValue)
                    End If
                End With
                ' Creates the ICS container only when missing, so other parts of an existing
                ' ParaICS stay as they were.
                If (xmlInput.ParaICS Is Nothing) Then
                    Dim ParaICS As New pvXML.IODataParaICS
                    xmlInput.ParaICS = ParaICS
                End If
                xmlInput.ParaICS.AbsICSPara = AbsICSParaPcm
            End Sub ' write


            ''' <summary>
            ''' Collects bad cells from the correlation checks and the OCU group check into one
            ''' report for this sheet. The drop-down step rebuilds data validation on the sheet but
            ''' adds nothing to the list. A wrapper the base class rejected gets the base report
            ''' instead.
            ''' </summary>
            Public Overrides Function Validate() As ValidationErrorReport
                Dim ret As ValidationErrorReport
                If Me.IsValidWrapper Then
                    Dim badCoords As New Collection

                    ' Indexing this dictionary below raises KeyNotFoundException if a named block
                    ' is absent from the map.
                    Dim blocks As System.Collections.Generic.Dictionary(Of String, CoordinatePair) = InnerBlocksPresentHelper(coords_)

                    ' check blocks of correlations for valid limits
                    ' CORRELATIONS
                    ValidateCorrelationsHelper(block_.AllData, blocks("GlobalBaseABSStart"), badCoords, 2)
                    ' The last argument is the value column inside each block: 2 for most tables,
                    ' 3 for countries and global sub-sectors, where m occupies column 2.
                    ValidateCorrelationsHelper(block_.AllData, blocks("EmergingMarketBaseABSStart"), badCoords, 2)
                    ValidateCorrelationsHelper(block_.AllData, blocks("RegionABSStart"), badCoords, 2)
                    ValidateCorrelationsHelper(block_.AllData, blocks("CountryABSStart"), badCoords, 3)
                    ValidateCorrelationsHelper(block_.AllData, blocks("ABSGlobSectorStart"), badCoords, 2)
                    ValidateCorrelationsHelper(block_.AllData, blocks("ABSGlobSubSectorStart"), badCoords, 3)
                    ValidateCorrelationsHelper(block_.AllData, blocks("ABSLocSectorStart"), badCoords, 2)
                    ValidateCorrelationsHelper(block_.AllData, blocks("ABSLocSubSectorStart"), badCoords, 2)
                    ValidateCorrelationsHelper(block_.AllData, blocks("ABSLocSubSectorVintStart"), badCoords, 2)
                    ' OCU cells are checked after the correlations and add to the same collection.
                    ValidateOCUFields(badCoords)

                    ' ICS sheet, Group 1, VI 
                    ValidateDropDownMenus()

                    ' finally, put it all together in a report:
                    ret = New ValidationErrorReport()
                    ' Sheet name and first-cell name identify where the reported coordinates
                    ' belong.
                    ret.SheetName = coords_.SheetName
                    ret.FirstCellName = coords_.FirstCellName

                    ' stuff any added coordinates into the report (converting them to excel indexas we do)
                    ret.BadCells = New List(Of XlCoordinate)(GetCoordsRelativeToCellA1(coords_.FirstCell, badCoords))

                Else
                    ' Fallback for a wrapper the base class did not accept.
                    ret = MyBase.Validate()
                End If
                Return ret
            End Function

            ''' <summary>
            ''' Restores the snapshot taken at the end of Initialise, so it depends on Initialise
            ''' having run on a valid sheet; Publish then writes it out and ClearColours removes any
            ''' highlighting.
            ''' </summary>
            Public Overrides Sub Reset()
                If IsValidWrapper Then
                    Me.Refresh(originalData_) ' might be more sensible to throw an alert and do a full reload
                    Me.Publish()
                    ' maintain styling
                    Me.ClearColours()
                End If
            End Sub

            ''' <summary>
            ''' Empties the cached block first so Publish writes blanks over the whole area; colours
            ''' are then reset and the input cells unlocked.
            ''' </summary>
            Public Overrides Sub Clear()
                ' wipe the sheet, copy all the .Data to it
                If IsValidWrapper Then
                    block_.ClearAllData()
                    Me.Publish()
                    Me.ClearColours()
                End If
            End Sub

            ''' <summary>
            ''' Compares the block with static data only when the wrapper is valid and has at least
            ''' one inner block; otherwise the base Validate report is returned.
            ''' </summary>
            Public Overrides Function ValidateOutput() As ValidationErrorReport
                Dim ret As ValidationErrorReport
                If IsValidWrapper AndAlso block_.NumberInnerBlocks > 0 Then

                    Dim badCoords As New Collection

                    ' Validation test #1:
                    ' the XML read from the file is valid against the static data XML.
                    ' So long as it is, we can always use the Key from the XML in order to get data from the model (even if XML and Sheet components don't match, we can always SET the values).
                    Dim ret1 As ValidationErrorReport = New ValidationErrorReport
                    ' Appends bad cells to badCoords and also records ABS failures in the shared
                    ' ValidationData instance.
                    ValidateAgainstStaticData(block_.AllData, badCoords)
                    ret1.SheetName = coords_.SheetName
                    ret1.FirstCellName = coords_.FirstCellName
                    ret1.BadCells = New List(Of XlCoordinate)(GetCoordsRelativeToCellA1(coords_.FirstCell, badCoords))
                    ret = ret1
                Else
                    ret = MyBase.Validate()
                End If
                Return ret
            End Function

            Public Overrides Sub Zero()
            End Sub ' zero

            ''' <summary>
            ''' Builds one Union of all input areas and single OCU cells, then clears fill and
            ''' unlocks them in a single step; the sheet is unprotected for the change and protected
            ''' again afterwards.
            ''' </summary>
            Public Overrides Sub ClearColours()
                Dim xlRng1, xlRng2 As Excel.Range

                If (IsValidWrapper) Then
                    ' Protection is lifted first because Interior and Locked cannot be changed on
                    ' a protected sheet.
                    ProtectSheet(topLeft_.Worksheet, "narses_sheets", False)

                    With coords_
                        xlRng1 = Nothing
                        xlRng2 = Nothing
                        Try


                            ' get range Objects for the start cell of every block we want to unlock/reset
                            ' make a union containing all the start cells
                            ' for each block, compute the correct range based on the block dimensions taken from the RAW (not the cache, not the XML)
                            ' union the range with the total

                            ' then reset colours and unlock cells as necessary.

                            ResizeRange(.Item("GlobalBaseABSStart"), 2, xlRng1)
                            ' Each table gets the same width argument as its value column in
                            ' Validate: 2, or 3 for countries and global sub-sectors.
                            ResizeRange(.Item("EmergingMarketBaseABSStart"), 2, xlRng2)
                            ' Application.Union needs two real ranges, so the first two tables
                            ' seed xlRng1 before each later range is joined to it one at a time.
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, xlRng2)

                            ResizeRange(.Item("RegionABSStart"), 2, xlRng2)
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, xlRng2)

                            ResizeRange(.Item("CountryABSStart"), 3, xlRng2)
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, xlRng2)

                            ResizeRange(.Item("ABSGlobSectorStart"), 2, xlRng2)
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, xlRng2)

                            ResizeRange(.Item("ABSGlobSubSectorStart"), 3, xlRng2)
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, xlRng2)

                            ResizeRange(.Item("ABSLocSectorStart"), 2, xlRng2)
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, xlRng2)

                            ResizeRange(.Item("ABSLocSubSectorStart"), 2, xlRng2)
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, xlRng2)

                            ResizeRange(.Item("ABSLocSubSectorVintStart"), 2, xlRng2)
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, xlRng2)

                            ' now add single cells
                            Dim fcAsXlCoord As XlCoordinate

                            ' Single OCU cells are found by offsetting topLeft_ by the cell's
                            ' BottomRight coordinate, e.g. (4, 6) means four rows down and six
                            ' columns right of topLeft_.
                            fcAsXlCoord = .Item("OCUCorrelStressABS").BottomRight
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, topLeft_.Range.Offset(fcAsXlCoord.Row, fcAsXlCoord.Col))

                            fcAsXlCoord = .Item("OCURatingStressABS").BottomRight
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, topLeft_.Range.Offset(fcAsXlCoord.Row, fcAsXlCoord.Col))

                            fcAsXlCoord = .Item("OCURRStressABS").BottomRight
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, topLeft_.Range.Offset(fcAsXlCoord.Row, fcAsXlCoord.Col))

                            fcAsXlCoord = .Item("OCUMinNumIssuersABS").BottomRight
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, topLeft_.Range.Offset(fcAsXlCoord.Row, fcAsXlCoord.Col))

                            fcAsXlCoord = .Item("OCUIssSizeThresABS").BottomRight
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, topLeft_.Range.Offset(fcAsXlCoord.Row, fcAsXlCoord.Col))

                            fcAsXlCoord = .Item("OCUSelectionBasisABS").BottomRight
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, topLeft_.Range.Offset(fcAsXlCoord.Row, fcAsXlCoord.Col))

                            fcAsXlCoord = .Item("OCUAggNtlThresholdABS").BottomRight
                            xlRng1 = topLeft_.Workbook.Application.Union(xlRng1, topLeft_.Range.Offset(fcAsXlCoord.Row, fcAsXlCoord.Col))

                            With xlRng1
                                ' Clearing the colour index removes validation highlighting from
                                ' every cell in the union at once.
                                .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
                                ' Unlocked cells stay editable once the sheet is protected again.
                                .Locked = False
                            End With
                        Finally
                            ' The two range variables are released in Finally, so they are freed
                            ' whether or not a range call fails.
                            ReleaseAnyComObject(xlRng2)
                            ReleaseAnyComObject(xlRng1)
                        End Try
                    End With
                    ProtectSheet(topLeft_.Worksheet, "narses_sheets", True)
                End If
            End Sub

            ' adds badly formatted cells to the collection of bad coordinates
            Private Sub ValidateAgainstStaticData(ByRef _data(,) As Object, ByRef _badCoords As Collection)
                ' read static data
                Dim staticData As New pvXML.IOData
                ' The static data file is read from a staticdata\XML folder one level above
                ' rootXlFolder.
                Dim rootXlFolder As String = globalData.rootXlFolder
                Dim staticDataLocation As String = CombinePaths(New String() {rootXlFolder, "..", "staticdata\XML", "StaticData.xml"})
                ' Deserialises the whole static IOData each time this validation runs.
                pvXML.xmlUtils.UnserialiseMe(staticData, staticDataLocation)
                Dim i As Integer
                Dim blocks As System.Collections.Generic.Dictionary(Of String, CoordinatePair)
                ' Map of the named blocks present in the cached data, used to locate each table.
                blocks = InnerBlocksPresentHelper(coords_)

                ' OCU/ICS values & limits. hmm.
                ' most of these are values from static data & radio buttons rather than correlation pct validations
                ' let's call this the first step, and see what can be done about it.
                CheckOCUFieldsEqualStaticXML(_badCoords, staticData)

                ' correlations. get a count of errors that already exist
                ' ABS validation overrides this, because of bonds .. :( .. so check those again.
                ' CORRELATIOnS
                globalData.ValidationData.Instance.ClearAbsParameterBadCoords()
                ' i is the bad-cell count before the correlation checks; each ErrorReportHelper
                ' call receives this same count together with the block name, sheet name,
                ' first-cell name and the ABS recording callback.
                i = _badCoords.Count

                ' Global and emerging-market base are both checked against their static single-row
                ' tables and reported together under the global block name.
                CheckStaticCorrelationsHelper(block_.AllData, blocks("GlobalBaseABSStart"), _badCoords, 2, staticData.Correl.CTblGlobBase, 0)
                CheckStaticCorrelationsHelper(block_.AllData, blocks("EmergingMarketBaseABSStart"), _badCoords, 2, staticData.Correl.CTblEMBase, 0)
                ErrorReportHelper(_badCoords, i, "GlobalBaseABSStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddAbsParameterBadCoords)

                CheckStaticCorrelationsHelper(block_.AllData, blocks("RegionABSStart"), _badCoords, 2, staticData.Correl.CTblRegion, 0)
                ErrorReportHelper(_badCoords, i, "RegionABSStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddAbsParameterBadCoords)

                CheckStaticCorrelationsHelper(block_.AllData, blocks("ABSGlobSectorStart"), _badCoords, 2, staticData.Correl.CTblABSSector, 0)
                ErrorReportHelper(_badCoords, i, "ABSGlobSectorStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddAbsParameterBadCoords)

                ' Global sub-sectors and countries compare their value at column 3; the other
                ' tables compare at column 2.
                CheckStaticCorrelationsHelper(block_.AllData, blocks("ABSGlobSubSectorStart"), _badCoords, 3, staticData.Correl.CTblABSSubSector, 0)
                ErrorReportHelper(_badCoords, i, "ABSGlobSubSectorStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddAbsParameterBadCoords)

                CheckStaticCorrelationsHelper(block_.AllData, blocks("CountryABSStart"), _badCoords, 3, staticData.Correl.CTblCountry, 0)
                ErrorReportHelper(_badCoords, i, "CountryABSStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddAbsParameterBadCoords)

                CheckStaticCorrelationsHelper(block_.AllData, blocks("ABSLocSectorStart"), _badCoords, 2, staticData.Correl.CTblABSLocalSector, 0)
                ErrorReportHelper(_badCoords, i, "ABSLocSectorStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddAbsParameterBadCoords)

                CheckStaticCorrelationsHelper(block_.AllData, blocks("ABSLocSubSectorStart"), _badCoords, 2, staticData.Correl.CTblABSLocalSubSector, 0)
                ErrorReportHelper(_badCoords, i, "ABSLocSubSectorStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddAbsParameterBadCoords)

                CheckStaticCorrelationsHelper(block_.AllData, blocks("ABSLocSubSectorVintStart"), _badCoords, 2, staticData.Correl.CTblABSLocalSubSectorVintage, 0)
                ErrorReportHelper(_badCoords, i, "ABSLocSubSectorVintStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddAbsParameterBadCoords)
            End Sub

            ''' <summary>
            ''' Rebuilds the OCU selection-basis drop-down: the allowed values, capitalised, are
            ''' written as a one-row list to the right of the block, and the selection cell's
            ''' validation list points at that range.
            ''' </summary>
            Private Sub ValidateDropDownMenus()
                Dim allowedOCUSelectionBasis As List(Of String)

                Dim XlThis As CoordinatePair
                Dim cnt, col As Integer
                Dim mySheet As Excel.Worksheet
                Dim allBlocks As Dictionary(Of String, CoordinatePair)

                'The Narses code seems to only validate once the cached sheet data,
                'once the cached formulas have been written, in the defaults() function.

                ' Group 1, VI :
                mySheet = topLeft_.Worksheet
                ' Protection is lifted because writing the helper list and changing validation
                ' modify the sheet.
                ProtectSheet(mySheet, "narses_sheets", False)

                globalData.ValidationData.Instance.GetOCURatingList()
                ' Allowed selection-basis values come from the shared ValidationData instance, not
                ' from this sheet.
                allowedOCUSelectionBasis = globalData.ValidationData.Instance.GetOCUSelectionBasisList()

                ' fetch the info I need from coords_
                allBlocks = InnerBlocksPresentHelper(coords_, 0)
                XlThis = New CoordinatePair(Nothing, Nothing)
                cnt = 0
                ' The helper list goes in row cnt + 1, which is 1, starting five columns past the
                ' block's last column; e.g. LastCell.Col 12 gives column 17, and three allowed
                ' values give an end coordinate at column 20.
                col = coords_.LastCell.Col + 5

                ' If the selection-basis block is absent no list is built, but the sheet is still
                ' protected again below.
                If (allBlocks.TryGetValue("OCUSelectionBasisABS", XlThis)) Then
                    With XlThis.TopLeft
                        ' create a dropdown list of the cells provided,
                        ' of the string module-level defaults,
                        ' and with a range width equal to those defaults
                        ResetValidationListWithRangeFormula(topLeft_.Range.Offset(.Row, .Col),
                                                             "OcuAbsSelectionBasisList",
                                                             False, topLeft_.Range.Offset(cnt + 1, col), topLeft_.Workbook, topLeft_.Worksheet,
                                                             allowedOCUSelectionBasis.ConvertAll(AddressOf Capitalise),
                                                            New XlCoordinate(cnt + 1, col),
                                                            New XlCoordinate(cnt + 1, col + allowedOCUSelectionBasis.Count),
                                                            True)
                    End With
                End If
                ProtectSheet(topLeft_.Worksheet, "narses_sheets", True)
            End Sub

            ''' <summary>
            ''' Checks the ABS OCU cells.
            ''' </summary>
            Private Sub ValidateOCUFields(ByRef _badCoords As Collection)
                ' Delegates to the shared OCU validator with the ABS group name and the current
                ' block map.
                ValidateOCUGroup(block_.AllData, InnerBlocksPresentHelper(coords_), "ABS", _badCoords)
            End Sub

            ''' <summary>
            ''' Marks the ABS OCU cells that differ from the static ABS parameters.
            ''' </summary>
            Private Sub CheckOCUFieldsEqualStaticXML(ByRef _badCoords As Collection, ByRef _staticData As pvXML.IOData)
                ' A static file without ParaICS skips only the OCU comparison; the correlation
                ' checks in the caller still run.
                If _staticData.ParaICS Is Nothing Then Exit Sub
                ' Compares the ABS OCU cells with the static AbsICSPara values and adds any
                ' mismatches to _badCoords.
                CheckOCUGroupEqualStatic(block_.AllData, InnerBlocksPresentHelper(coords_), "ABS", _staticData.ParaICS.AbsICSPara, _badCoords)
            End Sub

        End Class


    End Module

End Namespace
