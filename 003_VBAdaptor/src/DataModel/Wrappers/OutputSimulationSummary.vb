' Copies a summary of simulation results per rating scenario between an IOData object and a block
' of worksheet cells anchored at the named cell "SimSummaryFirstCell", and checks and colours the
' block's input cells. Each read method fills the two-dimensional array returned by
' RefreshCacheHelper at offsets from named areas in coords_, then hands it to MyBase.Refresh.
' WriteToXML reads the cells back through GetObjectStr and GetObjectDec and rebuilds the matching
' XML sections. Rows keyed by a rating label are placed through the rating-to-row map from
' GlobalData.ValidationData; WriteToXML labels its keyed lists with the rating text beside each
' row, which ReadFromXML's keyed branches look up in that map. Initialise must run first, because
' it builds coords_ and takes the snapshot that Reset restores, and the two WAC compression fields
' live only on the object, passing from the read methods to WriteToXML.
Option Explicit On

Imports VBAdaptor.SupportingElements
Imports VBAdaptor.OptionsPricing
Imports VBAdaptor.PcmTypes
Imports System.Reflection
Imports VBAdaptor.Automation
Imports VBAdaptor.Exceptions
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.pvXML
Imports Microsoft.Office.Interop


Namespace DataModel.Wrappers
Public Module OutputSimulationSummary

    ''' <summary>
    ''' Returns the wrapper typed as WrapperBase so callers drive it through the base interface; the
    ''' workbook is only passed on to the constructor.
    ''' </summary>
    Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
        Return New pvWrapperOutputSimulationSummary(_wkbk)
    End Function

    ' //==================================================================================================================================================
    ' // ExcelWrapperBase wrapper
    ' //==================================================================================================================================================
    Public Class pvWrapperOutputSimulationSummary
        Inherits ExcelWrapperBase

        ''' <summary>
        ''' Not backed by any cell. ReadFromXML sets these when CFI_Para supplies them,
        ''' ReadStaticXMLCLO forces 0 and 0, and ReadStaticXMLSME forces 0 and 1. WriteToXML writes
        ''' them out, so it emits 0 for both if no read method ran on this instance.
        ''' </summary>
        Dim WAC_Comp_Prepay As Decimal = 0
        Dim WAC_Comp_Default As Decimal = 0

        ''' <summary>
        ''' The base constructor receives the anchor name and locates topLeft_ from it. coords_ is
        ''' only built in Initialise, so the named-area lookups in every other method depend on
        ''' Initialise having run.
        ''' </summary>
        Public Sub New(ByRef _wkbk As Excel.Workbook)
            MyBase.New(_wkbk, "SimSummaryFirstCell")
            blockName_ = "SimulationSummaryTop"
        End Sub

        ''' <summary>
        ''' Order matters: coords_ is built from the anchor before anything uses it, the sheet is
        ''' cleared, the XML is read into the block and published, and Refresh runs before the
        ''' snapshot so originalData_ captures the block as it stands after Publish. The closing
        ''' Clear empties the sheet again, leaving the filled layout only in originalData_ for
        ''' Reset. An invalid wrapper does nothing.
        ''' </summary>
        Public Overrides Sub Initialise(ByRef xmlInput As IOData)
            coords_ = New LocationsOutputSimulationSummary(topLeft_)
            If IsValidWrapper Then
                Clear()
                ReadFromXML(xmlInput)
                Publish()
                Refresh()

                ' originalData_ gets the same zero-based bounds as block_.AllData, so Array.Copy
                ' over the full Length copies every element position for position. Because it is a
                ' separate array, the snapshot survives when the next Clear empties the block.
                ReDim originalData_(0 To block_.AllData.GetLength(0) - 1, 0 To block_.AllData.GetLength(1) - 1)
                Array.Copy(block_.AllData, originalData_, block_.AllData.Length)
                Clear()
            End If
        End Sub

        ''' <summary>
        ''' Restores the block from the snapshot taken in Initialise, writes it to the sheet and
        ''' reapplies the input-cell colouring.
        ''' </summary>
        Public Overrides Sub Reset()
            If IsValidWrapper Then
                Refresh(originalData_)
                Publish()
                ClearColours()
            End If
        End Sub
        ''' <summary>
        ''' Refresh runs first so the block matches the current sheet before ClearAllData empties
        ''' it. Publish then writes the empty block out, and ClearColours restores the fill pattern
        ''' on the emptied cells.
        ''' </summary>
        Public Overrides Sub Clear()
            If IsValidWrapper Then
                Refresh()
                block_.ClearAllData()
                Publish()
                ClearColours()
            End If
        End Sub

        ''' <summary>
        ''' Removes the fill from the union of all input areas and gives the three default-timing
        ''' month columns colour index 40, with the sheet unprotected meanwhile. Each area is found
        ''' by offsetting topLeft_ by its pair's TopLeft row and column, then resizing to DistanceX
        ''' + 1 rows by DistanceY + 1 columns. For example, a pair at row 5, column 2 with DistanceX
        ''' 9 and DistanceY 1 gives a ten-row, two-column range five rows below and two columns
        ''' right of the anchor.
        ''' </summary>
        Public Overrides Sub ClearColours()
            If Not IsValidWrapper Then
                Exit Sub
            End If

            Dim wsh As Excel.Worksheet = topLeft_.Worksheet
            pvUtilities.ProtectSheet(wsh, "<SHEET_PROTECTION_PASSWORD>", False)

            Dim colouredRange As Excel.Range = Nothing

            Dim colouredHelperRange As Excel.Range = Nothing

            Dim colouredMonthsHelperRange As Excel.Range = Nothing


            Try
                Dim cpAux As CoordinatePair
                '' variables used to store ranges features: sheet, col, row, etc.

                ' Selects zone to be interpreted as input zone (check PCM Model User Guide)

                cpAux = coords_("CFI_InputRDR")
                If Not cpAux Is Nothing Then
                    ' CFI_InputRDR is the one area assigned rather than unioned, so it seeds
                    ' colouredRange with its full width; every later area is merged into it.
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, 1)
                    colouredRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, cpAux.DistanceY + 1)
                End If

                cpAux = coords_("CFI_InputRRR")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, 1)
                    ' Application.Union merges the accumulated range with this area's first
                    ' column; the same pattern repeats for each area below.
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If

                cpAux = coords_("CFI_CRTiers")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If

                cpAux = coords_("CFI_CuredRDR")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If

                cpAux = coords_("CFI_CureRate")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceY + 1, 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If

                cpAux = coords_("CFI_Time_To_Recovery")
                If Not cpAux Is Nothing Then
                    ' Time to recovery is coloured as a single row spanning DistanceY + 1 columns.
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(1, cpAux.DistanceY + 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If

                ' Distance to Default Vector
                cpAux = New CoordinatePair(coords_("CFI_DTVYearOneHC_Stress1").TopLeft, coords_("CFI_DTVYearOneHC_Stress2").BottomRight)
                ' The pair built just above runs from the top-left of the Stress1 haircut area to
                ' the bottom-right of the Stress2 one, so any cells lying between the two are
                ' coloured with them.
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, cpAux.DistanceY + 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If

                cpAux = coords_("CFI_DTV_Base")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, cpAux.DistanceY + 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If
                cpAux = coords_("CFI_DTV_Stress1")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, cpAux.DistanceY + 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If
                cpAux = coords_("CFI_DTV_Stress2")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, cpAux.DistanceY + 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If

                ' Month columns are gathered in their own union, seeded by the base months area,
                ' so they can take a different colour from the rest.
                cpAux = coords_("CFI_DTV_BaseMonths")
                If Not cpAux Is Nothing Then
                    colouredMonthsHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, 1)
                End If
                cpAux = coords_("CFI_DTV_Stress1Months")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, 1)
                    colouredMonthsHelperRange = topLeft_.Workbook.Application.Union(colouredMonthsHelperRange, colouredHelperRange)
                End If
                cpAux = coords_("CFI_DTV_Stress2Months")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, 1)
                    colouredMonthsHelperRange = topLeft_.Workbook.Application.Union(colouredMonthsHelperRange, colouredHelperRange)
                End If

                cpAux = coords_("CFI_RecLagStart")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, cpAux.DistanceY + 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If

                cpAux = coords_("CFI_RecVectorStart")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, cpAux.DistanceY + 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If

                ' Each CPR case is coloured as one row across DistanceY + 1 columns.
                cpAux = coords_("CFI_CPRAss_BaseCase")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(1, cpAux.DistanceY + 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If
                cpAux = coords_("CFI_CPRAss_StressedCase")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(1, cpAux.DistanceY + 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If

                cpAux = coords_("CFI_HighPrepayments")
                If Not cpAux Is Nothing Then
                    colouredHelperRange = topLeft_.Range.Offset(cpAux.TopLeft.Row, cpAux.TopLeft.Col).Resize(cpAux.DistanceX + 1, cpAux.DistanceY + 1)
                    colouredRange = topLeft_.Workbook.Application.Union(colouredRange, colouredHelperRange)
                End If


                ' highlights filled cells (blue=40) when required
                colouredRange.Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
                ' This runs after the fill is removed from colouredRange, so a month cell that
                ' also lies in colouredRange ends up with colour 40.
                colouredMonthsHelperRange.Interior.ColorIndex = 40


            Finally
                'Clean up  COM object references
                pvUtilities.ReleaseAnyComObject(colouredRange)
                'Clean up  COM object references
                pvUtilities.ReleaseAnyComObject(colouredMonthsHelperRange)

            End Try

            ' The worksheet is fetched again from the anchor, and the sheet is re-protected only
            ' after the Finally block has released the two union ranges.
            wsh = topLeft_.Worksheet
            pvUtilities.ProtectSheet(wsh, "<SHEET_PROTECTION_PASSWORD>", True)

        End Sub

        ''' <summary>
        ''' Checks the cells the cash-flow model inputs are built from. Both runs need RDR and RRR
        ''' (columns 1 and 2) on every row of the rating table, the simulation's results. The SME
        ''' run (isCLO False) also reads the cure rate, the tiers, the year-one haircuts, the CPR
        ''' cases and the base default timing vector (fractions from 0 to 1) and the time to
        ''' recovery (years, at least 0); a blank one would fail the run.
        ''' </summary>
        Public Overloads Function Validate(ByVal isCLO As Boolean) As pvUtilities.ValidationErrorReport
            ' An invalid wrapper has no usable coords_, so the report comes from the base class
            ' instead.
            If Not IsValidWrapper Then
                Return MyBase.Validate()
            End If

            Dim badCells As New Collection
            ' Columns 1 and 2 from the table's left edge are the RDR and RRR cells that
            ' ReadFromXML writes for each rating row. A bound of -9999 on both sides lets any
            ' numeric value pass.
            ValidateNumericAreaHelper("Notes_RatingStart", 1, 2, -9999, -9999, badCells)
            If Not isCLO Then
                For Each name As String In New String() {"CFI_CureRate", "CFI_CRTiers", "CFI_DTVYearOneHC_Stress1", "CFI_DTVYearOneHC_Stress2", "CFI_CPRAss_BaseCase", "CFI_CPRAss_StressedCase"}
                    ' Each of these areas is checked in its first column only, on every row of the
                    ' area, against the range 0 to 1.
                    ValidateNumericAreaHelper(name, 0, 0, 0, 1, badCells)
                Next
                ' The base vector is read from column 1 of CFI_DTVStart, beside its months.
                ValidateNumericAreaHelper("CFI_DTVStart", 1, 1, 0, 1, badCells)
                ' Time to recovery must be numeric and at least 0, with no upper bound.
                ValidateNumericAreaHelper("CFI_Time_To_Recovery", 0, 0, 0, -9999, badCells)
            End If

            ' Bad cells are collected as block-relative positions and converted, using the block's
            ' first cell, to positions relative to A1 of the sheet, so the report points straight
            ' at worksheet cells.
            Return New pvUtilities.ValidationErrorReport With {.SheetName = coords_.SheetName, .FirstCellName = coords_.FirstCellName,
                .BadCells = New List(Of XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, badCells))}
        End Function

        ''' <summary>
        ''' Adds every cell of the named area's rows, in columns firstCol to lastCol from its left,
        ''' that is blank, not numeric or outside minVal..maxVal (-9999: no bound).
        ''' </summary>
        Private Sub ValidateNumericAreaHelper(ByVal name As String, ByVal firstCol As Integer, ByVal lastCol As Integer, ByVal minVal As Double, ByVal maxVal As Double, ByRef badCells As Collection)
            ' Indexes block_.AllData directly, so it checks whatever the block holds rather than
            ' the live sheet. For an area whose top-left column is 3, firstCol 1 and lastCol 2
            ' check columns 4 and 5 on every row from the area's top to its bottom.
            Dim cpAux As CoordinatePair = coords_(name)
            For i As Integer = cpAux.TopLeft.Row To cpAux.BottomRight.Row
                For j As Integer = cpAux.TopLeft.Col + firstCol To cpAux.TopLeft.Col + lastCol
                    pvUtilities.BadPortfolioNumericInput(block_.AllData(i, j), New XlCoordinate(i, j), badCells, False, minVal, maxVal)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Prepares the cash-flow inputs for a CLO run. RDR and RRR are copied from the rating
        ''' table into the input area, and the cure rate and each present tier are zeroed. Time to
        ''' recovery and the year-one haircuts are blanked, and the CPR cases fall back to 0 when
        ''' unreadable. It only reloads the block; putting values on the sheet is left to a later
        ''' Publish.
        ''' </summary>
        Public Sub ReadStaticXMLCLO(ByRef xmlInput As IOData)

            Dim cpAux As CoordinatePair
            Dim cpAux2 As CoordinatePair
            ' Cells this method does not assign go back to MyBase.Refresh as RefreshCacheHelper
            ' returned them.
            Dim data(,) As Object = RefreshCacheHelper(coords_, topLeft_)

            Dim dict As New Dictionary(Of String, Integer)
            ' The map's values are row offsets within an area. Every lookup below trims and
            ' lower-cases the label first, and a label missing from the map is skipped.
            dict = GlobalData.ValidationData.Instance().GetMapRatingToIndex()


            ''Output Rating Notches
            cpAux = coords_("CFI_InputRDR")
            cpAux2 = coords_("Notes_RatingStart")

            ' Copies DistanceX + 1 rows: row i's RDR (column +1 of the rating table) goes to the
            ' first column of CFI_InputRDR, and its RRR (column +2) goes to the column beside it.
            ' The source is the same array, so the rating table must already hold results when
            ' this runs.
            For i As Integer = 0 To cpAux.DistanceX

                data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = data(cpAux2.TopLeft.Row + i, cpAux2.TopLeft.Col + 1)
                data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 1) = data(cpAux2.TopLeft.Row + i, cpAux2.TopLeft.Col + 2)
            Next

            cpAux = coords_("CFI_CureRate")
            data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = 0

            Dim j As Integer = 0
            Dim k As Integer = 0

            Dim dec As Decimal

            j = 0
            cpAux = coords_("CFI_CRTiers")
            ' The positional form fills rows 0, 1, 2 … in order, one per non-null entry, and
            ' writes 0 instead of the XML value. The rating-keyed form zeroes the row the map
            ' gives for each known label. With neither form present, the tier cells stay as they
            ' are.
            If xmlInput.OutCashflowModel IsNot Nothing AndAlso xmlInput.OutCashflowModel.CFI_CureRateTiering IsNot Nothing Then
                If xmlInput.OutCashflowModel.CFI_CureRateTiering.CFI_CRTiers IsNot Nothing Then
                    For Each d As TyDec In xmlInput.OutCashflowModel.CFI_CureRateTiering.CFI_CRTiers  ' Now fails if one is missing, but maybe not the best solution
                        If d Is Nothing Then Continue For
                        data(cpAux.TopLeft.Row + j, cpAux.TopLeft.Col) = 0
                        j += 1
                    Next
                End If
            ElseIf xmlInput.OutCashflowModel IsNot Nothing AndAlso xmlInput.OutCashflowModel.CFIn_CureRateTiering IsNot Nothing Then
                With xmlInput.OutCashflowModel.CFIn_CureRateTiering

                    k = 0
                    cpAux = coords_("CFI_CRTiers")
                    If .CFIn_CRTiers IsNot Nothing Then
                        For Each p As SISPair In .CFIn_CRTiers
                            If p.s Is Nothing Then Continue For

                            If dict.TryGetValue(Trim(p.s.ToLower), k) Then
                                data(cpAux.TopLeft.Row + k, cpAux.TopLeft.Col) = 0
                            End If
                        Next
                    End If

                End With

            End If

            cpAux = coords_("CFI_Time_To_Recovery")
            ' Set to Nothing rather than 0. Validate with isCLO True checks only the rating table,
            ' so these blanks do not fail validation for this run.
            data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = Nothing

            cpAux = coords_("CFI_DTVYearOneHC_Stress1")
            data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = Nothing

            cpAux = coords_("CFI_DTVYearOneHC_Stress2")
            data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = Nothing

            ' GetObjectDec reads the area's first cell, and only when that read fails is the cell
            ' given 0; the decimal read is not used.
            If Not GetObjectDec("CFI_CPRAss_BaseCase", dec, 0, 0) Then
                cpAux = coords_("CFI_CPRAss_BaseCase")
                data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = 0
            End If
            If Not GetObjectDec("CFI_CPRAss_StressedCase", dec, 0, 0) Then
                cpAux = coords_("CFI_CPRAss_StressedCase")
                data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = 0
            End If

            ' Both compression fields are 0 for a CLO run, and WriteToXML emits these values.
            WAC_Comp_Prepay = 0
            WAC_Comp_Default = 0

            ' Loads the array into the block; nothing reaches the sheet until Publish.
            MyBase.Refresh(data)

        End Sub
        ''' <summary>
        ''' Prepares the cash-flow inputs for an SME run. After the same RDR/RRR copy as the CLO
        ''' variant, it takes the cure rate, tiers, time to recovery, year-one haircuts and CPR
        ''' cases from OutCashflowModel wherever each element is present. Cells whose element is
        ''' missing keep their values. The compression fields become 0 and 1 only when
        ''' OutCashflowModel exists; otherwise they keep earlier values.
        ''' </summary>
        Public Sub ReadStaticXMLSME(ByRef xmlInput As IOData)

            Dim cpAux As CoordinatePair
            Dim cpAux2 As CoordinatePair
            Dim data(,) As Object = RefreshCacheHelper(coords_, topLeft_)


            Dim dict As New Dictionary(Of String, Integer)
            dict = GlobalData.ValidationData.Instance().GetMapRatingToIndex()


            ''Output Rating Notches
            cpAux = coords_("CFI_InputRDR")
            cpAux2 = coords_("Notes_RatingStart")


            For i As Integer = 0 To cpAux.DistanceX

                ' Same copy as in ReadStaticXMLCLO, so the rating table must be filled beforehand.
                data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = data(cpAux2.TopLeft.Row + i, cpAux2.TopLeft.Col + 1)
                data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 1) = data(cpAux2.TopLeft.Row + i, cpAux2.TopLeft.Col + 2)
            Next

            If xmlInput.OutCashflowModel IsNot Nothing Then
                With xmlInput.OutCashflowModel
                    If .CFI_Para IsNot Nothing AndAlso .CFI_Para.CFI_CuredRDRMult IsNot Nothing AndAlso .CFI_Para.CFI_CuredRDRMult.CFI_CureRate IsNot Nothing Then
                        cpAux = coords_("CFI_CureRate")
                        data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = .CFI_Para.CFI_CuredRDRMult.CFI_CureRate.v
                    End If

                    Dim j As Integer = 0
                    Dim k As Integer = 0

                    j = 0
                    cpAux = coords_("CFI_CRTiers")
                    If .CFI_CureRateTiering IsNot Nothing Then
                        If .CFI_CureRateTiering.CFI_CRTiers IsNot Nothing Then
                            For Each d As TyDec In .CFI_CureRateTiering.CFI_CRTiers  ' Now fails if one is missing, but maybe not the best solution
                                If d Is Nothing Then Continue For
                                ' A null entry is skipped without advancing j, so later tiers move
                                ' up a row: entries 0.1, Nothing, 0.3 land in rows 0 and 1.
                                data(cpAux.TopLeft.Row + j, cpAux.TopLeft.Col) = d.v
                                j += 1
                            Next
                        End If
                    ElseIf .CFIn_CureRateTiering IsNot Nothing Then
                        With .CFIn_CureRateTiering

                            k = 0
                            cpAux = coords_("CFI_CRTiers")
                            If .CFIn_CRTiers IsNot Nothing Then
                                For Each p As SISPair In .CFIn_CRTiers
                                    If p.s Is Nothing Then Continue For

                                    ' The row comes from the rating map rather than the entry's
                                    ' position; if the same rating appears twice, the later value
                                    ' stays.
                                    If dict.TryGetValue(Trim(p.s.ToLower), k) Then
                                        data(cpAux.TopLeft.Row + k, cpAux.TopLeft.Col) = p.v
                                    End If
                                Next
                            End If

                            ' In the SME only file the rest are not present, I guess

                        End With

                    End If
                    If .CFI_Para IsNot Nothing AndAlso .CFI_Para.CFI_Recovery IsNot Nothing AndAlso .CFI_Para.CFI_Recovery.CFI_Time_To_Recovery IsNot Nothing Then
                        cpAux = coords_("CFI_Time_To_Recovery")
                        data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = .CFI_Para.CFI_Recovery.CFI_Time_To_Recovery.v
                    End If


                    If .CFI_Para IsNot Nothing AndAlso .CFI_Para.CFI_DefaultTiming IsNot Nothing Then
                        If .CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress1 IsNot Nothing Then
                            cpAux = coords_("CFI_DTVYearOneHC_Stress1")
                            data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = .CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress1.v
                        End If
                        If .CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress2 IsNot Nothing Then
                            cpAux = coords_("CFI_DTVYearOneHC_Stress2")
                            data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = .CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress2.v
                        End If
                    End If

                    If .CFI_Para IsNot Nothing AndAlso .CFI_Para.CFI_CPRAssumptions IsNot Nothing Then
                        If .CFI_Para.CFI_CPRAssumptions.CFI_Base_Case IsNot Nothing Then
                            cpAux = coords_("CFI_CPRAss_BaseCase")
                            data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = .CFI_Para.CFI_CPRAssumptions.CFI_Base_Case.v
                        End If
                        If .CFI_Para.CFI_CPRAssumptions.CFI_Stressed_Case IsNot Nothing Then
                            cpAux = coords_("CFI_CPRAss_StressedCase")
                            data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = .CFI_Para.CFI_CPRAssumptions.CFI_Stressed_Case.v
                        End If
                    End If

                    WAC_Comp_Prepay = 0
                    WAC_Comp_Default = 1
                End With
            End If

            MyBase.Refresh(data)

        End Sub

        ''' <summary>
        ''' Fills the block from a full simulation result: parameters, the performing and foreclosed
        ''' rating tables, a base default timing vector, portfolio figures and the cash-flow inputs.
        ''' Most cash-flow inputs arrive in one of two forms. Positional CFI_ lists are tried first
        ''' and fill rows in order. Rating-keyed CFIn_ pairs, the form WriteToXML produces, are
        ''' placed through the rating map. Cells with no matching element keep what
        ''' RefreshCacheHelper returned.
        ''' </summary>
        Public Overrides Sub ReadFromXML(ByRef xmlInput As IOData)

            Dim cpAux As CoordinatePair
            Dim data(,) As Object = RefreshCacheHelper(coords_, topLeft_)

            Dim dict As New Dictionary(Of String, Integer)
            dict = GlobalData.ValidationData.Instance().GetMapRatingToIndex()

            ''Parameters

            If xmlInput.Para IsNot Nothing AndAlso xmlInput.Para.TimeStamp IsNot Nothing Then
                cpAux = coords_("SimSumTimeStamp")
                data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.Para.TimeStamp.v
            End If

            If xmlInput.Para IsNot Nothing AndAlso xmlInput.Para.ModelVersion IsNot Nothing Then
                cpAux = coords_("SimSumPCMversion")
                data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.Para.ModelVersion.v
            End If
            If xmlInput.Para IsNot Nothing AndAlso xmlInput.Para.ResiEMEAVersion IsNot Nothing Then
                cpAux = coords_("SimSumResiEMEAversion")
                data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.Para.ResiEMEAVersion.v
            End If

            ''Performing
            Dim i As Integer = 0
            Dim j As Integer = 0

            'Performing and Foreclosed notionals

            If xmlInput.OutRiskMeasures IsNot Nothing Then
                If xmlInput.OutRiskMeasures.Notional IsNot Nothing Then
                    cpAux = coords_("SimSumPerformingNotional")
                    data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.OutRiskMeasures.Notional.v
                End If


                ''Output Rating Notches
                cpAux = coords_("Notes_RatingStart")

                ' One row per non-null RatScenOut, in order. The upper-cased label goes one column
                ' left of the area, then CI, RDR, RRR and RLR go in columns 0 to 3. A row labelled
                ' exactly "MEAN" keeps its CI cell as it was. A null entry does not advance i, so
                ' the next scenario takes its row.
                For Each ros As RatScenOut In xmlInput.OutRiskMeasures.RatScenOut
                    If ros Is Nothing Then Continue For
                    With ros

                        If .Rat IsNot Nothing Then
                            data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col - 1) = UCase(.Rat)
                        End If


                        If .Rat <> "MEAN" Then
                            data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 0) = .CI
                        End If
                        data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 1) = .RDR
                        data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 2) = .RRR
                        data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 3) = .RLR

                    End With
                    i += 1
                Next

            End If
            ' The row counter is reset so the foreclosed table starts at its own first row.
            i = 0

            ' Same row layout as the performing table, written at Foreclosed_Ratings_Start.
            If xmlInput.ForeclosedOutRiskMeasures IsNot Nothing Then
                If xmlInput.ForeclosedOutRiskMeasures.Notional IsNot Nothing Then
                    cpAux = coords_("SimSumForeclosedNotional")
                    data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.ForeclosedOutRiskMeasures.Notional.v
                End If


                ''Output Rating Notches
                cpAux = coords_("Foreclosed_Ratings_Start")

                For Each ros As RatScenOut In xmlInput.ForeclosedOutRiskMeasures.RatScenOut
                    If ros Is Nothing Then Continue For
                    With ros

                        If .Rat IsNot Nothing Then
                            data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col - 1) = UCase(.Rat)
                        End If


                        If .Rat <> "MEAN" Then
                            data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 0) = .CI
                        End If
                        data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 1) = .RDR
                        data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 2) = .RRR
                        data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 3) = .RLR

                    End With
                    i += 1
                Next

            End If
            i = 0
            ' Default Timing Vector . Continuous updating...
            Dim sum As Double = 0
            Dim sumHC As Double = 0
            cpAux = coords_("CFI_DTVStart")
            ' Fills the base default timing columns of CFI_DTVStart, one row per non-null pair; i
            ' advances only on those pairs.
            If xmlInput.OutDefaultTiming IsNot Nothing Then
                For Each d As Pair In xmlInput.OutDefaultTiming
                    If d Is Nothing Then Continue For

                    ' The base and both stresses share one month value, (d.i - 1) * 12, so d.i = 3
                    ' puts 24 in columns 0, 2 and 4.
                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 0) = (d.i - 1) * 12
                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 2) = (d.i - 1) * 12
                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 4) = (d.i - 1) * 12

                    ' Row 0 takes only its month here; its value cell is set after the loop as the
                    ' remainder.
                    If i = 0 Then
                        i += 1
                        Continue For
                    End If

                    ' Values at or below 0.01 are written as 0 and left out of sum, so the
                    ' remainder in row 0 absorbs them.
                    If CDbl(d.v) > 0.01 Then
                        data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 1) = d.v
                        sum += CDbl(d.v)
                    Else
                        data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + 1) = 0
                    End If
                    i += 1
                    ' Leaving once i passes 18 limits the vector to rows 0 to 18.
                    If i > 18 Then Exit For
                Next

                ' Row 0 gets 1 minus the written values, so column 1 sums to 1. For example, later
                ' values 0.3, 0.2 and 0.005 become 0.3, 0.2 and 0, and row 0 gets 0.5. With only
                ' the first pair present, row 0 gets 1; with no non-null pair, row 0 is left
                ' alone.
                If i > 0 Then
                    data(cpAux.TopLeft.Row, cpAux.TopLeft.Col + 1) = 1 - sum
                End If
                ' sumHC = 1 starts the CFI_DefaultTimingVector loop one element later. When this
                ' vector exists, the positional base element is skipped and the base columns keep
                ' the values written here.
                sumHC = 1
            End If
            If Not xmlInput.OutPortfolioProps Is Nothing Then


                ' Foreclosed Total: need to be careful 
                cpAux = coords_("CFI_Foreclosed")
                ' The foreclosed share comes from the first portfolio with a nonzero Foreclosed
                ' value, checked in the order All, ABS, Corp, CorpSME, PF. It goes to the top row,
                ' rightmost column of CFI_Foreclosed; if every one is zero or missing, the cell is
                ' untouched.
                If Not xmlInput.OutPortfolioProps.PtflAll Is Nothing AndAlso
                       xmlInput.OutPortfolioProps.PtflAll.Foreclosed <> 0 Then
                    data(cpAux.TopLeft.Row, cpAux.BottomRight.Col) = xmlInput.OutPortfolioProps.PtflAll.Foreclosed


                ElseIf Not xmlInput.OutPortfolioProps.PtflABS Is Nothing AndAlso
                       xmlInput.OutPortfolioProps.PtflABS.Foreclosed <> 0 Then
                    data(cpAux.TopLeft.Row, cpAux.BottomRight.Col) = xmlInput.OutPortfolioProps.PtflABS.Foreclosed

                ElseIf Not xmlInput.OutPortfolioProps.PtflCorp Is Nothing AndAlso
                       xmlInput.OutPortfolioProps.PtflCorp.Foreclosed <> 0 Then
                    data(cpAux.TopLeft.Row, cpAux.BottomRight.Col) = xmlInput.OutPortfolioProps.PtflCorp.Foreclosed

                ElseIf Not xmlInput.OutPortfolioProps.PtflCorpSME Is Nothing AndAlso
                       xmlInput.OutPortfolioProps.PtflCorpSME.Foreclosed <> 0 Then
                    data(cpAux.TopLeft.Row, cpAux.BottomRight.Col) = xmlInput.OutPortfolioProps.PtflCorpSME.Foreclosed

                ElseIf Not xmlInput.OutPortfolioProps.PtflPF Is Nothing AndAlso
                       xmlInput.OutPortfolioProps.PtflPF.Foreclosed <> 0 Then
                    data(cpAux.TopLeft.Row, cpAux.BottomRight.Col) = xmlInput.OutPortfolioProps.PtflPF.Foreclosed
                End If


                ' Unlike the foreclosed share, WADeli12Plus is written whenever the CorpSME
                ' portfolio exists, zero included.
                If Not xmlInput.OutPortfolioProps.PtflCorpSME Is Nothing Then

                    cpAux = coords_("CFI_WAGrtr12m_Deli")
                    data(cpAux.TopLeft.Row, cpAux.BottomRight.Col) = xmlInput.OutPortfolioProps.PtflCorpSME.WADeli12Plus

                End If
            End If
            If xmlInput.OutCashflowModel IsNot Nothing Then
                If xmlInput.OutCashflowModel.CFI_Para IsNot Nothing AndAlso xmlInput.OutCashflowModel.CFI_Para.CFI_CuredRDRMult IsNot Nothing AndAlso xmlInput.OutCashflowModel.CFI_Para.CFI_CuredRDRMult.CFI_CureRate IsNot Nothing Then
                    cpAux = coords_("CFI_CureRate")
                    data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.OutCashflowModel.CFI_Para.CFI_CuredRDRMult.CFI_CureRate.v
                End If


                ' Positional form: each of the four lists fills its area's first column from row
                ' 0; i is reset for each list, and null entries take no row.
                i = 0
                If xmlInput.OutCashflowModel.CFI_CureRateTiering IsNot Nothing Then
                    cpAux = coords_("CFI_InputRDR")
                    If xmlInput.OutCashflowModel.CFI_CureRateTiering.CFI_InputRDR IsNot Nothing Then
                        For Each d As TyDec In xmlInput.OutCashflowModel.CFI_CureRateTiering.CFI_InputRDR
                            If d Is Nothing Then Continue For
                            data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = d.v
                            i += 1
                        Next
                    End If

                    i = 0
                    cpAux = coords_("CFI_InputRRR")
                    If xmlInput.OutCashflowModel.CFI_CureRateTiering.CFI_InputRRR IsNot Nothing Then
                        For Each d As TyDec In xmlInput.OutCashflowModel.CFI_CureRateTiering.CFI_InputRRR
                            If d Is Nothing Then Continue For
                            data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = d.v
                            i += 1
                        Next
                    End If

                    i = 0
                    cpAux = coords_("CFI_CRTiers")
                    If xmlInput.OutCashflowModel.CFI_CureRateTiering.CFI_CRTiers IsNot Nothing Then
                        For Each d As TyDec In xmlInput.OutCashflowModel.CFI_CureRateTiering.CFI_CRTiers  ' Now fails if one is missing, but maybe not the best solution
                            If d Is Nothing Then Continue For
                            data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = d.v
                            i += 1
                        Next
                    End If

                    i = 0
                    cpAux = coords_("CFI_CuredRDR")
                    If xmlInput.OutCashflowModel.CFI_CureRateTiering.CFI_CuredRDR IsNot Nothing Then
                        For Each d As TyDec In xmlInput.OutCashflowModel.CFI_CureRateTiering.CFI_CuredRDR
                            If d Is Nothing Then Continue For
                            data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = d.v
                            i += 1
                        Next
                    End If


                ElseIf xmlInput.OutCashflowModel.CFIn_CureRateTiering IsNot Nothing Then
                    ' Rating-keyed form: each pair's label picks the row through the map, so pairs
                    ' may arrive in any order; missing or unknown labels are skipped.
                    With xmlInput.OutCashflowModel.CFIn_CureRateTiering
                        cpAux = coords_("CFI_InputRDR")
                        If .CFIn_InputRDR IsNot Nothing Then
                            For Each p As SISPair In .CFIn_InputRDR
                                If p.s Is Nothing Then Continue For

                                If dict.TryGetValue(Trim(p.s.ToLower), i) Then
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = p.v
                                End If
                            Next
                        End If
                        cpAux = coords_("CFI_InputRRR")
                        If .CFIn_InputRRR IsNot Nothing Then
                            For Each p As SISPair In .CFIn_InputRRR
                                If p.s Is Nothing Then Continue For

                                If dict.TryGetValue(Trim(p.s.ToLower), i) Then
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = p.v
                                End If
                            Next
                        End If

                        i = 0
                        cpAux = coords_("CFI_CRTiers")
                        If .CFIn_CRTiers IsNot Nothing Then
                            For Each p As SISPair In .CFIn_CRTiers
                                If p.s Is Nothing Then Continue For

                                If dict.TryGetValue(Trim(p.s.ToLower), i) Then
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = p.v
                                End If
                            Next
                        End If

                        i = 0
                        cpAux = coords_("CFI_CuredRDR")
                        If .CFIn_CuredRDR IsNot Nothing Then
                            For Each p As SISPair In .CFIn_CuredRDR
                                If p.s Is Nothing Then Continue For

                                If dict.TryGetValue(Trim(p.s.ToLower), i) Then
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = p.v
                                End If
                            Next
                        End If

                    End With
                End If

                If xmlInput.OutCashflowModel.CFI_Para IsNot Nothing AndAlso xmlInput.OutCashflowModel.CFI_Para.CFI_Recovery IsNot Nothing AndAlso xmlInput.OutCashflowModel.CFI_Para.CFI_Recovery.CFI_Time_To_Recovery IsNot Nothing Then
                    cpAux = coords_("CFI_Time_To_Recovery")
                    data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.OutCashflowModel.CFI_Para.CFI_Recovery.CFI_Time_To_Recovery.v
                End If

                ' Positional recovery vector: each CFI_Time element with a vector takes the next
                ' column j and fills rows from 0; elements without one take no column.
                j = 0
                cpAux = coords_("CFI_RecVectorStart")
                If xmlInput.OutCashflowModel.CFI_RecoveryVector IsNot Nothing Then
                    For Each t As IODataOutCashflowModelCFI_RecoveryVectorCFI_Time In xmlInput.OutCashflowModel.CFI_RecoveryVector.CFI_Time
                        i = 0
                        If t.CFI_RecoveryVector IsNot Nothing Then
                            For Each d As TyDec In t.CFI_RecoveryVector
                                If d Is Nothing Then Continue For
                                data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + j) = d.v
                                i += 1
                            Next
                            j += 1
                        End If
                    Next
                ElseIf xmlInput.OutCashflowModel.CFIn_RecoveryVector IsNot Nothing Then
                    ' Rating-keyed form: the label picks the row, and ss, parsed with CInt, picks
                    ' the column, matching the column number WriteToXML stores in ss. Both s and
                    ' ss must be non-null, and CInt throws on text that is not a number.
                    For Each p As SISPair In xmlInput.OutCashflowModel.CFIn_RecoveryVector.CFIn_WARR
                        If p.s IsNot Nothing And p.ss IsNot Nothing Then
                            If dict.TryGetValue(Trim(p.s.ToLower), i) Then
                                j = CInt(p.ss)
                                data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + j) = p.v
                            End If
                        End If
                    Next
                End If

                ' Recovery lags use the same two forms as the recovery vector, written at
                ' CFI_RecLagStart.
                j = 0
                cpAux = coords_("CFI_RecLagStart")
                If xmlInput.OutCashflowModel.CFI_RecoveryVector IsNot Nothing Then
                    For Each t As IODataOutCashflowModelCFI_RecoveryVectorCFI_Time In xmlInput.OutCashflowModel.CFI_RecoveryVector.CFI_Time
                        i = 0
                        If t.CFI_RecoveryLag IsNot Nothing Then
                            For Each d As TyDec In t.CFI_RecoveryLag
                                If d Is Nothing Then Continue For
                                data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + j) = d.v
                                i += 1
                            Next
                            j += 1
                        End If
                    Next
                ElseIf xmlInput.OutCashflowModel.CFIn_RecoveryVector IsNot Nothing Then
                    For Each p As SISPair In xmlInput.OutCashflowModel.CFIn_RecoveryVector.CFIn_Time
                        If p.s IsNot Nothing And p.ss IsNot Nothing Then
                            If dict.TryGetValue(Trim(p.s.ToLower), i) Then
                                j = CInt(p.ss)
                                ' Lag values in this form are stored as integers; CInt rounds
                                ' halves to the even integer, so 2.5 becomes 2.
                                data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + j) = CInt(p.v)
                            End If
                        End If
                    Next
                End If

                If xmlInput.OutCashflowModel.CFI_Para IsNot Nothing AndAlso xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming IsNot Nothing Then

                    If xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress1 IsNot Nothing Then
                        cpAux = coords_("CFI_DTVYearOneHC_Stress1")
                        data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress1.v
                    End If
                    If xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress2 IsNot Nothing Then
                        cpAux = coords_("CFI_DTVYearOneHC_Stress2")
                        data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress2.v
                    End If
                End If

                ' Default Timing Vector
                cpAux = coords_("CFI_DTVStart")
                With xmlInput.OutCashflowModel

                    If .CFI_DefaultTimingVector IsNot Nothing Then
                        ' The element at index i fills month column i * 2 and percentage column i
                        ' * 2 + 1, so indexes 0, 1 and 2 land in the base, Stress1 and Stress2
                        ' column pairs. Month j goes to row j, and each percentage is read at the
                        ' same index as its month.
                        For i = (.CFI_DefaultTimingVector.GetLowerBound(0) + sumHC) To .CFI_DefaultTimingVector.GetUpperBound(0)

                            If .CFI_DefaultTimingVector(i) IsNot Nothing AndAlso
                               .CFI_DefaultTimingVector(i).CFI_Months IsNot Nothing Then
                                For j = .CFI_DefaultTimingVector(i).CFI_Months.GetLowerBound(0) To .CFI_DefaultTimingVector(i).CFI_Months.GetUpperBound(0)

                                    If .CFI_DefaultTimingVector(i).CFI_Months(j) IsNot Nothing Then
                                        data(cpAux.TopLeft.Row + j, cpAux.TopLeft.Col + i * 2) = .CFI_DefaultTimingVector(i).CFI_Months(j).v
                                    End If
                                    If Not .CFI_DefaultTimingVector(i).CFI_PrctOfDefaults Is Nothing AndAlso
                                            .CFI_DefaultTimingVector(i).CFI_PrctOfDefaults(j) IsNot Nothing Then
                                        data(cpAux.TopLeft.Row + j, cpAux.TopLeft.Col + i * 2 + 1) = .CFI_DefaultTimingVector(i).CFI_PrctOfDefaults(j).v
                                    End If
                                Next
                            End If
                        Next
                        'Needed in ImportDataSummaryOld
                    ElseIf Not .CFIn_DefaultTimingVector Is Nothing Then
                        ' Keyed form: s holds a row index as text, which picks the row in each
                        ' value area and is also written as the entry in the matching months area.
                        ' WriteToXML sets s to the row number, so after a round trip the months
                        ' areas hold 0, 1, 2 ….
                        With .CFIn_DefaultTimingVector

                            If Not .CFIn_DTVStress Is Nothing Then
                                For Each p As SISPair In .CFIn_DTVStress
                                    If p.s Is Nothing Then Continue For
                                    i = CInt(p.s)

                                    cpAux = coords_("CFI_DTV_Base")
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = p.v

                                    cpAux = coords_("CFI_DTV_BaseMonths")
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = CInt(p.s)
                                Next
                            End If

                            If Not .CFIn_DTVStress1 Is Nothing Then
                                For Each p As SISPair In .CFIn_DTVStress1
                                    If p.s Is Nothing Then Continue For
                                    i = CInt(p.s)

                                    cpAux = coords_("CFI_DTV_Stress1")
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = p.v

                                    cpAux = coords_("CFI_DTV_Stress1Months")
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = CInt(p.s)
                                Next
                            End If

                            If Not .CFIn_DTVStress2 Is Nothing Then
                                cpAux = coords_("CFI_DTV_Stress2")
                                For Each p As SISPair In .CFIn_DTVStress2
                                    If p.s Is Nothing Then Continue For
                                    i = CInt(p.s)

                                    cpAux = coords_("CFI_DTV_Stress2")
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = p.v

                                    cpAux = coords_("CFI_DTV_Stress2Months")
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col) = CInt(p.s)

                                Next
                            End If

                        End With
                    End If

                End With

                If xmlInput.OutCashflowModel.CFI_Para IsNot Nothing AndAlso xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions IsNot Nothing Then

                    If xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions.CFI_Base_Case IsNot Nothing Then
                        cpAux = coords_("CFI_CPRAss_BaseCase")
                        data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions.CFI_Base_Case.v
                    End If
                    If xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions.CFI_Stressed_Case IsNot Nothing Then
                        cpAux = coords_("CFI_CPRAss_StressedCase")
                        data(cpAux.TopLeft.Row, cpAux.TopLeft.Col) = xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions.CFI_Stressed_Case.v
                    End If

                End If

                ' Positional high prepayments: element j fills column j, and its entries fill rows
                ' by index. The rating-keyed form fills only the first column, at the row the map
                ' gives for each label.
                With xmlInput.OutCashflowModel
                    cpAux = coords_("CFI_HighPrepayments")
                    If Not .CFI_PrepaymentsHighLow Is Nothing Then
                        For j = .CFI_PrepaymentsHighLow.GetLowerBound(0) To .CFI_PrepaymentsHighLow.GetUpperBound(0)
                            If Not .CFI_PrepaymentsHighLow(j).CFI_PrepaymentsHigh Is Nothing Then
                                For i = .CFI_PrepaymentsHighLow(j).CFI_PrepaymentsHigh.GetLowerBound(0) To .CFI_PrepaymentsHighLow(j).CFI_PrepaymentsHigh.GetUpperBound(0)
                                    data(cpAux.TopLeft.Row + i, cpAux.TopLeft.Col + j) = .CFI_PrepaymentsHighLow(j).CFI_PrepaymentsHigh(i).v
                                Next
                            End If
                        Next
                    ElseIf Not .CFIn_PrepaymentsHigh Is Nothing Then

                        For Each o As SISPair In .CFIn_PrepaymentsHigh
                            If Not o.s Is Nothing AndAlso
                                dict.TryGetValue(Trim(o.s.ToLower), j) Then

                                data(cpAux.TopLeft.Row + j, cpAux.TopLeft.Col) = o.v

                            End If
                        Next
                    End If
                End With

                ' The compression fields change only when CFI_Para carries them; otherwise they
                ' keep what an earlier read set.
                If Not xmlInput.OutCashflowModel.CFI_Para Is Nothing Then
                    With xmlInput.OutCashflowModel.CFI_Para
                        If Not .WACCompressionPrepayment Is Nothing Then
                            WAC_Comp_Prepay = .WACCompressionPrepayment.v
                        End If
                        If Not .WACCompressionDefaults Is Nothing Then
                            WAC_Comp_Default = .WACCompressionDefaults.v
                        End If
                    End With
                End If
            End If
            ' Loads the array into the block; Initialise publishes it afterwards.
            MyBase.Refresh(data)
        End Sub
        ''' <summary>
        ''' Writes the block's cells back into xmlInput, creating each missing container and reusing
        ''' existing ones. Rating tables and keyed lists replace the arrays already there. Single
        ''' values are set only when their cell reads as a number or string, so an unreadable cell
        ''' leaves the old XML value. Cash-flow lists are emitted in the rating-keyed CFIn_ form;
        ''' positional CFI_ members already in xmlInput are left as they are, and ReadFromXML tries
        ''' those first.
        ''' </summary>
        Public Overrides Sub WriteToXML(ByRef xmlInput As IOData)

            ''Parameters
            Dim strAux As String = ""
            Dim decAux As Decimal = Nothing

            If xmlInput.Para Is Nothing Then
                xmlInput.Para = New IODataPara
            End If

            'Model Version
            If GetObjectStr("SimSumTimeStamp", strAux, 0, 0) Then
                If xmlInput.Para.TimeStamp Is Nothing Then
                    xmlInput.Para.TimeStamp = New TyStr
                End If
                xmlInput.Para.TimeStamp.v = strAux
            End If

            If GetObjectStr("SimSumPCMversion", strAux, 0, 0) Then
                If xmlInput.Para.ModelVersion Is Nothing Then
                    xmlInput.Para.ModelVersion = New TyStr
                End If
                xmlInput.Para.ModelVersion.v = strAux
            End If

            If GetObjectStr("SimSumResiEMEAversion", strAux, 0, 0) Then
                If xmlInput.Para.ResiEMEAVersion Is Nothing Then
                    xmlInput.Para.ResiEMEAVersion = New TyStr
                End If
                xmlInput.Para.ResiEMEAVersion.v = strAux
            End If


            ''Rating scenarios            
            Dim cpAux As CoordinatePair
            Dim i As Integer
            Dim col As Integer
            Dim row As Integer

            cpAux = coords_("Notes_RatingStart")
            col = cpAux.BottomRight.Col - cpAux.TopLeft.Col + 1
            ' The scenario count is BottomRight.Row - TopLeft.Row + 1, so an area over rows 10 to
            ' 29 gives 20 scenarios.
            row = cpAux.BottomRight.Row - cpAux.TopLeft.Row + 1

            ' One RatScenOut per row, read from the layout ReadFromXML writes: the label from
            ' column -1, then CI, RDR, RRR and RLR from columns 0 to 3. Fields whose cells cannot
            ' be read keep their defaults.
            Dim ros(0 To row - 1) As RatScenOut
            For i = 0 To row - 1
                ros(i) = New RatScenOut

                If GetObjectStr("Notes_RatingStart", strAux, i, -1) Then
                    ros(i).Rat = strAux
                End If

                If GetObjectDec("Notes_RatingStart", decAux, i, 0) Then
                    ros(i).CI = decAux
                End If
                If GetObjectDec("Notes_RatingStart", decAux, i, 1) Then
                    ros(i).RDR = decAux
                End If
                If GetObjectDec("Notes_RatingStart", decAux, i, 2) Then
                    ros(i).RRR = decAux
                End If
                If GetObjectDec("Notes_RatingStart", decAux, i, 3) Then
                    ros(i).RLR = decAux
                End If

            Next
            If xmlInput.OutRiskMeasures Is Nothing Then
                xmlInput.OutRiskMeasures = New IODataOutRiskMeasures
            End If
            ' The new array replaces any previous performing scenarios.
            xmlInput.OutRiskMeasures.RatScenOut = ros

            ' Foreclosed
            cpAux = coords_("Foreclosed_Ratings_Start")
            col = cpAux.BottomRight.Col - cpAux.TopLeft.Col + 1
            row = cpAux.BottomRight.Row - cpAux.TopLeft.Row + 1

            ' The foreclosed table is rebuilt the same way and replaces ForeclosedOutRiskMeasures'
            ' scenarios.
            Dim ros2(0 To row - 1) As RatScenOut

            For i = 0 To row - 1
                ros2(i) = New RatScenOut

                If GetObjectStr("Foreclosed_Ratings_Start", strAux, i, -1) Then
                    ros2(i).Rat = strAux
                End If

                If GetObjectDec("Foreclosed_Ratings_Start", decAux, i, 0) Then
                    ros2(i).CI = decAux
                End If
                If GetObjectDec("Foreclosed_Ratings_Start", decAux, i, 1) Then
                    ros2(i).RDR = decAux
                End If
                If GetObjectDec("Foreclosed_Ratings_Start", decAux, i, 2) Then
                    ros2(i).RRR = decAux
                End If
                If GetObjectDec("Foreclosed_Ratings_Start", decAux, i, 3) Then
                    ros2(i).RLR = decAux
                End If

            Next


            If xmlInput.ForeclosedOutRiskMeasures Is Nothing Then
                xmlInput.ForeclosedOutRiskMeasures = New IODataForeclosedOutRiskMeasures
            End If
            xmlInput.ForeclosedOutRiskMeasures.RatScenOut = ros2


            ''Risk measures
            If GetObjectDec("SimSumPerformingNotional", decAux, 0, 0) Then
                ' OutRiskMeasures was created above if missing, so only Notional itself may need
                ' creating; the same holds for the foreclosed notional below.
                If xmlInput.OutRiskMeasures.Notional Is Nothing Then
                    xmlInput.OutRiskMeasures.Notional = New TyDec
                End If
                xmlInput.OutRiskMeasures.Notional.v = decAux
            End If

            If GetObjectDec("SimSumForeclosedNotional", decAux, 0, 0) Then
                If xmlInput.ForeclosedOutRiskMeasures.Notional Is Nothing Then
                    xmlInput.ForeclosedOutRiskMeasures.Notional = New TyDec
                End If
                xmlInput.ForeclosedOutRiskMeasures.Notional.v = decAux
            End If
            ' OutPortfolioProps is replaced by a fresh object here, so afterwards it carries only
            ' PtflAll.Foreclosed and PtflCorpSME.WADeli12Plus as set at the end.
            xmlInput.OutPortfolioProps = New IODataOutPortfolioProps

            If xmlInput.OutCashflowModel Is Nothing Then
                xmlInput.OutCashflowModel = New IODataOutCashflowModel
            End If
            If xmlInput.OutCashflowModel.CFI_Para Is Nothing Then
                xmlInput.OutCashflowModel.CFI_Para = New IODataOutCashflowModelCFI_Para
            End If

            If xmlInput.OutCashflowModel.CFI_Para.CFI_CuredRDRMult Is Nothing Then
                xmlInput.OutCashflowModel.CFI_Para.CFI_CuredRDRMult = New IODataOutCashflowModelCFI_ParaCFI_CuredRDRMult
            End If
            ' The cure rate object is recreated only when the cell reads as a number; otherwise
            ' any existing value stays.
            If GetObjectDec("CFI_CureRate", decAux, 0, 0) Then
                xmlInput.OutCashflowModel.CFI_Para.CFI_CuredRDRMult.CFI_CureRate = New TyDec
                xmlInput.OutCashflowModel.CFI_Para.CFI_CuredRDRMult.CFI_CureRate.v = decAux
            End If

            Dim incr As Integer


            cpAux = coords_("CFI_CRTiers")
            ' incr is the area's last row offset, so the array has incr + 1 slots: an area over
            ' rows 20 to 29 gives p(0 To 9). Rows whose cell does not read stay Nothing.
            incr = cpAux.BottomRight.Row - cpAux.TopLeft.Row

            Dim p(0 To incr) As SISPair

            For i = 0 To incr
                If GetObjectDec("CFI_CRTiers", decAux, i, 0) Then
                    ' Tier rows are labelled with the rating beside CFI_InputRDR on the same row,
                    ' so the rating map in ReadFromXML puts each tier back on its label's row.
                    GetObjectStr("CFI_InputRDR", strAux, i, -1)
                    p(i) = New SISPair
                    p(i).s = strAux
                    p(i).v = decAux
                End If
            Next



            cpAux = coords_("CFI_InputRDR")
            incr = cpAux.BottomRight.Row - cpAux.TopLeft.Row

            Dim pIn(0 To incr) As SISPair

            For i = 0 To incr
                If GetObjectDec("CFI_InputRDR", decAux, i, 0) Then
                    GetObjectStr("CFI_InputRDR", strAux, i, -1)
                    pIn(i) = New SISPair
                    pIn(i).v = decAux
                    pIn(i).s = strAux
                End If
            Next


            cpAux = coords_("CFI_InputRRR")
            incr = cpAux.BottomRight.Row - cpAux.TopLeft.Row

            Dim pOut(0 To incr) As SISPair

            For i = 0 To incr
                If GetObjectDec("CFI_InputRRR", decAux, i, 0) Then
                    ' RRR and, below, cured RDR also take their labels from CFI_InputRDR's label
                    ' column, so all four lists share one set of row keys.
                    GetObjectStr("CFI_InputRDR", strAux, i, -1)
                    pOut(i) = New SISPair
                    pOut(i).v = decAux
                    pOut(i).s = strAux
                End If
            Next


            cpAux = coords_("CFI_CuredRDR")
            incr = cpAux.BottomRight.Row - cpAux.TopLeft.Row

            Dim pOut2(0 To incr) As SISPair

            For i = 0 To incr
                If GetObjectDec("CFI_CuredRDR", decAux, i, 0) Then
                    GetObjectStr("CFI_InputRDR", strAux, i, -1)
                    pOut2(i) = New SISPair
                    pOut2(i).v = decAux
                    pOut2(i).s = strAux
                End If
            Next

            If xmlInput.OutCashflowModel.CFIn_CureRateTiering Is Nothing Then
                xmlInput.OutCashflowModel.CFIn_CureRateTiering = New IODataOutCashflowModelCFIn_CureRateTiering
            End If

            ' The four arrays replace any earlier keyed tiering lists.
            xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_InputRDR = pIn
            xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_InputRRR = pOut
            xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_CRTiers = p
            xmlInput.OutCashflowModel.CFIn_CureRateTiering.CFIn_CuredRDR = pOut2




            If xmlInput.OutCashflowModel.CFI_Para.CFI_Recovery Is Nothing Then
                xmlInput.OutCashflowModel.CFI_Para.CFI_Recovery = New IODataOutCashflowModelCFI_ParaCFI_Recovery
            End If
            If GetObjectDec("CFI_Time_To_Recovery", decAux, 0, 0) Then
                xmlInput.OutCashflowModel.CFI_Para.CFI_Recovery.CFI_Time_To_Recovery = New TyDec
                xmlInput.OutCashflowModel.CFI_Para.CFI_Recovery.CFI_Time_To_Recovery.v = decAux
            End If
            Dim k As Long
            Dim j As Integer

            ''CFIn_RecoveryVector
            Dim cpAux2 As CoordinatePair
            cpAux = coords_("CFI_RecVectorStart")
            cpAux2 = coords_("CFI_RecLagStart")

            ' Both vectors are sized from the CFI_RecLagStart area and flattened column by column
            ' with k = j * (incr + 1) + i; with 10 rows, column 1 and row 3 give k = 13. Each
            ' entry is labelled from column -1, and ss records j as text, which ReadFromXML parses
            ' back into the column.
            incr = cpAux2.BottomRight.Row - cpAux2.TopLeft.Row
            col = cpAux2.BottomRight.Col - cpAux2.TopLeft.Col
            k = (incr + 1) * (col + 1)

            Dim pOut3(0 To k) As SISPair
            Dim pOut4(0 To k) As SISPair

            For j = 0 To col
                For i = 0 To incr
                    k = j * (incr + 1) + i

                    If GetObjectDec("CFI_RecVectorStart", decAux, i, j) Then
                        GetObjectStr("CFI_RecVectorStart", strAux, i, -1)
                        pOut3(k) = New SISPair
                        pOut3(k).v = decAux
                        pOut3(k).s = strAux
                        pOut3(k).ss = CStr(j)
                    End If
                    If GetObjectDec("CFI_RecLagStart", decAux, i, j) Then
                        GetObjectStr("CFI_RecLagStart", strAux, i, -1)
                        pOut4(k) = New SISPair
                        pOut4(k).v = decAux
                        pOut4(k).s = strAux
                        pOut4(k).ss = CStr(j)
                    End If
                Next
            Next
            If xmlInput.OutCashflowModel.CFIn_RecoveryVector Is Nothing Then
                xmlInput.OutCashflowModel.CFIn_RecoveryVector = New IODataOutCashflowModelCFIn_RecoveryVector
            End If
            xmlInput.OutCashflowModel.CFIn_RecoveryVector.CFIn_Time = pOut4
            xmlInput.OutCashflowModel.CFIn_RecoveryVector.CFIn_WARR = pOut3


            If xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming Is Nothing Then
                xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming = New IODataOutCashflowModelCFI_ParaCFI_DefaultTiming
            End If
            ' Each year-one haircut is recreated only when its cell reads as a number.
            If GetObjectDec("CFI_DTVYearOneHC_Stress1", decAux, 0, 0) Then
                xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress1 = New TyDec
                xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress1.v = decAux
            End If
            If GetObjectDec("CFI_DTVYearOneHC_Stress2", decAux, 0, 0) Then
                xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress2 = New TyDec
                xmlInput.OutCashflowModel.CFI_Para.CFI_DefaultTiming.CFI_YearOneHC_Stress2.v = decAux
            End If

            ' Base, Stress1 and Stress2 values are read from columns 1, 3 and 5 of CFI_DTVStart,
            ' the value columns beside the months ReadFromXML writes in 0, 2 and 4. Months are not
            ' emitted. s is the row number as text, which ReadFromXML turns back into a row of
            ' CFI_DTV_Base, CFI_DTV_Stress1 or CFI_DTV_Stress2.
            cpAux = coords_("CFI_DTVStart")
            incr = cpAux.BottomRight.Row - cpAux.TopLeft.Row
            col = cpAux.BottomRight.Col - cpAux.TopLeft.Col
            With xmlInput.OutCashflowModel

                If .CFIn_DefaultTimingVector Is Nothing Then
                    .CFIn_DefaultTimingVector = New IODataOutCashflowModelCFIn_DefaultTimingVector
                End If

                Dim p_m(0 To incr) As SISPair

                For i = 0 To incr
                    If GetObjectDec("CFI_DTVStart", decAux, i, 1) Then
                        p_m(i) = New SISPair
                        p_m(i).v = decAux
                        p_m(i).s = CStr(i)
                    End If
                Next
                With .CFIn_DefaultTimingVector

                    .CFIn_DTVStress = p_m

                    Dim p1(0 To incr) As SISPair

                    For i = 0 To incr
                        If GetObjectDec("CFI_DTVStart", decAux, i, 3) Then
                            p1(i) = New SISPair
                            p1(i).v = decAux
                            p1(i).s = CStr(i)
                        End If
                    Next
                    .CFIn_DTVStress1 = p1

                    Dim p2(0 To incr) As SISPair
                    For i = 0 To incr
                        If GetObjectDec("CFI_DTVStart", decAux, i, 5) Then
                            p2(i) = New SISPair
                            p2(i).v = decAux
                            p2(i).s = CStr(i)
                        End If
                    Next
                    .CFIn_DTVStress2 = p2
                End With

            End With


            If xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions Is Nothing Then
                xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions = New IODataOutCashflowModelCFI_ParaCFI_CPRAssumptions
            End If

            ' Each CPR case is recreated only when its cell reads as a number.
            If GetObjectDec("CFI_CPRAss_BaseCase", decAux, 0, 0) Then
                xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions.CFI_Base_Case = New TyDec
                xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions.CFI_Base_Case.v = decAux
            End If

            If GetObjectDec("CFI_CPRAss_StressedCase", decAux, 0, 0) Then
                xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions.CFI_Stressed_Case = New TyDec
                xmlInput.OutCashflowModel.CFI_Para.CFI_CPRAssumptions.CFI_Stressed_Case.v = decAux
            End If

            cpAux = coords_("CFI_HighPrepayments")
            incr = cpAux.BottomRight.Row - cpAux.TopLeft.Row
            ' Only the first column of the high prepayment area is emitted, labelled from column
            ' -1; ReadFromXML's keyed branch fills that same single column.
            col = cpAux.BottomRight.Col - cpAux.TopLeft.Col

            Dim pPre(0 To incr) As SISPair
            For i = 0 To incr
                If GetObjectDec("CFI_HighPrepayments", decAux, i, 0) Then
                    GetObjectStr("CFI_HighPrepayments", strAux, i, -1)
                    pPre(i) = New SISPair
                    pPre(i).v = decAux
                    pPre(i).s = strAux
                End If
            Next
            xmlInput.OutCashflowModel.CFIn_PrepaymentsHigh = pPre


            If xmlInput.OutCashflowModel.CFI_Para.WACCompressionPrepayment Is Nothing Then
                xmlInput.OutCashflowModel.CFI_Para.WACCompressionPrepayment = New TyDec
            End If
            ' Both compression values are written every time, taken from the fields and not from
            ' any cell.
            xmlInput.OutCashflowModel.CFI_Para.WACCompressionPrepayment.v = WAC_Comp_Prepay

            If xmlInput.OutCashflowModel.CFI_Para.WACCompressionDefaults Is Nothing Then
                xmlInput.OutCashflowModel.CFI_Para.WACCompressionDefaults = New TyDec
            End If
            xmlInput.OutCashflowModel.CFI_Para.WACCompressionDefaults.v = WAC_Comp_Default

            If xmlInput.OutPortfolioProps Is Nothing Then
                xmlInput.OutPortfolioProps = New IODataOutPortfolioProps
            End If
            ' OutPortfolioProps already exists by this point, so PtflAll is created here.
            ' PtflCorpSME is created only when the delinquency cell reads as a number.
            If xmlInput.OutPortfolioProps.PtflAll Is Nothing Then
                xmlInput.OutPortfolioProps.PtflAll = New PtflProps
            End If
            If GetObjectDec("CFI_WAGrtr12m_Deli", decAux, 0, 0) Then
                If xmlInput.OutPortfolioProps.PtflCorpSME Is Nothing Then
                    xmlInput.OutPortfolioProps.PtflCorpSME = New PtflProps
                End If
                xmlInput.OutPortfolioProps.PtflCorpSME.WADeli12Plus = decAux
            End If

            ' The foreclosed share goes to PtflAll, the first portfolio ReadFromXML checks, which
            ' takes it when nonzero.
            If GetObjectDec("CFI_Foreclosed", decAux, 0, 0) Then
                xmlInput.OutPortfolioProps.PtflAll.Foreclosed = decAux
            End If
        End Sub

    End Class
End Module
End Namespace
