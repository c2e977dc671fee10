' Moves the structural-analysis section of an Excel workbook to and from the StructuralAnalysis
' part of the IOData model. MakeWrapper builds a pvWrapperSA anchored at the cell named
' SA_StructAnalysisFirstCell. Its coordinate map (coords_) turns each named block into zero-based
' row and column offsets from that anchor, and those offsets index both the cached value grid and
' worksheet ranges. ReadFromXML and ReadStaticXML fill a copy of the cached grid and hand it back
' through the base Refresh. WriteToXML reads the cells back with the same column layouts.
' Initialise must run first: it creates coords_ and keeps the values loaded from XML in
' originalData_, which Reset restores.
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.pvXML
Imports VBAdaptor.globalData
Imports Microsoft.Office.Interop.Excel
Imports VBAdaptor.PcmTypes

Namespace DataModel.Wrappers
	Public Module SA
		''' <summary>
		''' Factory for the SA wrapper. In the code shown, coords_ is only assigned in Initialise,
		''' so Initialise has to be called before the members that index coords_.
		''' </summary>
		Public Function MakeWrapper(ByRef _wkbk As Workbook) As WrapperBase
			Return New pvWrapperSA(_wkbk)
		End Function

		Public Class pvWrapperSA
			Inherits ExcelWrapperBase


			Public Sub New(ByRef _wkbk As Workbook)
				' The base class locates the block from this anchor name, and blockName_ labels
				' the block for the base class.
				MyBase.New(_wkbk, "SA_StructAnalysisFirstCell")
				blockName_ = "SMESATop"
			End Sub

			''' <summary>
			''' Sequence: blank the sheet, load the XML into the cache and publish it, read it back,
			''' snapshot it into originalData_, then blank the sheet again. After this the XML
			''' values exist only in the snapshot until Reset is called.
			''' </summary>
			Public Overrides Sub Initialise(ByRef xmlInput As pvXML.IOData)
				'then do the portion found on each sheet (for an SA wrapper, there may be more than one)
				coords_ = New LocationsSA(topLeft_) 'this is required
				Refresh() 'read in to the cache
				If (IsValidWrapper) Then


					' Clearing first matters because ReadFromXML starts from the current cell
					' values and only writes fields present in the XML. Without this step, cells
					' missing from the XML would keep stale sheet values.
					Clear() 'overwrite all with blanks
					ReadFromXML(xmlInput)
					Publish()
					'first make records of the old values
					Refresh()


					' ReDim gives the snapshot the same dimensions as the cached grid. Array.Copy
					' then copies every element in row-major order, which only lines up because
					' both arrays have the same shape.
					ReDim originalData_(block_.AllData.GetLength(0) - 1, block_.AllData.GetLength(1) - 1)
					Array.Copy(block_.AllData, originalData_, block_.AllData.Length)
					' The sheet is left blank. The loaded values now survive only in
					' originalData_.
					Clear()
				End If



			End Sub


			''' <summary>
			''' Puts the snapshot taken in Initialise back into the cache, publishes it and strips
			''' highlight colours. originalData_ is only filled when Initialise found a valid
			''' wrapper.
			''' </summary>
			Public Overrides Sub Reset()
				If IsValidWrapper Then
					Refresh(originalData_)
					Publish()
					ClearColours()
				End If
			End Sub

			''' <summary>
			''' The cache is refreshed from the sheet before it is blanked, so Publish writes blanks
			''' over the block's current extent. Highlight colours are removed as well.
			''' </summary>
			Public Overrides Sub Clear()
				If (IsValidWrapper) Then
					Refresh()
					block_.ClearAllData()
					Publish()

					ClearColours()
				End If
			End Sub

			''' <summary>
			''' Builds one Union range over every user-editable area and sets its fill to none. The
			''' sheet is unprotected for the change and protected again afterwards.
			''' </summary>
			Public Overrides Sub ClearColours()
				If IsValidWrapper Then
					pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", False)
					Dim cell As Microsoft.Office.Interop.Excel.Range = Nothing
					Dim area As Microsoft.Office.Interop.Excel.Range = Nothing
					Dim prior As Microsoft.Office.Interop.Excel.Range = Nothing
					Try

						Dim cp As CoordinatePair
						Dim topLeftXL As XlCoordinate
						Dim bottomRightXL As XlCoordinate

						Dim ry As Integer ' row


						' One rectangle reaches from the top-left of the cure-rate block to the
						' bottom-right of the commingling-loss block. This covers the scalar
						' parameter cells that lie between them.
						cp = New CoordinatePair(coords_("SA_CureRate").TopLeft, coords_("SA_Commingling_Loss").BottomRight)
						If (Not cp Is Nothing) Then
							topLeftXL = cp.TopLeft
							bottomRightXL = cp.BottomRight
							' Offsets are relative to the anchor cell. For example, a top-left of
							' (5,2) selects the cell 5 rows down and 2 columns right of topLeft_.
							area = topLeft_.Range.Offset(topLeftXL.Row, topLeftXL.Col)
							prior = area
							' Height and width are inclusive spans. A top-left of (5,2) and a
							' bottom-right of (14,2) gives Resize(10,1).
							area = area.Resize(bottomRightXL.Row - topLeftXL.Row + 1, bottomRightXL.Col - topLeftXL.Col + 1)
							' Offset and Resize each return a new COM Range, so the pre-resize
							' object is released here to avoid leaking the reference.
							pvUtilities.ReleaseAnyComObject(prior)
						End If
						cp = coords_("SA_Notes_RatingStart")
						If (Not cp Is Nothing) Then
							cell = topLeft_.Range.Offset(cp.TopLeft.Row + 1, cp.TopLeft.Col).Resize(1, cp.DistanceY + 1)
							' As used here, DistanceX counts extra rows and DistanceY extra
							' columns. With DistanceX 9 and DistanceY 3, this adds 10 one-row
							' strips, each 4 cells wide.
							For ry = 0 To cp.DistanceX
								pvUtilities.ReleaseAnyComObject(cell)
								cell = topLeft_.Range.Offset(cp.TopLeft.Row + ry, cp.TopLeft.Col).Resize(1, cp.DistanceY + 1)
								prior = area
								' Union returns a fresh Range. The previous union is released only
								' after the new one exists.
								area = topLeft_.Workbook.Application.Union(area, cell)
								pvUtilities.ReleaseAnyComObject(prior)
							Next
						End If
						cp = coords_("SA_NotesStructureStart")
						If (Not cp Is Nothing) Then
							For ry = 0 To cp.DistanceX
								pvUtilities.ReleaseAnyComObject(cell)
								cell = topLeft_.Range.Offset(cp.TopLeft.Row + ry, cp.TopLeft.Col).Resize(1, cp.DistanceY + 1)
								prior = area
								area = topLeft_.Workbook.Application.Union(area, cell)
								pvUtilities.ReleaseAnyComObject(prior)
							Next
						End If
						cp = coords_("SA_Total_Balance")
						If (Not cp Is Nothing) Then
							pvUtilities.ReleaseAnyComObject(cell)
							' The total-balance block contributes a single row, DistanceY+1 cells
							' wide.
							cell = topLeft_.Range.Offset(cp.TopLeft.Row, cp.TopLeft.Col).Resize(1, cp.DistanceY + 1)
							prior = area
							area = topLeft_.Workbook.Application.Union(area, cell)
							pvUtilities.ReleaseAnyComObject(prior)
						End If
						cp = coords_("SA_AssumptionsStart")
						If Not cp Is Nothing Then
							' The assumptions rows are added the same way as the notes blocks
							' above.
							For ry = 0 To cp.DistanceX
								pvUtilities.ReleaseAnyComObject(cell)
								cell = topLeft_.Range.Offset(cp.TopLeft.Row + ry, cp.TopLeft.Col).Resize(1, cp.DistanceY + 1)
								prior = area
								area = topLeft_.Workbook.Application.Union(area, cell)
								pvUtilities.ReleaseAnyComObject(prior)
							Next
						End If

						'area should be the union of a whole lot of areas
						area.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
					Finally
						' Releases the last strip and the final union even if building the union
						' fails partway.
						pvUtilities.ReleaseAnyComObject(cell)
						pvUtilities.ReleaseAnyComObject(area)
					End Try

					' Protection is restored with the same password that was used to unprotect.
					pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", True)
				End If

			End Sub
			''' <summary>
			''' Writes only the IR and CRTier columns of the assumptions block. Every other cell
			''' keeps its current value. The result goes to the cache through the base Refresh and
			''' is not published here.
			''' </summary>
			Public Sub ReadStaticXML(ByRef xmlInput As IOData)
				Dim cp As CoordinatePair = Nothing
				'refresh to get all the stupid values
				Dim objects(,) As Object = MyBase.RefreshCacheHelper(coords_, topLeft_)
				' The row index advances only for non-Nothing assumptions, so the rows are packed
				' with no gaps for missing entries.
				Dim index As Integer = 0

				If Not xmlInput.StructuralAnalysis.Assumptions Is Nothing Then
					For Each sa_assumption As RatScenAss In xmlInput.StructuralAnalysis.Assumptions
						If Not sa_assumption Is Nothing Then
							With sa_assumption
								cp = coords_("SA_AssumptionsStart")
								If (Not .IR Is Nothing) Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col) = .IR.v
								If (Not .CRTier Is Nothing) Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 1) = .CRTier.v
							End With
							index += 1

						End If
					Next sa_assumption
				End If

				MyBase.Refresh(objects)
			End Sub

			''' <summary>
			''' Starts from the current cell values and overwrites only the fields present in the
			''' XML, at their block offsets. The edited grid then becomes the cache. The column
			''' order in each block matches what WriteToXML reads back.
			''' </summary>
			Public Overrides Sub ReadFromXML(ByRef xmlInput As IOData)
				Dim cp As CoordinatePair = Nothing
				'refresh to get all the stupid values
				Dim objects(,) As Object = MyBase.RefreshCacheHelper(coords_, topLeft_)
				Dim index As Integer

				' When StructuralAnalysis is absent, the grid goes back to the cache unchanged.
				If Not xmlInput.StructuralAnalysis Is Nothing Then

					'Cell Range C203:K212

					index = 0
					cp = coords_("SA_Notes_RatingStart")
					'reading in SimSum
					If Not xmlInput.StructuralAnalysis.SimSum Is Nothing Then
						For Each side As RatScenOut In xmlInput.StructuralAnalysis.SimSum
							If Not side Is Nothing Then
								With side
									' Entries whose rating is Nothing or "DEFAULTS" are not
									' written, but the index still advances below. For example,
									' the entries AAA, DEFAULTS, BBB fill rows 0 and 2 and leave
									' row 1 as it was.
									If .Rat IsNot Nothing And .Rat <> "DEFAULTS" Then
										' The rating sits one column left of the
										' SA_Notes_RatingStart anchor, with the three rates in the
										' next three columns. WriteToXML reads column -1 to match.
										objects(cp.TopLeft.Row + index, cp.TopLeft.Col - 1) = UCase(.Rat)
										objects(cp.TopLeft.Row + index, cp.TopLeft.Col) = .RDR
										objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 1) = .RRR
										objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 2) = .RLR
									End If
								End With
								index += 1
							End If
						Next side
					End If


					'Cell Range D216:D229

					If Not xmlInput.StructuralAnalysis.SAPara.CureRate Is Nothing Then
						' The check above dereferences SAPara directly, so SAPara must be set
						' whenever StructuralAnalysis is. Each scalar parameter goes into the
						' top-left cell of its own named block.
						cp = coords_("SA_CureRate")
						objects(cp.TopLeft.Row, cp.TopLeft.Col) = CObj(xmlInput.StructuralAnalysis.SAPara.CureRate.v)
					End If
					If Not xmlInput.StructuralAnalysis.SAPara.WeightedAverageRecoveryLag Is Nothing Then
						cp = coords_("SA_WeightedAverageRecoveryLag")
						objects(cp.TopLeft.Row, cp.TopLeft.Col) = CObj(xmlInput.StructuralAnalysis.SAPara.WeightedAverageRecoveryLag.v)
					End If
					If Not xmlInput.StructuralAnalysis.SAPara.SAWal Is Nothing Then
						cp = coords_("SA_WAL")
						objects(cp.TopLeft.Row, cp.TopLeft.Col) = CObj(xmlInput.StructuralAnalysis.SAPara.SAWal.v)
					End If
					If Not xmlInput.StructuralAnalysis.SAPara.TotalRiskyAssets Is Nothing Then
						cp = coords_("SA_TotalRiskyAssets")
						objects(cp.TopLeft.Row, cp.TopLeft.Col) = CObj(xmlInput.StructuralAnalysis.SAPara.TotalRiskyAssets.v)
					End If
					If Not xmlInput.StructuralAnalysis.SAPara.DefaultedAssetsPCM Is Nothing Then
						cp = coords_("SA_DefaultedAssetsPCM")
						objects(cp.TopLeft.Row, cp.TopLeft.Col) = CObj(xmlInput.StructuralAnalysis.SAPara.DefaultedAssetsPCM.v)
					End If

					If Not xmlInput.StructuralAnalysis.SAPara.ReserveFund Is Nothing Then
						cp = coords_("SA_ReserveFund")
						objects(cp.TopLeft.Row, cp.TopLeft.Col) = CObj(xmlInput.StructuralAnalysis.SAPara.ReserveFund.v)
					End If

					If Not xmlInput.StructuralAnalysis.SAPara.WALMultiplier Is Nothing Then
						cp = coords_("SA_WAL_Multiplier")
						objects(cp.TopLeft.Row, cp.TopLeft.Col) = CObj(xmlInput.StructuralAnalysis.SAPara.WALMultiplier.v)
					End If


					If Not xmlInput.StructuralAnalysis.SAPara.SetOffLoss Is Nothing Then
						cp = coords_("SA_SetOffLoss")
						objects(cp.TopLeft.Row, cp.TopLeft.Col) = CObj(xmlInput.StructuralAnalysis.SAPara.SetOffLoss.v)
					End If


					If Not xmlInput.StructuralAnalysis.SAPara.ComminglingLoss Is Nothing Then
						cp = coords_("SA_Commingling_Loss")
						objects(cp.TopLeft.Row, cp.TopLeft.Col) = CObj(xmlInput.StructuralAnalysis.SAPara.ComminglingLoss.v)
					End If

					If Not xmlInput.StructuralAnalysis.SAPara.TotalBalance Is Nothing Then
						cp = coords_("SA_Total_Balance")
						objects(cp.TopLeft.Row, cp.TopLeft.Col) = CObj(xmlInput.StructuralAnalysis.SAPara.TotalBalance.v)
					End If


					'reading in of ScenAss
					index = 0
					' Each assumption fills one row across two blocks. The first three fields go
					' to SA_AssumptionsStart and the next three go to SA_Rates_PC_Start, at the
					' same row offset.
					If Not (xmlInput.StructuralAnalysis.Assumptions Is Nothing) Then
						For Each sa_assumption As RatScenAss In xmlInput.StructuralAnalysis.Assumptions
							If Not sa_assumption Is Nothing Then
								With sa_assumption
									cp = coords_("SA_AssumptionsStart")
									If Not (.IR Is Nothing) Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col) = .IR.v
									If Not (.CRTier Is Nothing) Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 1) = .CRTier.v
									If Not (.ServicerDefault Is Nothing) Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 2) = .ServicerDefault.v
									' Switching blocks does not reset the index, so both halves of
									' an assumption land on the same row number.
									cp = coords_("SA_Rates_PC_Start")
									If Not (.TieredCRs Is Nothing) Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col) = .TieredCRs.v
									If Not (.RDR_PC Is Nothing) Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 1) = .RDR_PC.v
									If Not (.RLR_PC Is Nothing) Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 2) = .RLR_PC.v
								End With
								index += 1
							End If
						Next
					End If

					'reading in Notes/Structure
					index = 0
					' Each note fills ten consecutive columns. In order, they hold payment order,
					' identifier, balance, fixed/floating, spread, asset CE, the two best-pass
					' values, RE and defers.
					cp = coords_("SA_NotesStructureStart")
					If Not xmlInput.StructuralAnalysis.Structure Is Nothing Then
						For Each note As pvXML.Note In xmlInput.StructuralAnalysis.Structure
							If Not note Is Nothing Then
								With note
									If Not .PaymentOrder Is Nothing Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col) = .PaymentOrder.v
									If Not .Identifier Is Nothing Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 1) = .Identifier.v
									If Not .CurrentBalance Is Nothing Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 2) = .CurrentBalance.v
									If Not .FixedOrFloating Is Nothing Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 3) = .FixedOrFloating.v
									If Not .SpreadOrCoupon Is Nothing Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 4) = .SpreadOrCoupon.v
									If Not .AssetCE Is Nothing Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 5) = .AssetCE.v
									If Not .BestPassOptimal Is Nothing Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 6) = .BestPassOptimal.v
									If Not .BestPassDeferred Is Nothing Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 7) = .BestPassDeferred.v
									If Not .RE Is Nothing Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 8) = .RE.v
									If Not .Defers Is Nothing Then objects(cp.TopLeft.Row + index, cp.TopLeft.Col + 9) = .Defers.v
								End With
								index += 1
							End If
						Next
					End If

					' reading TSAR
					cp = coords_("SA_TSAR_Start")
					' This jagged array is outer index = row and inner index = column. For
					' example, TSAR(2)(1) lands two rows down and one column right of the block's
					' top-left. Nothing elements leave their cell as it was.
					If Not xmlInput.StructuralAnalysis.TSAR Is Nothing Then
						With xmlInput.StructuralAnalysis
							For i As Integer = 0 To .TSAR.Length - 1
								For j As Integer = 0 To .TSAR(i).Length - 1
									If .TSAR(i)(j) IsNot Nothing Then objects(cp.TopLeft.Row + i, cp.TopLeft.Col + j) = .TSAR(i)(j).v
								Next j
							Next i
						End With
					End If


					'reading performing balance
					cp = coords_("SA_PerformingBalance")
					' A single column, one element per row. Nothing elements leave the existing
					' cell value.
					If Not xmlInput.StructuralAnalysis.PerformingBalance Is Nothing Then
						With xmlInput.StructuralAnalysis
							For y As Integer = 0 To .PerformingBalance.Length - 1
								If .PerformingBalance(y) IsNot Nothing Then objects(cp.TopLeft.Row + y, cp.TopLeft.Col) = .PerformingBalance(y).v
							Next y
						End With
					End If

					' Reading CDRRSDD
					cp = coords_("SA_CDRRSDD_Start")
					' Same row/column layout as TSAR, anchored at its own block.
					If Not xmlInput.StructuralAnalysis.CDRRSDD Is Nothing Then
						With xmlInput.StructuralAnalysis
							For i As Integer = 0 To .CDRRSDD.Length - 1
								For j As Integer = 0 To .CDRRSDD(i).Length - 1
									If .CDRRSDD(i)(j) IsNot Nothing Then objects(cp.TopLeft.Row + i, cp.TopLeft.Col + j) = .CDRRSDD(i)(j).v
								Next j
							Next i
						End With
					End If

					'reading recoveries
					cp = coords_("SA_Recoveries")
					' A single column, like the performing balance.
					If Not xmlInput.StructuralAnalysis.Recoveries Is Nothing Then
						With xmlInput.StructuralAnalysis
							For row1 As Integer = 0 To .Recoveries.Length - 1
								If .Recoveries(row1) IsNot Nothing Then objects(cp.TopLeft.Row + row1, cp.TopLeft.Col) = .Recoveries(row1).v
							Next row1
						End With
					End If


					' Same jagged layout as TSAR.
					cp = coords_("SA_ONPSRDR_Start")
					If Not xmlInput.StructuralAnalysis.ONPSRDR Is Nothing Then
						With xmlInput.StructuralAnalysis
							For i As Integer = 0 To .ONPSRDR.Length - 1
								For j As Integer = 0 To .ONPSRDR(i).Length - 1
									If .ONPSRDR(i)(j) IsNot Nothing Then objects(cp.TopLeft.Row + i, cp.TopLeft.Col + j) = .ONPSRDR(i)(j).v
								Next j
							Next i
						End With
					End If


					' Reading CRNSNERPB
					cp = coords_("SA_CRNSNERPB_Start")
					' Same jagged layout as TSAR.
					If Not xmlInput.StructuralAnalysis.CRNSNERPB Is Nothing Then
						With xmlInput.StructuralAnalysis
							For i As Integer = 0 To .CRNSNERPB.Length - 1
								For j As Integer = 0 To .CRNSNERPB(i).Length - 1
									If .CRNSNERPB(i)(j) IsNot Nothing Then objects(cp.TopLeft.Row + i, cp.TopLeft.Col + j) = .CRNSNERPB(i)(j).v
								Next j
							Next i
						End With
					End If

				End If

				' Hands the edited grid back to the base cache. Nothing reaches the sheet until
				' Publish is called.
				MyBase.Refresh(objects)

			End Sub

			''' <summary>
			''' Reads the cached cells through the base GetObject helpers, whose trailing arguments
			''' are row and column offsets inside a named block. Array sections are replaced
			''' wholesale. SAPara fields are overwritten only when their cell reads successfully.
			''' </summary>
			Public Overrides Sub WriteToXML(ByRef xmlInput As IOData)
				' read the data off the spreadsheet and write it to xml.
				Dim i As Integer = 0
				Dim tempstring As String = ""
				' tempdouble is a String, so each decimal read arrives as text and CDec converts
				' it.
				Dim tempdouble As String = 0
				Dim cp As CoordinatePair
				Dim noc As Integer
				Dim nor As Integer

				If xmlInput.StructuralAnalysis Is Nothing Then xmlInput.StructuralAnalysis = New IODataStructuralAnalysis

				'setting up to read Simsum
				cp = coords_("SA_Notes_RatingStart")
				noc = cp.BottomRight.Col - cp.TopLeft.Col + 1
				' The number of rows comes from the height of the block. For example, a top row of
				' 3 and a bottom row of 12 gives 10 entries.
				nor = cp.BottomRight.Row - cp.TopLeft.Row + 1
				' Every row gets a RatScenOut, even a blank one, so SimSum always has one element
				' per block row.
				Dim simSum(nor - 1) As RatScenOut
				For y As Integer = 0 To nor - 1
					simSum(y) = New RatScenOut
					' Column -1 is the rating column, one to the left of the anchor, mirroring
					' ReadFromXML.
					If (GetObjectStr("SA_Notes_RatingStart", tempstring, y, -1)) Then simSum(y).Rat = tempstring
					If (GetObjectDec("SA_Notes_RatingStart", tempdouble, y, 0)) Then simSum(y).RDR = CDec(tempdouble)
					If (GetObjectDec("SA_Notes_RatingStart", tempdouble, y, 1)) Then simSum(y).RRR = CDec(tempdouble)
					If (GetObjectDec("SA_Notes_RatingStart", tempdouble, y, 2)) Then simSum(y).RLR = CDec(tempdouble)

				Next
				xmlInput.StructuralAnalysis.SimSum = simSum
				' Reading ScenAss
				cp = coords_("SA_AssumptionsStart")
				noc = cp.BottomRight.Col - cp.TopLeft.Col + 1
				nor = cp.BottomRight.Row - cp.TopLeft.Row + 1
				Dim assumptions(nor - 1) As RatScenAss
				' The rates block is read with the same row index, so it needs at least as many
				' rows as the assumptions block.
				For y As Integer = 0 To nor - 1
					assumptions(y) = New RatScenAss
					If GetObjectDec("SA_AssumptionsStart", tempdouble, y, 0) Then
						assumptions(y).IR = New TyDec
						assumptions(y).IR.v = CDec(tempdouble)
					End If
					If (GetObjectDec("SA_AssumptionsStart", tempdouble, y, 1)) Then
						assumptions(y).CRTier = New TyDec
						assumptions(y).CRTier.v = CDec(tempdouble)
					End If
					If (GetObjectStr("SA_AssumptionsStart", tempstring, y, 2)) Then
						assumptions(y).ServicerDefault = New TyStr
						assumptions(y).ServicerDefault.v = tempstring
					End If

					' The rates block is read into the same RatScenAss as the row above.
					If (GetObjectDec("SA_Rates_PC_Start", tempdouble, y, 0)) Then
						assumptions(y).TieredCRs = New TyDec
						assumptions(y).TieredCRs.v = CDec(tempdouble)
					End If
					If (GetObjectDec("SA_Rates_PC_Start", tempdouble, y, 1)) Then
						assumptions(y).RDR_PC = New TyDec
						assumptions(y).RDR_PC.v = CDec(tempdouble)
					End If
					If (GetObjectDec("SA_Rates_PC_Start", tempdouble, y, 2)) Then
						assumptions(y).RLR_PC = New TyDec
						assumptions(y).RLR_PC.v = CDec(tempdouble)
					End If
				Next
				' This replaces any existing Assumptions array outright.
				xmlInput.StructuralAnalysis.Assumptions = assumptions

				' reading SAPara
				If xmlInput.StructuralAnalysis.SAPara Is Nothing Then xmlInput.StructuralAnalysis.SAPara = New IODataStructuralAnalysisSAPara

				' An unreadable cell leaves the existing SAPara value in place rather than
				' clearing it.
				If (GetObjectDec("SA_CureRate", tempdouble, 0, 0)) Then
					xmlInput.StructuralAnalysis.SAPara.CureRate = New TyDec
					xmlInput.StructuralAnalysis.SAPara.CureRate.v = CDec(tempdouble)
				End If
				If (GetObjectDec("SA_WeightedAverageRecoveryLag", tempdouble, 0, 0)) Then
					xmlInput.StructuralAnalysis.SAPara.WeightedAverageRecoveryLag = New TyDec
					xmlInput.StructuralAnalysis.SAPara.WeightedAverageRecoveryLag.v = CDec(tempdouble)
				End If
				If (GetObjectDec("SA_WAL", tempdouble, 0, 0)) Then
					xmlInput.StructuralAnalysis.SAPara.SAWal = New TyDec
					xmlInput.StructuralAnalysis.SAPara.SAWal.v = CDec(tempdouble)
				End If
				If (GetObjectDec("SA_TotalRiskyAssets", tempdouble, 0, 0)) Then
					xmlInput.StructuralAnalysis.SAPara.TotalRiskyAssets = New TyDec
					xmlInput.StructuralAnalysis.SAPara.TotalRiskyAssets.v = CDec(tempdouble)
				End If
				If (GetObjectDec("SA_DefaultedAssetsPCM", tempdouble, 0, 0)) Then
					xmlInput.StructuralAnalysis.SAPara.DefaultedAssetsPCM = New TyDec
					xmlInput.StructuralAnalysis.SAPara.DefaultedAssetsPCM.v = CDec(tempdouble)
				End If

				If (GetObjectDec("SA_ReserveFund", tempdouble, 0, 0)) Then
					xmlInput.StructuralAnalysis.SAPara.ReserveFund = New TyDec
					xmlInput.StructuralAnalysis.SAPara.ReserveFund.v = CDec(tempdouble)
				End If
				If (GetObjectDec("SA_WAL_Multiplier", tempdouble, 0, 0)) Then
					xmlInput.StructuralAnalysis.SAPara.WALMultiplier = New TyDec
					xmlInput.StructuralAnalysis.SAPara.WALMultiplier.v = CDec(tempdouble)
				End If
				If (GetObjectDec("SA_SetOffLoss", tempdouble, 0, 0)) Then
					xmlInput.StructuralAnalysis.SAPara.SetOffLoss = New TyDec
					xmlInput.StructuralAnalysis.SAPara.SetOffLoss.v = CDec(tempdouble)
				End If
				If (GetObjectDec("SA_Commingling_Loss", tempdouble, 0, 0)) Then
					xmlInput.StructuralAnalysis.SAPara.ComminglingLoss = New TyDec
					xmlInput.StructuralAnalysis.SAPara.ComminglingLoss.v = CDec(tempdouble)
				End If
				If (GetObjectDec("SA_Total_Balance", tempdouble, 0, 0)) Then
					xmlInput.StructuralAnalysis.SAPara.TotalBalance = New TyDec
					xmlInput.StructuralAnalysis.SAPara.TotalBalance.v = CDec(tempdouble)
				End If
				' Reading note/structure
				cp = coords_("SA_NotesStructureStart")
				noc = cp.BottomRight.Col - cp.TopLeft.Col + 1
				' NumberOfNotes caps the count at 18, so rows beyond that are never read. A count
				' of 0 produces an empty Structure array.
				Dim end_note As Integer = NumberOfNotes()
				Dim noteStructure(end_note - 1) As Note
				Dim notes As Integer = 0
				For y As Integer = 0 To end_note - 1
					noteStructure(y) = New Note
					' A nonzero result counts as a successful read, and i then holds the payment
					' order.
					If (GetObjectInt("SA_NotesStructureStart", i, y, 0) <> 0) Then

						noteStructure(y).PaymentOrder = New TyInt
						noteStructure(y).PaymentOrder.v = i

						' notes ends as the highest payment order seen. For example, orders 1, 3
						' and 2 give 3.
						If i > notes Then notes = i
					End If

					If (GetObjectStr("SA_NotesStructureStart", tempstring, y, 1)) Then
						noteStructure(y).Identifier = New TyStr
						noteStructure(y).Identifier.v = tempstring
					End If

					If (GetObjectDec("SA_NotesStructureStart", tempdouble, y, 2)) Then
						noteStructure(y).CurrentBalance = New TyDec
						noteStructure(y).CurrentBalance.v = CDec(tempdouble)
					End If

					If (GetObjectStr("SA_NotesStructureStart", tempstring, y, 3)) Then
						noteStructure(y).FixedOrFloating = New TyStr
						noteStructure(y).FixedOrFloating.v = tempstring
					End If

					If (GetObjectDec("SA_NotesStructureStart", tempdouble, y, 4)) Then
						noteStructure(y).SpreadOrCoupon = New TyDec
						noteStructure(y).SpreadOrCoupon.v = CDec(tempdouble)
					End If

					If (GetObjectDec("SA_NotesStructureStart", tempdouble, y, 5)) Then
						noteStructure(y).AssetCE = New TyDec
						noteStructure(y).AssetCE.v = CDec(tempdouble)
					End If

					If (GetObjectStr("SA_NotesStructureStart", tempstring, y, 6)) Then
						noteStructure(y).BestPassOptimal = New TyStr
						noteStructure(y).BestPassOptimal.v = tempstring
					End If

					If (GetObjectStr("SA_NotesStructureStart", tempstring, y, 7)) Then
						noteStructure(y).BestPassDeferred = New TyStr
						noteStructure(y).BestPassDeferred.v = tempstring
					End If

					If (GetObjectDec("SA_NotesStructureStart", tempdouble, y, 8)) Then
						noteStructure(y).RE = New TyDec
						noteStructure(y).RE.v = CDec(tempdouble)
					End If

					If (GetObjectStr("SA_NotesStructureStart", tempstring, y, 9)) Then
						noteStructure(y).Defers = New TyStr
						noteStructure(y).Defers.v = tempstring
					End If


				Next
				' This replaces the Structure array outright.
				xmlInput.StructuralAnalysis.Structure = noteStructure
				'-------------------------------------------
				'This is readonly and is Calced
				'-------------------------------------------

				cp = coords_("SA_TSAR_Start")
				' The column count for the TSAR, CDRRSDD, ONPSRDR and CRNSNERPB grids is the
				' highest payment order, not the block width. With notes = 3 each row holds 3
				' elements; with notes = 0 every inner array is empty.
				noc = notes
				nor = cp.BottomRight.Row - cp.TopLeft.Row + 1
				Dim tempTSAR(nor - 1)() As TyDec
				For y As Integer = 0 To nor - 1
					' Each row is sized separately. Cells that fail to read stay Nothing.
					ReDim tempTSAR(y)(noc - 1)
					For dx As Integer = 0 To noc - 1
						If (GetObjectDec("SA_TSAR_Start", tempdouble, y, dx)) Then
							tempTSAR(y)(dx) = New TyDec
							tempTSAR(y)(dx).v = CDec(tempdouble)
						End If
					Next
				Next
				xmlInput.StructuralAnalysis.TSAR = tempTSAR

				'just reading Performing Balance
				cp = coords_("SA_PerformingBalance")
				nor = cp.BottomRight.Row - cp.TopLeft.Row + 1
				' Unlike SimSum, unreadable rows stay Nothing here instead of getting an empty
				' object.
				Dim tempPB(nor - 1) As TyDec
				For y As Integer = 0 To nor - 1
					If (GetObjectDec("SA_PerformingBalance", tempdouble, y, 0)) Then
						tempPB(y) = New TyDec
						tempPB(y).v = CDec(tempdouble)
					End If
				Next
				xmlInput.StructuralAnalysis.PerformingBalance = tempPB

				' Reading Balance
				cp = coords_("SA_CDRRSDD_Start")
				nor = cp.BottomRight.Row - cp.TopLeft.Row + 1
				' This reuses noc from the note count, so it has the same width as TSAR.
				Dim CB(nor - 1)() As TyDec
				For y As Integer = 0 To nor - 1
					ReDim CB(y)(noc - 1)
					For x As Integer = 0 To noc - 1
						If (GetObjectDec("SA_CDRRSDD_Start", tempdouble, y, x)) Then
							CB(y)(x) = New TyDec
							CB(y)(x).v = CDec(tempdouble)
						End If
					Next
				Next
				xmlInput.StructuralAnalysis.CDRRSDD = CB

				'reading recoveries
				cp = coords_("SA_Recoveries")
				nor = cp.BottomRight.Row - cp.TopLeft.Row + 1
				' Single-column, with Nothing for unreadable rows.
				Dim Rec(nor - 1) As TyDec
				For y As Integer = 0 To nor - 1
					If (GetObjectDec("SA_Recoveries", tempdouble, y, 0)) Then
						Rec(y) = New TyDec
						Rec(y).v = CDec(tempdouble)
					End If
				Next
				xmlInput.StructuralAnalysis.Recoveries = Rec

				cp = coords_("SA_ONPSRDR_Start")
				nor = cp.BottomRight.Row - cp.TopLeft.Row + 1
				' Same shape rule as TSAR: block height by highest payment order.
				Dim ONPSRDR(nor - 1)() As TyDec
				For y As Integer = 0 To nor - 1
					ReDim ONPSRDR(y)(noc - 1)
					For x As Integer = 0 To noc - 1
						If (GetObjectDec("SA_ONPSRDR_Start", tempdouble, y, x)) Then
							ONPSRDR(y)(x) = New TyDec
							ONPSRDR(y)(x).v = CDec(tempdouble)
						End If
					Next
				Next
				xmlInput.StructuralAnalysis.ONPSRDR = ONPSRDR


				cp = coords_("SA_CRNSNERPB_Start")
				nor = cp.BottomRight.Row - cp.TopLeft.Row + 1
				' Same shape rule as TSAR.
				Dim CRNSNERPB(nor - 1)() As TyDec
				For y As Integer = 0 To nor - 1
					ReDim CRNSNERPB(y)(noc - 1)
					For x As Integer = 0 To noc - 1
						If (GetObjectDec("SA_CRNSNERPB_Start", tempdouble, y, x)) Then
							CRNSNERPB(y)(x) = New TyDec
							CRNSNERPB(y)(x).v = CDec(tempdouble)
						End If
					Next
				Next
				xmlInput.StructuralAnalysis.CRNSNERPB = CRNSNERPB

			End Sub

			''' <summary>
			''' Attaches drop-down validation lists to the basis-rate, payment-order, defers and
			''' servicer-default columns, but only for blocks reported present. The list values are
			''' stored in helper cells to the right of the data.
			''' </summary>
			Private Sub ValidateDropDownMenus()
				pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", False)
				Dim rateList As List(Of String) = ValidationData.Instance().GetSAbasisRateList()
				Dim DefersList As List(Of String) = ValidationData.Instance().GetSaDefersList()
				Dim SaServDefList As List(Of String) = ValidationData.Instance().GetSaServDefList()
				Dim SaPayList As List(Of Integer) = ValidationData.Instance().GetPaymentOrderList()


				' Only the blocks returned here get a list. Absent blocks are skipped.
				Dim blockExistsCoordinates As Dictionary(Of String, CoordinatePair) = MyBase.InnerBlocksPresentHelper(coords_, 0)
				Dim cp As New CoordinatePair(Nothing, Nothing)
				Dim r As Integer = 0
				' The helper lists start five columns past the block's last cell, on
				' anchor-relative rows 0, 3, 12 and 15. For example, if LastCell.Col is 10, the
				' lists start in column 15.
				Dim c As Integer = coords_.LastCell.Col + 5
				If blockExistsCoordinates.TryGetValue("SA_BasisRate", cp) Then
					Dim topLeftXL As XlCoordinate
					Dim area As Microsoft.Office.Interop.Excel.Range
					topLeftXL = cp.TopLeft
					' The validated area is one column wide and DistanceX+1 rows tall, starting at
					' the block's top-left.
					area = topLeft_.Range.Offset(topLeftXL.Row, topLeftXL.Col).Resize(coords_.DataEntryAreas("SA_BasisRate").DistanceX + 1, 1)
					' String lists are capitalised before being written. Each list runs across one
					' row, from column c to c plus its count.
					pvUtilities.ResetValidationListWithRangeFormula(area, "basisRateList", False, topLeft_.Range.Offset(r, c), topLeft_.Workbook, topLeft_.Worksheet, rateList.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), New XlCoordinate(r, c), New XlCoordinate(r, c + rateList.Count), True)
					topLeftXL = Nothing
				End If
				If blockExistsCoordinates.TryGetValue("SA_PaymentOrder", cp) Then
					Dim topLeftXL As XlCoordinate
					Dim area As Microsoft.Office.Interop.Excel.Range
					topLeftXL = cp.TopLeft
					area = topLeft_.Range.Offset(topLeftXL.Row, topLeftXL.Col).Resize(coords_.DataEntryAreas("SA_PaymentOrder").DistanceX + 1, 1)
					' The integer payment-order list is written as-is, without capitalisation.
					pvUtilities.ResetValidationListWithRangeFormulaInt(area, "paymentOrderList", False, topLeft_.Range.Offset(r + 3, c), topLeft_.Workbook, topLeft_.Worksheet, SaPayList, New XlCoordinate(r + 3, c), New XlCoordinate(r + 3, c + SaPayList.Count))
					topLeftXL = Nothing
				End If
				If blockExistsCoordinates.TryGetValue("SA_Defers", cp) Then
					Dim topLeftXL As XlCoordinate
					Dim area As Microsoft.Office.Interop.Excel.Range
					topLeftXL = cp.TopLeft
					area = topLeft_.Range.Offset(topLeftXL.Row, topLeftXL.Col).Resize(coords_.DataEntryAreas("SA_Defers").DistanceX + 1, 1)
					pvUtilities.ResetValidationListWithRangeFormula(area, "defersList", False, topLeft_.Range.Offset(r + 12, c), topLeft_.Workbook, topLeft_.Worksheet, DefersList.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), New XlCoordinate(r + 12, c), New XlCoordinate(r + 12, c + DefersList.Count), True)
					topLeftXL = Nothing
				End If
				If blockExistsCoordinates.TryGetValue("SA_Servicer_Default", cp) Then
					Dim topLeftXL As XlCoordinate
					Dim area As Microsoft.Office.Interop.Excel.Range
					topLeftXL = cp.TopLeft
					area = topLeft_.Range.Offset(topLeftXL.Row, topLeftXL.Col).Resize(coords_.DataEntryAreas("SA_Servicer_Default").DistanceX + 1, 1)
					pvUtilities.ResetValidationListWithRangeFormula(area, "servDefList", False, topLeft_.Range.Offset(r + 15, c), topLeft_.Workbook, topLeft_.Worksheet, SaServDefList.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), New XlCoordinate(r + 15, c), New XlCoordinate(r + 15, c + SaServDefList.Count), True)
					topLeftXL = Nothing
				End If
				pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", True)


			End Sub

			''' <summary>
			''' Estimates how many note rows are filled by taking the largest count from five note
			''' columns, capped at 18. For example, counts of 3, 5, 4, 0 and 2 give 5.
			''' </summary>
			Public Function NumberOfNotes() As Integer
				Dim return_val As Integer = 0
				Dim cr As Integer ' the number_rows from the current row items.
				Dim test_items As New List(Of String)(New String() {"SA_PaymentOrder", "SA_Identifier", "SA_CurrentBalance", "SA_BasisRate", "SA_Coupon"})

				For Each item As String In test_items
					' Counts are taken from the cached grid starting at each column's top-left,
					' not from the live sheet.
					cr = pvUtilities.NumberItems(coords_(item).TopLeft, block_.AllData)
					' Reaching 18 ends the search at once, since no larger value can be returned.
					If cr >= 18 Then
						return_val = 18
						Exit For
					ElseIf cr > return_val Then
						return_val = cr

					End If
				Next
				Return return_val
			End Function
		End Class

	End Module
End Namespace
