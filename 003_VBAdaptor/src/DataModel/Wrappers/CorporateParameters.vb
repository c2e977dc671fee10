' Moves corporate correlation tables and OCU stress parameters between an XML input object and a
' fixed block on an Excel worksheet, and checks the values in that block. Initialise lays out the
' block's coordinates and clears the block. It then fills a cache array from XML in ReadFromXML,
' publishes it, and snapshots the block so that Reset can restore it later. WriteToXML goes the
' other way, rebuilding the XML correlation tables and the Corp and Corp SME OCU parameter sets
' from sheet cells. Validate, ValidateOutput and ClearColours all work over the same named inner
' blocks in coords_, using matching value columns for each table. ClearColours and the drop-down
' refresh unprotect the sheet around their changes and protect it again afterwards.
Imports VBAdaptor.globalData
Imports pvUtilities
Imports PT = VBAdaptor.PcmTypes
Imports Excel = Microsoft.Office.Interop.Excel

Namespace DataModel.Wrappers

    Public Module CorporateParameters

        ''' <summary>
        ''' Factory that hands this block's wrapper back typed as WrapperBase. The object returned
        ''' still needs Initialise, because coords_ is assigned there and not in the constructor.
        ''' </summary>
        Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase

            ' The workbook is passed straight to the constructor; no sheet access happens until
            ' Initialise.
            Return New pvWrapperParametersCorp(_wkbk)

        End Function

        ''' <summary>
        ''' Wrapper for the corporate correlation block. coords_ maps inner-block names such as
        ''' RegionCorpStart to coordinate pairs that are offsets from topLeft_. block_ holds the
        ''' block's cell values, and originalData_ keeps the snapshot taken at the end of Initialise
        ''' for Reset.
        ''' </summary>
        Public Class pvWrapperParametersCorp

            Inherits ExcelWrapperBase

            ''' <summary>
            ''' Converter around LCase, in the form List.ConvertAll expects, for lower-casing a list
            ''' of names.
            ''' </summary>
            Protected ReadOnly makeLowerCase As New Converter(Of String, String)(AddressOf LCase)

            ''' <summary>
            ''' Only records the anchor and block names; the layout, data and snapshot are all set
            ''' up later by Initialise.
            ''' </summary>
            Public Sub New(ByRef _wkbk As Excel.Workbook)

                ' The base class receives CorporateCorrelationStart as the anchor name, while
                ' blockName_ is set to a different name on the next line.
                MyBase.New(_wkbk, "CorporateCorrelationStart")

                blockName_ = "CorporateCorrelationTop"

            End Sub

            ''' <summary>
            ''' The call order matters. coords_ must exist before Refresh and before ReadFromXML,
            ''' which indexes coords_ by name. Clear runs before loading so that old rows are not
            ''' mixed with the new ones. Publish runs before the snapshot so that originalData_
            ''' matches what the sheet shows.
            ''' </summary>
            Public Overrides Sub Initialise(ByRef xmlInput As pvXML.IOData)

                ' Built from topLeft_, so every coordinate held in coords_ is a row and column
                ' offset from that cell.
                coords_ = New Locations.LocationsParametersCorp(topLeft_)

                ' Refresh runs before the validity check so that IsValidWrapper reflects the
                ' current sheet contents.
                Refresh()

                ' When the wrapper is not valid, nothing is cleared, loaded or cached, and
                ' originalData_ stays unset.
                If IsValidWrapper Then

                    ' Clear the current block (inc. OCU module)
                    Clear()

                    ' Load data from XML
                    ReadFromXML(xmlInput)

                    ' Push data to sheet
                    Publish()

                    ' Cache sheet data for when reset
                    ReDim originalData_(block_.AllData.GetLength(0) - 1, block_.AllData.GetLength(1) - 1)
                    ' Array.Copy treats both two-dimensional arrays as flat in row-major order.
                    ' Since originalData_ was just ReDim'd to the same bounds, Length copies every
                    ' cell into the same position. Example: a 40 by 6 block copies 240 values, and
                    ' cell (3, 2) lands at (3, 2).
                    Array.Copy(block_.AllData, originalData_, block_.AllData.Length)

                End If

            End Sub

            ''' <summary>
            ''' Builds the whole block in cacheArray and hands it to Refresh once at the end. The
            ''' correlation tables are loaded only in the all-tables-present case below. The OCU
            ''' parameters are loaded whenever ParaICS exists, independently of the correlation
            ''' tables.
            ''' </summary>
            Public Overrides Sub ReadFromXML(ByRef xmlInput As pvXML.IOData)

                Dim currentCoords As PT.CoordinatePair

                ' Cache indices are the row and column offsets read from coords_, so this array
                ' has to cover every inner block addressed below.
                Dim cacheArray(,) As Object = RefreshCacheHelper(coords_, topLeft_)

                ' n is reset before each table and serves both as the 0-based row offset and, plus
                ' one, as the float written in column 1.
                Dim n As Integer = 0

                ' Lookup tables from ValidationData: rating text to a one-year PD, and old sector,
                ' industry and country-industry names to current names. Keys are lower-cased and
                ' trimmed before every lookup below.
                Dim mappingRatingsToOneYearPds As Dictionary(Of String, Double) = _
                    globalData.ValidationData.Instance().GetMappingRatingsToOneYearPds

                Dim mappingOldCorpIndustryToNewIndustry As New Dictionary(Of String, String)
                mappingOldCorpIndustryToNewIndustry = _
                     globalData.ValidationData.Instance().GetMappingOldCorpIndustryToNewIndustry()

                Dim mappingOldCorpSectorToNewSector As New Dictionary(Of String, String)
                mappingOldCorpSectorToNewSector = _
                     globalData.ValidationData.Instance().GetMappingOldCorpSectorToNewSector()

                Dim mappingOldCorpCountryIndustryToNewCountryIndustry As New Dictionary(Of String, String)
                mappingOldCorpCountryIndustryToNewCountryIndustry = _
                     globalData.ValidationData.Instance().GetMappingOldCorpCountryIndustryToNewCountryIndustry()

                ' ------------------------------------------------------------
                ' Emulate old behaviour whereby loader checked existance of CorrelationRoot node before
                ' loading any data to sheet, to avoid clearing cells if input not present
                ' ------------------------------------------------------------

                Dim OldBehaviour As Boolean = False

                ' All four must be non-null: Correl and the sector, industry and local-industry
                ' tables. If any of them is missing, none of the correlation tables are loaded,
                ' including global, emerging market, region and country. Those cells then keep
                ' whatever cacheArray already held.
                If (Not xmlInput.Correl Is Nothing AndAlso _
                             Not xmlInput.Correl.CTblCorpIndSector Is Nothing AndAlso _
                             Not xmlInput.Correl.CTblCorpIndustry Is Nothing AndAlso _
                             Not xmlInput.Correl.CTblCorpLocalIndustry Is Nothing) Then
                    OldBehaviour = True
                End If

                ' Everything inside this branch writes only to cacheArray; the OCU section after
                ' it runs whatever this condition was.
                If OldBehaviour Then

                    ' ------------------------------------------------------------
                    ' Load correlations into array
                    ' ------------------------------------------------------------

                    ' Clear current correlations (to avoid mis-representation)
                    Clear()

                    If Not xmlInput.Correl Is Nothing Then

                        ' ------------------------------------------------------------
                        ' Global base correlations
                        ' ------------------------------------------------------------

                        currentCoords = coords_("GlobalBaseCorpStart")

                        If Not xmlInput.Correl.CTblGlobBase Is Nothing Then

                            ' Base tables take only the first XML element. When the table is
                            ' non-null it must have at least one element, or indexing element 0
                            ' throws IndexOutOfRangeException.
                            cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col + 0) = xmlInput.Correl.CTblGlobBase(0).s
                            ' Each base table holds a single row, so its float is fixed at 1
                            ' instead of being counted.
                            cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col + 1) = 1
                            cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col + 2) = xmlInput.Correl.CTblGlobBase(0).cv
                            cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col + 3) = xmlInput.Correl.CTblGlobBase(0).sv

                        End If

                        ' ------------------------------------------------------------
                        ' Emerging market base correlations
                        ' ------------------------------------------------------------

                        currentCoords = coords_("EmergingMarketBaseCorpStart")

                        If Not xmlInput.Correl.CTblEMBase Is Nothing Then

                            ' Same single-row layout as the global base row: name, float 1, cv and
                            ' sv in the four columns starting at the inner block's top-left.
                            cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col + 0) = xmlInput.Correl.CTblEMBase(0).s
                            cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col + 1) = 1
                            cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col + 2) = xmlInput.Correl.CTblEMBase(0).cv
                            cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col + 3) = xmlInput.Correl.CTblEMBase(0).sv

                        End If

                        ' ------------------------------------------------------------
                        ' Region Correlations
                        ' ------------------------------------------------------------

                        ' Re-populate cache array. If there's no input currentCoords left blank
                        n = 0
                        ' Rows are written downward from the inner block's top-left, one per XML
                        ' element in input order. Example: three regions fill row offsets +0, +1
                        ' and +2 with floats 1, 2 and 3.
                        currentCoords = coords_("RegionCorpStart")
                        ' With no region table, the region cells keep their cached values rather
                        ' than being blanked here.
                        If Not xmlInput.Correl.CTblRegion Is Nothing Then
                            For Each XCorr In xmlInput.Correl.CTblRegion
                                ' Name
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 0) = XCorr.s
                                ' Float
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 1) = n + 1
                                ' Half on half correlation
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 2) = XCorr.cv
                                ' Half on Single Correlation
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 3) = XCorr.sv
                                n += 1
                            Next
                        End If

                        ' ------------------------------------------------------------
                        ' Country Correlations
                        ' ------------------------------------------------------------

                        ' Re-populate cache array. If there's no input currentCoords left blank
                        n = 0
                        ' Country rows are five columns wide. The extra m value sits in column 2,
                        ' which pushes cv and sv to columns 3 and 4. WriteToXML, Validate and
                        ' ClearColours use the same offsets.
                        currentCoords = coords_("CountryCorpStart")
                        If Not xmlInput.Correl.CTblCountry Is Nothing Then
                            For Each XCorr In xmlInput.Correl.CTblCountry
                                ' Name
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 0) = XCorr.s
                                ' Float
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 1) = n + 1
                                ' Global crossborder correlation
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 2) = XCorr.m
                                ' Half on half correlation
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 3) = XCorr.cv
                                ' Half on Single Correlation
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 4) = XCorr.sv
                                n += 1
                            Next
                        End If

                        ' ------------------------------------------------------------
                        ' Industry sector Correlations
                        ' ------------------------------------------------------------

                        ' Re-populate cache array. If there's no input currentCoords left blank
                        n = 0
                        currentCoords = coords_("IndustrySectorStart")
                        If Not xmlInput.Correl.CTblCorpIndSector Is Nothing Then
                            ' map old list of sectors to the new list
                            For Each XCorr In xmlInput.Correl.CTblCorpIndSector

                                ' The lookup key is lower-cased and trimmed, but on a miss the
                                ' original text is written unchanged, including its case and
                                ' surrounding spaces. Example: " Old Name " looks up "old name";
                                ' if that is not found, the cell gets " Old Name ".
                                Dim oldSector As String = XCorr.s.ToLower().Trim
                                Dim newSector As String = ""

                                ' TryGetValue sets newSector to Nothing on a miss, so the fallback
                                ' assignment on the next line is needed to avoid writing an empty
                                ' name.
                                If Not mappingOldCorpSectorToNewSector.TryGetValue(oldSector, newSector) Then
                                    newSector = XCorr.s
                                End If

                                ' Name (use capitalised version from Validation Data)
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 0) = newSector
                                ' Float
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 1) = n + 1
                                ' Half on half correlation
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 2) = XCorr.cv
                                ' Half on Single Correlation
                                cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 3) = XCorr.sv
                                ' Sectors are not de-duplicated, so two old sectors that map to
                                ' the same new name produce two rows.
                                n += 1
                            Next
                        End If

                        ' ------------------------------------------------------------
                        ' Industry Correlations
                        ' ------------------------------------------------------------

                        ' Re-populate cache array. If there's no input currentCoords left blank
                        n = 0
                        currentCoords = coords_("IndustryStart")
                        ' Tracks the mapped names already written, so that several old industries
                        ' mapping to one new industry produce a single row. Contains is a linear,
                        ' case-sensitive comparison.
                        Dim listOfNewIndustry = New List(Of String)
                        If Not xmlInput.Correl.CTblCorpIndustry Is Nothing Then
                            ' map old list of industries to the new list
                            For Each XCorr In xmlInput.Correl.CTblCorpIndustry

                                Dim oldIndustry As String = XCorr.s.ToLower().Trim()
                                Dim newIndustry As String = ""

                                ' A miss again leaves newIndustry as Nothing, which is replaced by
                                ' the raw XML name.
                                If Not mappingOldCorpIndustryToNewIndustry.TryGetValue(oldIndustry, newIndustry) Then
                                    newIndustry = XCorr.s
                                End If

                                ' Only the first element that maps to a name is kept, with its m,
                                ' cv and sv. Later duplicates are skipped without advancing n, so
                                ' the floats stay contiguous. Example: old A maps to X, B to X and
                                ' C to Y, which gives rows X (float 1) and Y (float 2); B's values
                                ' are dropped.
                                If Not listOfNewIndustry.Contains(newIndustry) Then

                                    Call listOfNewIndustry.Add(newIndustry)

                                    ' Name (use capitalised version from Validation Data)
                                    cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 0) = newIndustry
                                    ' Float
                                    cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 1) = n + 1
                                    ' global crossborder correlation
                                    cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 2) = XCorr.m
                                    ' Half on half correlation
                                    cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 3) = XCorr.cv
                                    ' Half on Single Correlation
                                    cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 4) = XCorr.sv
                                    ' n advances only inside the de-duplication check, so it
                                    ' counts written rows rather than XML elements.
                                    n += 1

                                End If

                            Next
                        End If

                        ' ------------------------------------------------------------
                        ' LocalIndustry Correlations
                        ' ------------------------------------------------------------

                        ' Re-populate cache array. If there's no input currentCoords left blank
                        n = 0
                        currentCoords = coords_("LocalIndustryStart")
                        ' Same first-wins de-duplication as the industry table, applied to mapped
                        ' country-industry names, with the four-column layout of the sector table.
                        Dim listOfNewIndustryCountry = New List(Of String)
                        If Not xmlInput.Correl.CTblCorpLocalIndustry Is Nothing Then
                            ' map old list of industries to the new list
                            For Each XCorr In xmlInput.Correl.CTblCorpLocalIndustry

                                Dim oldIndustryCountry As String = XCorr.s.ToLower().Trim
                                Dim newIndustryCountry As String = ""

                                ' Looked up in the country-industry map, which is separate from
                                ' the industry map used above.
                                If Not mappingOldCorpCountryIndustryToNewCountryIndustry.TryGetValue(oldIndustryCountry, newIndustryCountry) Then
                                    newIndustryCountry = XCorr.s
                                End If

                                If Not listOfNewIndustryCountry.Contains(newIndustryCountry) Then

                                    Call listOfNewIndustryCountry.Add(newIndustryCountry)

                                    ' Name
                                    cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 0) = newIndustryCountry
                                    ' Float
                                    cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 1) = n + 1
                                    ' Half on half correlation
                                    cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 2) = XCorr.cv
                                    ' Half on Single Correlation
                                    cacheArray(currentCoords.TopLeft.Row + n, currentCoords.TopLeft.Col + 3) = XCorr.sv
                                    ' As with industries, skipped duplicates leave no gap in the
                                    ' rows or the floats.
                                    n += 1

                                End If

                            Next
                        End If

                    End If

                End If ' end OldBehaviour

                ' ------------------------------------------------------------
                ' Load OCU params
                ' ------------------------------------------------------------

                If Not xmlInput.ParaICS Is Nothing Then

                    ' ------------------------------------------------------------
                    ' Corp
                    ' ------------------------------------------------------------

                    If Not xmlInput.ParaICS.CorpICSPara Is Nothing Then

                        ' Each OCU value goes into a single cell at its inner block's top-left.
                        ' Fields absent from the XML leave that cell as cacheArray had it, except
                        ' the aggregate notional threshold, which is forced to 0.0.
                        With xmlInput.ParaICS.CorpICSPara

                            ' Receives the PD from the rating lookup; it is scoped to this With
                            ' block, so the SME section declares its own.
                            Dim value As Double

                            ' Rating Stress
                            If Not .RatingStress Is Nothing Then

                                ' RatingStress takes priority over PDStress; the rating text is
                                ' lower-cased and converted to its one-year PD through the
                                ' mapping. If the rating is not in the mapping, nothing is
                                ' written, and PDStress is not consulted because the ElseIf only
                                ' runs when RatingStress is absent.
                                If mappingRatingsToOneYearPds.TryGetValue(.RatingStress.v.ToLower(), value) Then
                                    currentCoords = coords_("OCURatingStressCorp")
                                    cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = value
                                End If

                            ElseIf Not .PDStress Is Nothing Then

                                currentCoords = coords_("OCURatingStressCorp")
                                ' PDStress is written as given into the same cell that the rating
                                ' mapping uses, so the sheet holds a PD in either case.
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .PDStress.v

                            End If

                            ' Recovery
                            If Not .RRStress Is Nothing Then
                                ' The recovery, correlation, minimum-number, size-threshold and
                                ' selection-basis values are each copied as-is into their own
                                ' cell, with no conversion or range check here.
                                currentCoords = coords_("OCURRStressCorp")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .RRStress.v
                            End If

                            ' Correlation
                            If Not .CorrelStress Is Nothing Then
                                currentCoords = coords_("OCUCorrelStressCorp")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .CorrelStress.v
                            End If

                            ' Minimum Number of issuers
                            If Not .MinNum Is Nothing Then
                                currentCoords = coords_("OCUMinNumIssuersCorp")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .MinNum.v
                            End If

                            ' Issuer Size Threshold
                            If Not .IssSizeThreshold Is Nothing Then
                                currentCoords = coords_("OCUIssSizeThresCorp")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .IssSizeThreshold.v
                            End If

                            If Not .SelectBasis Is Nothing Then
                                currentCoords = coords_("OCUSelectionBasisCorp")
                                ' The selection basis is written as the raw XML text; the
                                ' drop-down refresh in Validate uses capitalised names, so the
                                ' stored text may differ in case from the list entries.
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .SelectBasis.v
                            End If

                            ' Aggregate ntls size threshold but only if it exists in the xmlInput
                            ' (not supported by EM model and optional for corporate model otherwise)
                            If Not .AggNtlThreshold Is Nothing Then
                                currentCoords = coords_("OCUAggNtlThresholdCorp")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .AggNtlThreshold.v
                            Else
                                ' A missing threshold is written as 0.0 rather than left alone, so
                                ' a load without this element overwrites any earlier value in the
                                ' cell.
                                currentCoords = coords_("OCUAggNtlThresholdCorp")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = 0.0
                            End If

                        End With

                    End If

                    ' ------------------------------------------------------------
                    ' Corp SME
                    ' ------------------------------------------------------------

                    If Not xmlInput.ParaICS.CorpSMEICSPara Is Nothing Then

                        ' Same rules as the Corp group, written into the cells whose names end in
                        ' SME.
                        With xmlInput.ParaICS.CorpSMEICSPara

                            Dim value As Double

                            ' Rating Stress
                            If Not .RatingStress Is Nothing Then

                                ' Uses the same ratings map as Corp; an unknown rating leaves the
                                ' SME PD cell unchanged and ignores PDStress.
                                If mappingRatingsToOneYearPds.TryGetValue(.RatingStress.v.ToLower(), value) Then
                                    currentCoords = coords_("OCURatingStressSME")
                                    cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = value
                                End If

                            ElseIf Not .PDStress Is Nothing Then

                                currentCoords = coords_("OCURatingStressSME")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .PDStress.v

                            End If

                            ' Recovery
                            If Not .RRStress Is Nothing Then
                                currentCoords = coords_("OCURRStressSME")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .RRStress.v
                            End If

                            ' Correlation
                            If Not .CorrelStress Is Nothing Then
                                currentCoords = coords_("OCUCorrelStressSME")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .CorrelStress.v
                            End If

                            ' Minimum Number of issuers
                            If Not .MinNum Is Nothing Then
                                currentCoords = coords_("OCUMinNumIssuersSME")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .MinNum.v
                            End If

                            ' Issuer Size Threshold
                            If Not .IssSizeThreshold Is Nothing Then
                                currentCoords = coords_("OCUIssSizeThresSME")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .IssSizeThreshold.v
                            End If

                            If Not .SelectBasis Is Nothing Then
                                currentCoords = coords_("OCUSelectionBasisSME")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .SelectBasis.v
                            End If

                            ' Aggregate ntls size threshold but only if it exists in the xmlInput
                            ' (not supported by EM model and optional for corporate model otherwise)
                            If Not .AggNtlThreshold Is Nothing Then
                                currentCoords = coords_("OCUAggNtlThresholdSME")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = .AggNtlThreshold.v
                            Else
                                ' As for Corp, an absent SME threshold is written as 0.0.
                                currentCoords = coords_("OCUAggNtlThresholdSME")
                                cacheArray(currentCoords.TopLeft.Row, currentCoords.TopLeft.Col) = 0.0
                            End If

                        End With

                    End If

                End If

                ' Loads the finished cache into block_. Initialise calls Publish after this method
                ' returns so that the values reach the sheet.
                Me.Refresh(cacheArray)

            End Sub

            ''' <summary>
            ''' Rebuilds the Correl tables and both OCU sets from the sheet block, replacing each
            ''' table array outright. Region and country rows reuse any XML element with the same
            ''' name to keep its other attributes. Sector, industry and local-industry rows are
            ''' always new elements. Despite the parameter name, this method runs in the output
            ''' direction.
            ''' </summary>
            Public Overrides Sub WriteToXML(ByRef xmlInput As pvXML.IOData)

                Dim iVal As Integer = 0
                Dim sVal As String = ""
                Dim dVal As Decimal = 0
                Dim dVal2 As Decimal = 0
                Dim dVal3 As Decimal = 0

                ' Correl is created when absent so that the table assignments below have a parent
                ' object.
                If xmlInput.Correl Is Nothing Then
                    xmlInput.Correl = New pvXML.IODataCorrel
                End If

                ' ------------------------------------------------------------
                ' Global base correlations
                ' ------------------------------------------------------------

                Dim currentName As String = "GlobalBaseCorpStart"
                Dim currentCoords As PT.CoordinatePair = coords_(currentName)
                ' newData(1) declares two slots, indices 0 and 1. Only slot 0 is filled, so the
                ' array written below has a second element left as Nothing.
                Dim newData(1) As pvXML.CEL
                newData(0) = New pvXML.CEL

                ' If the name cell cannot be read, the empty element created above is still
                ' assigned below, so the XML base row is replaced by a blank one.
                If GetObjectStr(currentName, sVal, 0, 0) Then

                    ' Overwite data using any original XML element (to preserve "sty" attribute)
                    If Not xmlInput.Correl.CTblGlobBase Is Nothing Then
                        ' Reuses the original element object, so s, cv and sv are overwritten on
                        ' it while its other properties, such as sty, stay.
                        newData(0) = xmlInput.Correl.CTblGlobBase(0)
                    End If

                    newData(0).s = sVal
                    ' Column 1, the float, is not written back; only the name, cv from column 2
                    ' and sv from column 3 are written.
                    GetObjectDec(currentName, dVal, 0, 2)
                    newData(0).cv = dVal
                    GetObjectDec(currentName, dVal3, 0, 3)
                    newData(0).sv = dVal3

                End If

                ' Assigned whether or not the sheet was read, so the previous base table is always
                ' replaced.
                xmlInput.Correl.CTblGlobBase = newData

                ' ------------------------------------------------------------
                ' Emerging market base correlations
                ' ------------------------------------------------------------

                currentName = "EmergingMarketBaseCorpStart"
                currentCoords = coords_(currentName)
                ' Same two-slot layout as the global base table, with only slot 0 filled.
                Dim newData2(1) As pvXML.CEL
                newData2(0) = New pvXML.CEL

                If GetObjectStr(currentName, sVal, 0, 0) Then

                    ' Overwite data using any original XML element (to preserve "sty" attribute)
                    If Not xmlInput.Correl.CTblEMBase Is Nothing Then
                        newData2(0) = xmlInput.Correl.CTblEMBase(0)
                    End If

                    newData2(0).s = sVal
                    GetObjectDec(currentName, dVal, 0, 2)
                    newData2(0).cv = dVal
                    GetObjectDec(currentName, dVal2, 0, 3)
                    newData2(0).sv = dVal2

                End If

                ' As with the global row, the EM base table is replaced even when the name cell
                ' was unreadable.
                xmlInput.Correl.CTblEMBase = newData2

                ' ------------------------------------------------------------
                ' Region Correlations for Corporate parameters
                ' ------------------------------------------------------------

                currentName = "RegionCorpStart"
                currentCoords = coords_(currentName)

                ' The row count includes both ends. Example: an inner block from row 12 to row 18
                ' gives 7 rows, and XmlElemArray gets indices 0 to 6.
                Dim numRows As Integer = currentCoords.BottomRight.Row - currentCoords.TopLeft.Row + 1

                ' Populate dictionary with original contents of Correl.CTblRegion
                Dim XmlElemArray() As pvXML.CEL
                Dim regionDictionary As New Dictionary(Of String, pvXML.CEL)
                If Not xmlInput.Correl.CTblRegion Is Nothing Then
                    For i = 0 To xmlInput.Correl.CTblRegion.Length - 1
                        ' Keys are the exact s text, so matching against sheet names is case- and
                        ' space-sensitive. A repeated name in the incoming table makes
                        ' Dictionary.Add throw ArgumentException.
                        regionDictionary.Add(xmlInput.Correl.CTblRegion(i).s, _
                                               xmlInput.Correl.CTblRegion(i))
                    Next
                End If

                ' One slot per sheet row, whether or not the row holds data.
                ReDim XmlElemArray(numRows - 1)

                ' Rows whose name cell cannot be read leave Nothing in their slot, so the written
                ' table can contain gaps rather than being compacted.
                For row = 0 To numRows - 1

                    If (GetObjectStr(currentName, sVal, row, 0)) Then

                        ' Create new element in array
                        XmlElemArray(row) = New pvXML.CEL

                        ' Store original XMl element (if any) with same name getting new s into new element
                        ' Ensures if values have @sty attribute that it is preserved.
                        If Not regionDictionary.TryGetValue(sVal, XmlElemArray(row)) Then

                            ' There was no original element: need to set s
                            XmlElemArray(row) = New pvXML.CEL
                            ' TryGetValue writes Nothing into the slot on a miss, which discards
                            ' the element created above, so a new one is made and its name set
                            ' here.
                            XmlElemArray(row).s = sVal

                        End If

                        ' Overwrite values with calculated correlations
                        GetObjectDec(currentName, dVal, row, 2)
                        ' cv and sv are always taken from the sheet, whether the element was
                        ' reused or newly created.
                        XmlElemArray(row).cv = dVal

                        GetObjectDec(currentName, dVal2, row, 3)
                        ' sv comes from column 3, matching the half-on-single column used by
                        ' ReadFromXML.
                        XmlElemArray(row).sv = dVal2

                    End If

                Next

                ' Now replace "Region" node in xmlOuptut with new array (old is deleted)
                xmlInput.Correl.CTblRegion = XmlElemArray

                ' ------------------------------------------------------------
                ' Country Correlations for Corporate parameters
                ' ------------------------------------------------------------

                currentName = "CountryCorpStart"
                currentCoords = coords_(currentName)

                ' Same inclusive row count as the region table, taken from the country inner
                ' block.
                numRows = currentCoords.BottomRight.Row - currentCoords.TopLeft.Row + 1

                ' Populate dictionary with original contents of Correl.CTblCountry
                Dim countryDictionary As New Dictionary(Of String, pvXML.CEL)
                If Not xmlInput.Correl.CTblCountry Is Nothing Then
                    For i = 0 To xmlInput.Correl.CTblCountry.Length - 1
                        ' Same exact-text keying as the region dictionary; duplicate country names
                        ' in the input make Add throw.
                        countryDictionary.Add(xmlInput.Correl.CTblCountry(i).s, _
                                               xmlInput.Correl.CTblCountry(i))
                    Next
                End If

                ReDim XmlElemArray(numRows - 1)

                For row = 0 To numRows - 1

                    If (GetObjectStr(currentName, sVal, row, 0)) Then

                        ' Create new element in array
                        XmlElemArray(row) = New pvXML.CEL

                        ' Store original XMl element (if any) with same name getting new s into new element
                        ' Ensures if values have @sty attribute that it is preserved.
                        If Not countryDictionary.TryGetValue(sVal, XmlElemArray(row)) Then

                            ' There was no original element: need to set s
                            XmlElemArray(row) = New pvXML.CEL
                            XmlElemArray(row).s = sVal

                            ' m comes from column 2 only for new names; a country already in the
                            ' XML keeps its original m even if the sheet cell differs.
                            GetObjectInt(currentName, iVal, row, 2)
                            XmlElemArray(row).m = iVal

                        End If

                        ' Overwrite values with calculated correlations
                        GetObjectDec(currentName, dVal, row, 3)
                        ' Country cv and sv sit one column further right than the region values,
                        ' at columns 3 and 4, because column 2 holds m.
                        XmlElemArray(row).cv = dVal

                        GetObjectDec(currentName, dVal2, row, 4)
                        XmlElemArray(row).sv = dVal2

                    End If

                Next

                ' Now replace "Country" node in xmlOuptut with new array (old is deleted)
                xmlInput.Correl.CTblCountry = XmlElemArray

                ' ------------------------------------------------------------
                ' Industry sector Correlations for Corporate parameters
                ' ------------------------------------------------------------

                currentName = "IndustrySectorStart"
                currentCoords = coords_(currentName)

                ' The sector table's size comes from the inner block's current coordinates, not
                ' from the number of rows loaded.
                numRows = currentCoords.BottomRight.Row - currentCoords.TopLeft.Row + 1

                ' NOTE - assuming number of rows is always the same publish to publish
                ReDim XmlElemArray(numRows - 1)

                For row = 0 To numRows - 1

                    If (GetObjectStr(currentName, sVal, row, 0)) Then

                        ' Sector rows are built new each time, so any extra attributes on the old
                        ' XML elements are not carried over.
                        XmlElemArray(row) = New pvXML.CEL
                        XmlElemArray(row).s = sVal

                        GetObjectDec(currentName, dVal, row, 2)
                        XmlElemArray(row).cv = dVal

                        GetObjectDec(currentName, dVal2, row, 3)
                        XmlElemArray(row).sv = dVal2

                    End If

                Next

                ' Now replace "IndustrySector" node in xmlOuptut with new array (old is deleted)
                xmlInput.Correl.CTblCorpIndSector = XmlElemArray

                ' ------------------------------------------------------------
                ' Industry Correlations for Corporate parameters
                ' ------------------------------------------------------------

                currentName = "IndustryStart"
                currentCoords = coords_(currentName)

                ' Industry rows follow the five-column country layout, so m, cv and sv are read
                ' from columns 2, 3 and 4.
                numRows = currentCoords.BottomRight.Row - currentCoords.TopLeft.Row + 1

                ' Note - assuming number of rows is always the same publish to publish
                ReDim XmlElemArray(numRows - 1)

                For row = 0 To numRows - 1

                    If (GetObjectStr(currentName, sVal, row, 0)) Then

                        ' Create new element in array
                        XmlElemArray(row) = New pvXML.CEL

                        XmlElemArray(row).s = sVal

                        GetObjectInt(currentName, iVal, row, 2)
                        ' Unlike Country, industry m is always read from the sheet, because no
                        ' original element is reused.
                        XmlElemArray(row).m = iVal

                        ' Overwrite values with calculated correlations
                        GetObjectDec(currentName, dVal, row, 3)
                        XmlElemArray(row).cv = dVal

                        GetObjectDec(currentName, dVal2, row, 4)
                        XmlElemArray(row).sv = dVal2

                    End If

                Next

                ' Now replace "Industry" node in xmlOuptut with new array (old is deleted)
                xmlInput.Correl.CTblCorpIndustry = XmlElemArray


                ' ------------------------------------------------------------
                ' LocalIndustry Correlations for Corporate parameters
                ' ------------------------------------------------------------

                currentName = "LocalIndustryStart"
                currentCoords = coords_(currentName)

                ' Local-industry rows use the four-column layout, with cv and sv in columns 2 and
                ' 3.
                numRows = currentCoords.BottomRight.Row - currentCoords.TopLeft.Row + 1

                ' Note - assuming number of rows is always the same publish to publish
                ReDim XmlElemArray(numRows - 1)

                For row = 0 To numRows - 1

                    If (GetObjectStr(currentName, sVal, row, 0)) Then

                        ' Create new element in array
                        XmlElemArray(row) = New pvXML.CEL

                        ' Built new like the sector rows, so the original local-industry
                        ' attributes are not kept.
                        XmlElemArray(row).s = sVal

                        ' Overwrite values with calculated correlations
                        GetObjectDec(currentName, dVal, row, 2)
                        XmlElemArray(row).cv = dVal

                        GetObjectDec(currentName, dVal2, row, 3)
                        XmlElemArray(row).sv = dVal2

                    End If

                Next

                ' Now replace "localIndustry" node in xmlOuptut with new array (old is deleted)
                xmlInput.Correl.CTblCorpLocalIndustry = XmlElemArray

                ' ------------------------------------------------------------
                ' Output the OCU parameters for the Corp parameters
                ' ------------------------------------------------------------

                iVal = 0
                sVal = ""
                ' dValStr carries each decimal cell's text until it is converted with CDec.
                Dim dValStr As String = CStr(0.0)

                ' A new TyICS is built and assigned as a whole, so any Corp OCU field whose cell
                ' cannot be read is absent from the output rather than carried over from the
                ' input.
                Dim TempSCorp As New pvXML.TyICS

                With TempSCorp

                    ' After loading, the rating-stress cell always holds a PD, so it is written
                    ' back as PDStress; an input that had RatingStress comes out as PDStress. CDec
                    ' throws InvalidCastException if the cell text is not numeric.
                    If GetObjectStr("OCURatingStressCorp", dValStr, 0, 0) Then
                        .PDStress = New pvXML.TyDec
                        .PDStress.v = CDec(dValStr)
                    End If

                    ' The minimum number of issuers is read as an integer into TyInt; the other
                    ' numeric fields go through Decimal.
                    If GetObjectInt("OCUMinNumIssuersCorp", iVal, 0, 0) Then
                        .MinNum = New pvXML.TyInt
                        .MinNum.v = iVal
                    End If

                    ' dValStr is reused across fields, and each If uses it only after a successful
                    ' read.
                    If GetObjectDec("OCURRStressCorp", dValStr, 0, 0) Then
                        .RRStress = New pvXML.TyDec
                        .RRStress.v = CDec(dValStr)
                    End If

                    If GetObjectDec("OCUCorrelStressCorp", dValStr, 0, 0) Then
                        .CorrelStress = New pvXML.TyDec
                        .CorrelStress.v = CDec(dValStr)
                    End If

                    If GetObjectDec("OCUIssSizeThresCorp", dValStr, 0, 0) Then
                        .IssSizeThreshold = New pvXML.TyDec
                        .IssSizeThreshold.v = CDec(dValStr)
                    End If

                    ' The selection basis is copied as text without conversion.
                    If GetObjectStr("OCUSelectionBasisCorp", sVal, 0, 0) Then
                        .SelectBasis = New pvXML.TyStr
                        .SelectBasis.v = sVal
                    End If

                    ' Written only when the cell can be read, so a threshold loaded as 0.0 comes
                    ' back out as 0.0 rather than being dropped.
                    If GetObjectDec("OCUAggNtlThresholdCorp", dValStr, 0, 0) Then
                        .AggNtlThreshold = New pvXML.TyDec
                        .AggNtlThreshold.v = CDec(dValStr)
                    End If

                End With

                ' Can't set xmlInput.ParaICS.CorpICSPara in the above With statement
                ' because ParaICS may not exist and will need creating

                If xmlInput.ParaICS Is Nothing Then
                    ' ParaICS is created when absent so that the Corp and SME assignments have a
                    ' parent. The assignment after this block runs in both cases.
                    Dim tempInput As New pvXML.IODataParaICS
                    xmlInput.ParaICS = tempInput
                    xmlInput.ParaICS.CorpICSPara = TempSCorp
                End If

                xmlInput.ParaICS.CorpICSPara = TempSCorp

                ' ------------------------------------------------------------
                ' Output the OCU parameters for the Corp SME parameters
                ' ------------------------------------------------------------

                Dim TempSCorpSME As New pvXML.TyICS

                With TempSCorpSME

                    ' SME fields follow the same read-and-convert steps as Corp, including writing
                    ' the rating cell back as PDStress.
                    If GetObjectStr("OCURatingStressSME", dValStr, 0, 0) Then
                        .PDStress = New pvXML.TyDec
                        .PDStress.v = CDec(dValStr)
                    End If

                    If GetObjectInt("OCUMinNumIssuersSME", iVal, 0, 0) Then
                        .MinNum = New pvXML.TyInt
                        .MinNum.v = iVal
                    End If

                    If GetObjectDec("OCURRStressSME", dValStr, 0, 0) Then
                        .RRStress = New pvXML.TyDec
                        .RRStress.v = CDec(dValStr)
                    End If

                    If GetObjectDec("OCUCorrelStressSME", dValStr, 0, 0) Then
                        .CorrelStress = New pvXML.TyDec
                        .CorrelStress.v = CDec(dValStr)
                    End If

                    If GetObjectDec("OCUIssSizeThresSME", dValStr, 0, 0) Then
                        .IssSizeThreshold = New pvXML.TyDec
                        .IssSizeThreshold.v = CDec(dValStr)
                    End If

                    If GetObjectStr("OCUSelectionBasisSME", sVal, 0, 0) Then
                        .SelectBasis = New pvXML.TyStr
                        .SelectBasis.v = sVal
                    End If

                    If GetObjectDec("OCUAggNtlThresholdSME", dValStr, 0, 0) Then
                        .AggNtlThreshold = New pvXML.TyDec
                        .AggNtlThreshold.v = CDec(dValStr)
                    End If

                End With

                ' ParaICS exists at this point because the Corp section created it when it was
                ' missing.
                xmlInput.ParaICS.CorpSMEICSPara = TempSCorpSME

            End Sub

            ''' <summary>
            ''' When the wrapper is valid, checks each correlation table's two value columns, then
            ''' the OCU cells, and also refreshes the selection-basis drop-downs. Bad cells are
            ''' collected in errLst as block-relative coordinates and converted for the report.
            ''' Otherwise the base class's completeness check is returned.
            ''' </summary>
            Public Overrides Function Validate() As pvUtilities.ValidationErrorReport

                Dim errLst As Collection
                Dim errors As ValidationErrorReport

                If IsValidWrapper Then

                    errLst = New Collection
                    ' Locations keyed by inner-block name. Indexing a name that the helper did not
                    ' return throws KeyNotFoundException.
                    Dim innerBlockLocations As Dictionary(Of String, PT.CoordinatePair) = _
                                    InnerBlocksPresentHelper(coords_)

                    With coords_

                        ' Check correlation values are valid (!= 0, -1 or 1)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("GlobalBaseCorpStart"), errLst, 2)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("GlobalBaseCorpStart"), errLst, 3)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("EmergingMarketBaseCorpStart"), errLst, 2)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("EmergingMarketBaseCorpStart"), errLst, 3)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("RegionCorpStart"), errLst, 2)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("RegionCorpStart"), errLst, 3)
                        ' Country and industry tables are checked at columns 3 and 4 because
                        ' column 2 holds m; the other tables use columns 2 and 3.
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("CountryCorpStart"), errLst, 3)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("CountryCorpStart"), errLst, 4)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("IndustrySectorStart"), errLst, 2)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("IndustrySectorStart"), errLst, 3)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("IndustryStart"), errLst, 3)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("IndustryStart"), errLst, 4)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("LocalIndustryStart"), errLst, 2)
                        ValidateCorrelationsHelper(block_.AllData, innerBlockLocations("LocalIndustryStart"), errLst, 3)

                        ' OCU cells are checked after the correlation columns, so their bad cells
                        ' follow those in errLst.
                        ValidateOCUFields(errLst)

                        ' Rewrites the selection-basis validation lists on the sheet and adds
                        ' nothing to errLst.
                        ValidateDropDownMenus()

                    End With

                    ' Block-relative coordinates are shifted by FirstCell, so the report holds
                    ' positions relative to A1 on the named sheet.
                    errors = New ValidationErrorReport With
                    {
                        .SheetName = coords_.SheetName,
                        .FirstCellName = coords_.FirstCellName,
                        .BadCells = New List(Of PT.XlCoordinate)(GetCoordsRelativeToCellA1(coords_.FirstCell, errLst))
                    }

                Else
                    ' Wrapper not valid: check wrapper is complete and validate
                    errors = MyBase.Validate()
                End If

                Return errors

            End Function

            ''' <summary>
            ''' Compares the block with the static-data XML only when the wrapper is valid and has
            ''' at least one inner block. Otherwise it returns the base Validate result, not a base
            ''' ValidateOutput.
            ''' </summary>
            Public Overrides Function ValidateOutput() As ValidationErrorReport

                If IsValidWrapper AndAlso block_.NumberInnerBlocks > 0 Then
                    ' Wrapper valid and has some inner blocks: validate output block

                    Dim errLst As Collection
                    Dim errors As ValidationErrorReport

                    errLst = New Collection

                    errors = New ValidationErrorReport

                    ' Side effects: the static file is read on every call, and ValidationData's
                    ' corporate bad-cell list is reset and refilled.
                    ValidateAgainstStaticData(block_.AllData, errLst)

                    errors.SheetName = coords_.SheetName
                    errors.FirstCellName = coords_.FirstCellName
                    ' Uses the same A1-relative conversion as Validate, so both reports address
                    ' cells the same way.
                    errors.BadCells = New List(Of PT.XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, errLst))

                    Return errors

                Else
                    ' Wrapper not valid or has no inner blocks
                    Return MyBase.Validate
                End If

            End Function

            ''' <summary>
            ''' Restores the snapshot taken at the end of Initialise: Refresh loads it into block_,
            ''' Publish writes it to the sheet, and ClearColours removes any highlighting. It
            ''' depends on Initialise having filled originalData_.
            ''' </summary>
            Public Overrides Sub Reset()

                If IsValidWrapper Then
                    Refresh(originalData_)
                    Publish()
                    ClearColours()
                End If

            End Sub

            Public Overrides Sub Zero()

            End Sub

            ''' <summary>
            ''' Empties block_, writes the empty block to the sheet, then resets colours. Initialise
            ''' and ReadFromXML both call it.
            ''' </summary>
            Public Overrides Sub Clear()

                If IsValidWrapper Then
                    block_.ClearAllData()
                    Publish()
                    ClearColours()
                End If

            End Sub

            ''' <summary>
            ''' Unprotects the sheet and gathers every editable value cell into one Union range. It
            ''' sets that range to no fill and unlocked, releases the COM ranges, and protects the
            ''' sheet again.
            ''' </summary>
            Public Overrides Sub ClearColours()

                If IsValidWrapper Then

                    Dim unlockedCells, allCells As Excel.Range

                    ' Protection is turned off because formatting and lock changes on a protected
                    ' sheet would fail; the matching call after the Try turns it back on.
                    ProtectSheet(Me.topLeft_.Worksheet, "SHEET_PROTECTION_PASSWORD", False)

                    unlockedCells = Nothing
                    allCells = Nothing

                    Try

                        ' Sheet is protected so want to make all cells white again
                        ' a white interior means unlocked at the moment and can be locked later in Lock() function

                        ' Pick all unlocked cells in top block
                        ResizeRange(coords_("GlobalBaseCorpStart"), 2, unlockedCells)
                        ' The first ResizeRange seeds unlockedCells with global-base column 2.
                        ' Each later call reuses allCells for one table column and merges it in
                        ' with Application.Union. Column indices match Validate: 2 and 3 for the
                        ' four-column tables, 3 and 4 for Country and Industry.
                        ResizeRange(coords_("EmergingMarketBaseCorpStart"), 2, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("RegionCorpStart"), 2, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("CountryCorpStart"), 3, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("GlobalBaseCorpStart"), 3, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("EmergingMarketBaseCorpStart"), 3, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("RegionCorpStart"), 3, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("CountryCorpStart"), 4, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("IndustrySectorStart"), 2, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("IndustryStart"), 3, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("LocalIndustryStart"), 2, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("IndustrySectorStart"), 3, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("IndustryStart"), 4, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ResizeRange(coords_("LocalIndustryStart"), 3, allCells)
                        unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, allCells)

                        ' OCU Corp
                        With coords_("OCUCorrelStressCorp").BottomRight
                            ' Each OCU input is a single cell, offset from topLeft_ by the pair's
                            ' BottomRight. Because Offset is zero-based, a pair ending at (5, 3)
                            ' selects the cell five rows below and three columns right of
                            ' topLeft_.
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCURatingStressCorp").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCURRStressCorp").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCUMinNumIssuersCorp").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCUIssSizeThresCorp").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCUSelectionBasisCorp").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCUAggNtlThresholdCorp").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        ' OCU Corp SME
                        With coords_("OCUCorrelStressSME").BottomRight
                            ' The SME cells are added with the same single-cell offsets as the
                            ' Corp ones.
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCURatingStressSME").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCURRStressSME").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCUMinNumIssuersSME").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCUIssSizeThresSME").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCUSelectionBasisSME").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With coords_("OCUAggNtlThresholdSME").BottomRight
                            unlockedCells = Me.topLeft_.Workbook.Application.Union(unlockedCells, topLeft_.Range.Offset(.Row, .Col))
                        End With

                        With unlockedCells
                            ' Formatting is applied once to the combined range rather than column
                            ' by column, so the whole reset costs two property writes.
                            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
                            .Locked = False
                        End With

                    Finally
                        ' Released in Finally so the COM references are dropped even if a Union or
                        ' Offset call throws; allCells holds only the last range assigned to it.
                        pvUtilities.ReleaseAnyComObject(allCells)
                        pvUtilities.ReleaseAnyComObject(unlockedCells)
                    End Try

                    ProtectSheet(Me.topLeft_.Worksheet, "SHEET_PROTECTION_PASSWORD", True)

                End If

            End Sub

            ''' <summary>
            ''' Loads the static-data XML from a path relative to globalData.rootXlFolder and checks
            ''' the OCU cells against its ParaICS. It then clears ValidationData's corporate
            ''' bad-cell list, compares each correlation table with its static table, and reports
            ''' each table group through ErrorReportHelper.
            ''' </summary>
            Private Sub ValidateAgainstStaticData(ByRef _data(,) As Object, ByRef _badCoords As Collection)
                ' Validates values in block with fixed static data (textboxes in block with style type sty="numeric" or sty="text")
                ' If only one set of correlations is present then both group 1 and group 2 values are set to those values
                ' The error list for both groups are written in the order given

                Dim xmlStaticData As New pvXML.IOData
                Dim dir As String = globalData.rootXlFolder
                Dim staticFilePath As String = pvUtilities.CombinePaths(dir, "..", "staticdata\XML", "StaticData.xml")

                ' xmlStaticData must contain Correl with all six tables used below, since the
                ' later calls index into xmlStaticData.Correl directly.
                pvXML.xmlUtils.UnserialiseMe(xmlStaticData, staticFilePath)

                ' Fetched once and shared by every table comparison below.
                Dim innerBlockLocations As Dictionary(Of String, PT.CoordinatePair) = _
                                InnerBlocksPresentHelper(coords_)

                ' check any OCU fields in the block
                CheckOCUFieldsEqualStaticXML(_badCoords, xmlStaticData)

                ' reduce ValidationData bad cells list for corp parameter changes
                globalData.ValidationData.Instance.ClearCorpParameterBadCoords()

                ' check against static data
                Dim n As Integer = _badCoords.Count

                ' n is the count after the OCU checks and is passed unchanged to every
                ' ErrorReportHelper call below. The sheet's half-on-half column is paired with
                ' static index 2, and the half-on-single column with index 1.
                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("GlobalBaseCorpStart"), _badCoords, 2, xmlStaticData.Correl.CTblGlobBase, 2)
                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("GlobalBaseCorpStart"), _badCoords, 3, xmlStaticData.Correl.CTblGlobBase, 1)
                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("EmergingMarketBaseCorpStart"), _badCoords, 2, xmlStaticData.Correl.CTblEMBase, 2)
                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("EmergingMarketBaseCorpStart"), _badCoords, 3, xmlStaticData.Correl.CTblEMBase, 1)

                ' Global and EM base checks are reported together under the GlobalBaseCorpStart
                ' name; the callback adds the cells to ValidationData's corporate list.
                ErrorReportHelper(_badCoords, n, "GlobalBaseCorpStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddCorpParameterBadCoords)

                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("RegionCorpStart"), _badCoords, 2, xmlStaticData.Correl.CTblRegion, 2)
                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("RegionCorpStart"), _badCoords, 3, xmlStaticData.Correl.CTblRegion, 1)
                ErrorReportHelper(_badCoords, n, "RegionCorpStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddCorpParameterBadCoords)

                ' Country and industry comparisons use columns 3 and 4, skipping m in column 2, in
                ' line with the other column offsets.
                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("CountryCorpStart"), _badCoords, 3, xmlStaticData.Correl.CTblCountry, 2)
                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("CountryCorpStart"), _badCoords, 4, xmlStaticData.Correl.CTblCountry, 1)
                ErrorReportHelper(_badCoords, n, "CountryCorpStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddCorpParameterBadCoords)

                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("IndustrySectorStart"), _badCoords, 2, xmlStaticData.Correl.CTblCorpIndSector, 2)
                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("IndustrySectorStart"), _badCoords, 3, xmlStaticData.Correl.CTblCorpIndSector, 1)
                ErrorReportHelper(_badCoords, n, "IndustrySectorStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddCorpParameterBadCoords)

                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("IndustryStart"), _badCoords, 3, xmlStaticData.Correl.CTblCorpIndustry, 2)
                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("IndustryStart"), _badCoords, 4, xmlStaticData.Correl.CTblCorpIndustry, 1)
                ErrorReportHelper(_badCoords, n, "IndustryStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddCorpParameterBadCoords)

                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("LocalIndustryStart"), _badCoords, 2, xmlStaticData.Correl.CTblCorpLocalIndustry, 2)
                CheckStaticCorrelationsHelper(block_.AllData, innerBlockLocations("LocalIndustryStart"), _badCoords, 3, xmlStaticData.Correl.CTblCorpLocalIndustry, 1)
                ' The last report covers the local-industry rows, which use the four-column
                ' layout.
                ErrorReportHelper(_badCoords, n, "LocalIndustryStart", coords_.SheetName, coords_.FirstCellName, AddressOf globalData.ValidationData.Instance.AddCorpParameterBadCoords)

            End Sub

            ''' <summary>
            ''' Writes the capitalised selection-basis names into blank cells to the right of the
            ''' block and points a named range at them for the Corp cell's list validation. The SME
            ''' cell is set to use the same named range.
            ''' </summary>
            Private Sub ValidateDropDownMenus()
                ' Reset Selection Basis drop down for Min number and Issuer size threshold (range is set dynamically so name of range needs to be reset)
                ProtectSheet(Me.topLeft_.Worksheet, "SHEET_PROTECTION_PASSWORD", False)

                Dim selectionNames As List(Of String)
                globalData.ValidationData.Instance.GetOCURatingList()
                ' The list comes from ValidationData and is capitalised before it is written, so
                ' the sheet shows the capitalised forms.
                selectionNames = globalData.ValidationData.Instance.GetOCUSelectionBasisList()


                Dim innerBlockLocations As Dictionary(Of String, PT.CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)

                ' We use the cells to the right of the OCU selection basis column of the OCU block
                ' to paste the new list to in the named range
                ' as the tables and titles do not overlap with the values in these cells
                ' so they are blank.

                Dim ocuCorpSelectionBasis As New PT.CoordinatePair(Nothing, Nothing)
                Dim offsetRow, offsetCol As Integer

                offsetRow = 0
                ' The list goes five columns past the block's last column, on the row at offset 1
                ' from topLeft_. Example: LastCell.Col 12 and 4 names give a start at (1, 17) and
                ' an end coordinate at (1, 21).
                offsetCol = coords_.LastCell.Col + 5

                ' Only inner blocks that are present get a validation list; without the Corp
                ' selection-basis block, the named range is not set up here.
                If innerBlockLocations.TryGetValue("OCUSelectionBasisCorp", ocuCorpSelectionBasis) Then

                    Dim alteredCell As Excel.Range = topLeft_.Range.Offset(ocuCorpSelectionBasis.TopLeft.Row, ocuCorpSelectionBasis.TopLeft.Col)
                    Dim targetRange As Excel.Range = topLeft_.Range.Offset(offsetRow + 1, offsetCol)

                    ResetValidationListWithRangeFormula(alteredCell,
                                                        "OcuCorpSelectionBasisList",
                                                        False,
                                                        targetRange,
                                                        topLeft_.Workbook,
                                                        topLeft_.Worksheet,
                                                        selectionNames.ConvertAll(Of String)(New Converter(Of String, String)(AddressOf pvUtilities.Capitalise)),
                                                        New PT.XlCoordinate(offsetRow + 1, offsetCol),
                                                        New PT.XlCoordinate(offsetRow + 1, offsetCol + selectionNames.Count),
                                                        True)

                End If

                ' The SME cell refers to the named range set up for the Corp cell, so the Corp
                ' branch has to run first. When the Corp block is absent, the SME list relies on
                ' that name already existing.
                If innerBlockLocations.TryGetValue("OCUSelectionBasisSME", ocuCorpSelectionBasis) Then

                    Dim alteredCell As Excel.Range = topLeft_.Range.Offset(ocuCorpSelectionBasis.TopLeft.Row, ocuCorpSelectionBasis.TopLeft.Col)

                    ResetValidationList(alteredCell,
                                        "=OcuCorpSelectionBasisList",
                                        True,
                                        True)
                End If

                ' Protection is restored only on this path; the sheet stays unprotected between
                ' the two ProtectSheet calls.
                ProtectSheet(Me.topLeft_.Worksheet, "SHEET_PROTECTION_PASSWORD", True)
            End Sub

            ''' <summary>
            ''' Checks the OCU cells of the corporate and the corporate SME groups.
            ''' </summary>
            Private Sub ValidateOCUFields(ByRef _badCoords As Collection)
                ' Runs the same group check twice with the suffixes Corp and SME, which are the
                ' same ones that end the OCU inner-block names in coords_; results are appended to
                ' the caller's collection.
                Dim innerBlockLocations As Dictionary(Of String, PT.CoordinatePair) = InnerBlocksPresentHelper(coords_)
                ValidateOCUGroup(block_.AllData, innerBlockLocations, "Corp", _badCoords)
                ValidateOCUGroup(block_.AllData, innerBlockLocations, "SME", _badCoords)
            End Sub

            ''' <summary>
            ''' Marks the OCU cells that differ from the static corporate and corporate SME parameters.
            ''' </summary>
            Private Sub CheckOCUFieldsEqualStaticXML(ByRef _badCoords As Collection, ByRef _staticData As pvXML.IOData)
                ' A static file without ParaICS skips the OCU comparison rather than failing.
                ' Otherwise Corp and SME are each compared against their own static set.
                If _staticData.ParaICS Is Nothing Then Exit Sub
                Dim innerBlockLocations As Dictionary(Of String, PT.CoordinatePair) = InnerBlocksPresentHelper(coords_)
                CheckOCUGroupEqualStatic(block_.AllData, innerBlockLocations, "Corp", _staticData.ParaICS.CorpICSPara, _badCoords)
                CheckOCUGroupEqualStatic(block_.AllData, innerBlockLocations, "SME", _staticData.ParaICS.CorpSMEICSPara, _badCoords)
            End Sub

        End Class

    End Module

End Namespace
