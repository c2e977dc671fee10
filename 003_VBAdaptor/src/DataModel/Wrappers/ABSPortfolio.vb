' Maps a block of structured finance assets between the portfolio XML structures and a worksheet
' region, and keeps that region's drop-down validation lists in step with it. MakeWrapper builds a
' pvWrapperPortfolioABS. Initialise then builds coords_, reads the sheet through Refresh, clears
' it, fills it from the XML with ReadFromXML, publishes it, and snapshots the block into
' originalData_ for Reset. ReadFromXML and WriteToXML mirror each other: one writes each asset to
' a row offset from the start of its column, and the other reads those rows back into Ain entries
' plus a serialised Aout string that it appends to the portfolio. Both Refresh overloads rebuild
' block_ sized to the current asset count, and Validate re-applies the drop-down lists, with a
' separate seniority list for the rows that ValidateAssets collects as REIT rows.
Option Explicit On

Imports VBAdaptor.PcmTypes
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.globalData
Imports VBAdaptor.pvUtilities
Imports XL = Microsoft.Office.Interop.Excel

Namespace DataModel.Wrappers

    ''' <summary>
    ''' Holds the factory for the ABS wrapper and the wrapper class itself.
    ''' </summary>
    Public Module ABSPortfolio

        ''' <summary>
        ''' Returns the wrapper typed as WrapperBase, so callers work only through the base members.
        ''' Construction does no sheet work; the layout and data are set up later by Initialise.
        ''' </summary>
        Public Function MakeWrapper(ByRef _wkbk As XL.Workbook) As WrapperBase
            'This is the single point of contact for making one of these wrappers
            Return New pvWrapperPortfolioABS(_wkbk)
        End Function

        Partial Public Class pvWrapperPortfolioABS
            Inherits ExcelWrapperBase

            ''' <summary>
            ''' Workbook names under which the drop-down source lists are written. The values of
            ''' FitchRatingsListName and RatingStatusListName are also typed literally in formulas
            ''' in ValidateDropDownMenus, so changing either value here means changing those
            ''' formulas too.
            ''' </summary>
            Protected Const CountryValidationListName As String = "AbsCountryValidationList"
            Protected Const SubSectorValidationListName As String = "AbsSubSectorValidationListName"
            Protected Const yesListName As String = "AbsYesList"
            Protected Const yesnoblankListName As String = "AbsyesnoblankList"
            Protected Const SeniorityListName As String = "AbsSeniorityList"
            Protected Const REITSeniorityListName As String = "AbsREITSeniorityList"
            Protected Const FitchRatingsListName As String = "AbsFitchRatingsList"
            Protected Const MoodysRatingsListName As String = "AbsMoodysRatingsList"
            Protected Const RatingStatusListName As String = "AbsRatingStatusList"
            Protected Const VintageYearListName As String = "AbsVintageYearList"
            Protected Const ZeroRRratingListName As String = "ABSZeroRRRatingList"

            ''' <summary>
            ''' Delegate form of LCase, assigned once in the constructor.
            ''' </summary>
            Protected ReadOnly makeLowerCase As System.Converter(Of String, String)

            ''' <summary>
            ''' Passes the anchor cell name to the base class and sets the name used whenever
            ''' Refresh builds a new Block.
            ''' </summary>
            Public Sub New(ByRef _wkbk As XL.Workbook)
                MyBase.New(_wkbk, "ABSFirstCell")
                makeLowerCase = AddressOf LCase
                blockName_ = "ABSPortfolioTop"
            End Sub

            ''' <summary>
            ''' Sets up the wrapper in a fixed order. It builds the layout, reads the sheet, clears
            ''' it, loads the XML, writes the result back to the sheet, and then snapshots the
            ''' block. Reset depends on that snapshot, and the other members read coords_, which
            ''' this class builds here.
            ''' </summary>
            Public Overrides Sub Initialise(ByRef xmlInput As VBAdaptor.pvXML.IOData)
                ' The layout is built relative to topLeft_, so all later row and column offsets
                ' are measured from that cell.
                coords_ = New ABSPortfolioLocations(topLeft_)
                ' Refresh has to run before the IsValidWrapper test and before Clear, because
                ' Clear and Publish work on block_, which Refresh creates.
                Refresh()
                If IsValidWrapper Then
                    Clear()
                    ReadFromXML(xmlInput)
                    Publish()
                    ' The snapshot gets its own array with the same bounds. Array.Copy fills it
                    ' element by element over the full flat length, so later changes to block_ do
                    ' not alter what Reset restores.
                    ReDim originalData_(block_.AllData.GetLength(0) - 1, block_.AllData.GetLength(1) - 1)
                    Array.Copy(block_.AllData, originalData_, block_.AllData.Length)
                End If

            End Sub

            ''' <summary>
            ''' Copies every structured finance asset in the XML into consecutive sheet rows, then
            ''' rebuilds block_ and trims it to the header rows plus the rows that were filled. If
            ''' the portfolio node is absent, no rows are written and the block is only refreshed
            ''' and trimmed.
            ''' </summary>
            Public Overrides Sub ReadFromXML(ByRef xmlInput As VBAdaptor.pvXML.IOData)
                Dim _cp As VBAdaptor.PcmTypes.CoordinatePair = Nothing
                ' _data is a cached array in sheet layout. Each value is placed by the row and
                ' column of its named region from coords_, plus the asset's row offset.
                Dim _data As Object(,) = RefreshCacheHelper(coords_, topLeft_)
                Dim _ABSSeniorities As New Dictionary(Of String, String)
                ' Lookup from older seniority labels to the current categories. It is used when
                ' converting each asset's Seniority below.
                _ABSSeniorities = globalData.ValidationData.Instance().GetMappingOldABSSenioritiesToNewCategories()

                'deal with the possibility that the assets are specified in the Asset or Asst nodes
                If (xmlInput.Ptfl Is Nothing) = False Then
                    ' Collects the assets into one list whatever the input shape, so the loop
                    ' below only has to handle Ain entries.
                    Dim lsassts As New List(Of VBAdaptor.pvXML.IODataPtflAsst)

                    'Deal with fact that the assets may have been specified in i) the asset node, ii) the asst node
                    If (xmlInput.Ptfl.Asst Is Nothing) = False Then
                        ' When Asst nodes exist they are used and any Asset nodes are ignored.
                        For Each _asst In xmlInput.Ptfl.Asst
                            lsassts.Add(_asst)
                        Next

                    ElseIf (xmlInput.Ptfl.Asset Is Nothing) = False Then

                        ' Maps a numeric asset id to the position of that asset among the
                        ' structured finance Asset nodes.
                        Dim _added As New Dictionary(Of Long, Integer)
                        Dim _count As Long = 0
                        ' Each qualifying Asset node is converted with ConvertAssetToAin and
                        ' wrapped in an entry that has no Aout or AOstr. As a result, the output
                        ' columns stay blank for assets supplied this way.
                        For Each _a In xmlInput.Ptfl.Asset
                            If (_a Is Nothing) = False Then
                                If (_a.AType Is Nothing) = False Then
                                    ' Only leading spaces are trimmed, so " Structured Finance"
                                    ' matches but "structured finance " does not. The same test is
                                    ' applied again to each Ain in the loop below.
                                    If LTrim(LCase(_a.AType.v)) = "structured finance" Then
                                        If (_a.AID Is Nothing) = False Then
                                            ' Only numeric ids are recorded, and a repeated id
                                            ' keeps the latest count; neither case stops the read.
                                            Dim _id As Long
                                            If Long.TryParse(CStr(_a.AID.v), _id) Then _added(_id) = _count
                                            ' Assets without an AID are not added to the list at
                                            ' all.
                                            Dim _assTmp As New pvXML.IODataPtflAsst
                                            _assTmp.Ain = ConvertAssetToAin(_a)
                                            lsassts.Add(_assTmp)
                                        End If
                                        ' The counter advances for every structured finance node,
                                        ' including those without an AID that were skipped, so a
                                        ' stored count is a position among all such nodes.
                                        _count += 1
                                    End If

                                End If
                            End If
                        Next
                    End If

                    'transfer the assets and apply the deals
                    Dim _asstCount As Integer = 0
                    ' Writes one sheet row per accepted asset. Entries with no Ain, or whose type
                    ' is not structured finance, are skipped and do not use up a row, because
                    ' _asstCount only advances at the end of an accepted asset.
                    For Each iodPtflAssetStruct In lsassts
                        If (iodPtflAssetStruct.Ain Is Nothing) = False Then
                            With iodPtflAssetStruct.Ain

                                'check this is a structured finance asset
                                If (.AType Is Nothing) = False Then
                                    ' This test matters in the Asst path, where the entries have
                                    ' not been filtered by type.
                                    If LTrim(LCase(.AType.v)) = "structured finance" Then

                                        If (.AName Is Nothing) = False Then
                                            _cp = coords_.Item("ABSAssetName")
                                            ' The row is the region's top row plus the asset's
                                            ' position. For example, if ABSAssetName starts at row
                                            ' 4, the third accepted asset (_asstCount = 2) goes to
                                            ' row 6 in the same column.
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .AName.v
                                        End If

                                        If (.AID Is Nothing) = False Then
                                            _cp = coords_.Item("ABSAssetId")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .AID.v
                                        End If

                                        If (.ParVal Is Nothing) = False Then
                                            _cp = coords_.Item("ABSMasterNotional")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .ParVal.v
                                        End If

                                        If (.CBalDate Is Nothing) = False Then
                                            _cp = coords_.Item("ABSCurrentBalDate")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .CBalDate.v
                                        End If

                                        If Not (.MatDate Is Nothing) Then
                                            _cp = coords_.Item("ABSMaturity")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .MatDate.v
                                        End If


                                        If (.FRat Is Nothing) = False Then
                                            _cp = coords_.Item("ABSFitchRating")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .FRat.v
                                        End If

                                        If (.FStatus Is Nothing) = False Then
                                            _cp = coords_.Item("ABSFitchRatingStatus")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .FStatus.v
                                        End If

                                        If (.SPRat Is Nothing) = False Then
                                            _cp = coords_.Item("ABSAlternativeRating2")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .SPRat.v
                                        End If

                                        If (.SPStatus Is Nothing) = False Then
                                            _cp = coords_.Item("ABSAlternativeRatingStatus2")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .SPStatus.v
                                        End If

                                        If (.MRat Is Nothing) = False Then
                                            _cp = coords_.Item("ABSAlternativeRating1")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .MRat.v
                                        End If

                                        If (.MStatus Is Nothing) = False Then
                                            _cp = coords_.Item("ABSAlternativeRatingStatus1")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .MStatus.v
                                        End If

                                        If (.PDMlt Is Nothing) = False Then
                                            _cp = coords_.Item("ABSDPMultiplier")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .PDMlt.v
                                        End If

                                        If (.Seniority Is Nothing) = False Then
                                            ' Seniority is lower-cased and trimmed before lookup,
                                            ' so the mapping keys only match in that normalised
                                            ' form.
                                            Dim _seniority As String = .Seniority.v.ToLower.Trim()
                                            Dim _ABSSeniority As String = ""
                                            ' TryGetValue leaves the out value unset on a miss, so
                                            ' an unknown seniority is written as "N/A" rather than
                                            ' being left blank.
                                            If Not _ABSSeniorities.TryGetValue(_seniority, _ABSSeniority) Then
                                                _ABSSeniority = "N/A"
                                            End If
                                            _cp = coords_.Item("ABSSeniority")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = _ABSSeniority
                                        End If


                                        If (.RRMlt Is Nothing) = False Then
                                            _cp = coords_.Item("ABSRRMultiplier")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .RRMlt.v
                                        End If

                                        If (.ABSTrancheSize Is Nothing) = False Then
                                            _cp = coords_.Item("ABSTrancheSize")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .ABSTrancheSize.v
                                        End If

                                        If (.ABSZeroRat Is Nothing) = False Then
                                            _cp = coords_.Item("ABSZeroRRRating")
                                            _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .ABSZeroRat.v
                                        End If

                                        ' If a nested Issuer node exists, all issuer columns come
                                        ' only from it. In that case the asset-level IName, IID
                                        ' and similar fields are never consulted, even when the
                                        ' Issuer node lacks some of them.
                                        If (.Issuer Is Nothing) = False Then
                                            'the Issuer is in the issuer part of the xml
                                            If (.Issuer.IName Is Nothing) = False Then
                                                _cp = coords_.Item("ABSIssuerName")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .Issuer.IName.v
                                            End If

                                            If (.Issuer.IID Is Nothing) = False Then
                                                _cp = coords_.Item("ABSIssuerId")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .Issuer.IID.v
                                            End If

                                            If (.Issuer.ABSSubsector Is Nothing) = False Then
                                                _cp = coords_.Item("ABSSubSector")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .Issuer.ABSSubsector.v
                                            End If

                                            If (.Issuer.Country Is Nothing) = False Then
                                                _cp = coords_.Item("ABSCountry")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .Issuer.Country.v
                                            End If

                                            If (.Issuer.ABSOrigY Is Nothing) = False Then
                                                _cp = coords_.Item("ABSVintage")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .Issuer.ABSOrigY.v
                                            End If

                                            If (.Issuer.ABSStatic Is Nothing) = False Then
                                                _cp = coords_.Item("ABSStatic")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .Issuer.ABSStatic.v
                                            End If

                                        Else
                                            'The Issuer is in the asset part of the xml
                                            If (.IName Is Nothing) = False Then
                                                _cp = coords_.Item("ABSIssuerName")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .IName.v
                                            End If

                                            If (.IID Is Nothing) = False Then
                                                _cp = coords_.Item("ABSIssuerId")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .IID.v
                                            End If

                                            If (.ABSSubsector Is Nothing) = False Then
                                                _cp = coords_.Item("ABSSubSector")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .ABSSubsector.v
                                            End If

                                            If (.Country Is Nothing) = False Then
                                                _cp = coords_.Item("ABSCountry")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .Country.v
                                            End If

                                            If (.ABSOrigY Is Nothing) = False Then
                                                _cp = coords_.Item("ABSVintage")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .ABSOrigY.v
                                            End If

                                            If (.ABSStatic Is Nothing) = False Then
                                                _cp = coords_.Item("ABSStatic")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .ABSStatic.v
                                            End If

                                        End If

                                        ' Each asset-specific recovery rate is placed at a column
                                        ' offset equal to its index. For example, i = 2 lands two
                                        ' columns to the right of ABSAssetSpecificRRStart.
                                        ' WriteToXML writes the column offset as the index, so the
                                        ' two directions line up.
                                        If .RRASp Is Nothing = False Then
                                            _cp = coords_.Item("ABSAssetSpecificRRStart")
                                            For Each _rr In .RRASp
                                                If Not _rr Is Nothing Then
                                                    _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col + _rr.i) = _rr.v
                                                End If
                                            Next
                                        End If

                                        If Not .AoSch Is Nothing Then
                                            'copy out the annual amortisation schedule
                                            Dim _ind As Long = 0
                                            ' Values are placed by the month index stored in each
                                            ' schedule pair, matching WriteToXML: 12 goes to the
                                            ' first schedule column, 36 to the third. Nothing
                                            ' entries are skipped.
                                            For Each _am In .AoSch
                                                ' Nothing entries are expected here, because
                                                ' WriteToXML leaves a Nothing slot for each schedule
                                                ' column that has no readable value.
                                                If Not _am Is Nothing Then
                                                    _cp = coords_.Item("ABSAmortisationStart")
                                                    _ind = _am.i \ 12 - 1
                                                    _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col + _ind) = _am.v
                                                End If
                                            Next

                                        End If

                                        Dim _aout As pvXML.Aout = Nothing
                                        ' An Aout object takes precedence over the serialised
                                        ' AOstr form. When neither is present, the output columns
                                        ' for this row are left as they are in _data.
                                        If (iodPtflAssetStruct.Aout Is Nothing) = False Then
                                            _aout = New pvXML.Aout
                                            _aout = iodPtflAssetStruct.Aout
                                        ElseIf (iodPtflAssetStruct.AOstr Is Nothing) = False Then
                                            _aout = New pvXML.Aout
                                            _aout = pvXML.xmlUtils.GetAssetOutputfromString(iodPtflAssetStruct.AOstr)
                                        End If

                                        If (_aout Is Nothing) = False Then
                                            With _aout
                                                _cp = coords_.Item("ABSFinalRatingStringOut")
                                                ' The final rating and the zero-recovery rating are
                                                ' upper-cased; every other output value is copied as
                                                ' it is.
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = UCase(.ra)

                                                _cp = coords_.Item("ABSOneYearPDOut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .pd1y

                                                _cp = coords_.Item("ABSWALPDOut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .pdwal

                                                _cp = coords_.Item("ABSBaseCaseRROut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .rrbs

                                                _cp = coords_.Item("ABSAAARROut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .rr3a

                                                _cp = coords_.Item("ABSAARROut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .rr2a

                                                _cp = coords_.Item("ABSARROut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .rr1a

                                                _cp = coords_.Item("ABSBBBRROut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .rr3b

                                                _cp = coords_.Item("ABSBBRROut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .rr2b

                                                _cp = coords_.Item("ABSBRROut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .rr1b

                                                _cp = coords_.Item("ABSWeightedAverageMaturityOut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .wal

                                                _cp = coords_.Item("ABSExpectedLoss")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .el

                                                _cp = coords_.Item("ABSOcuSelectionOut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .ocs

                                                _cp = coords_.Item("ABSDPAdustmentOut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = .pdm

                                                _cp = coords_.Item("ABSZeroRRRatingOut")
                                                _data(_cp.TopLeft.Row + _asstCount, _cp.TopLeft.Col) = UCase(.ze)

                                            End With

                                        End If
                                        ' Advances only after an accepted asset, so the asset rows
                                        ' stay contiguous with no gaps left for skipped entries.
                                        _asstCount += 1
                                    End If
                                End If
                            End With
                        End If
                    Next
                End If

                ' Rebuilds block_ from the filled array instead of rereading the sheet.
                Refresh(_data)
                _cp = coords_.Item("ABSAssetId")
                Dim _num As Integer = NumberAssets(_data)
                ' Cuts the block down to the asset region's top row plus one row per asset. For
                ' example, if ABSAssetId starts at row 4 and there are 10 assets, the block keeps
                ' its first 14 rows.
                block_.TrimData(_cp.TopLeft.Row + _num)
            End Sub

            ''' <summary>
            ''' Reads each asset row from the sheet into a new IODataPtflAsst and appends the
            ''' results to xmlInput.Ptfl.Asst. xmlInput.Ptfl is dereferenced without a check, so it
            ''' must exist before this is called.
            ''' </summary>
            Public Overrides Sub WriteToXML(ByRef xmlInput As VBAdaptor.pvXML.IOData)
                Dim _int As Integer = 0
                Dim _str As String = ""
                Dim _dec As String = 0
                Dim _date As Date

                'how many elements in the amortisation schedule
                Dim _cO As CoordinatePair = coords_.Item("ABSAmortisationStart")
                ' The schedule length is the width of the amortisation region. For example,
                ' columns 20 to 29 give 10 yearly entries, covering months 12 to 120.
                Dim _nEle As Integer = _cO.BottomRight.Col - _cO.TopLeft.Col + 1

                'how many elements in the asset specific recovery amount arary
                Dim _aSp As CoordinatePair = coords_.Item("ABSAssetSpecificRRStart")
                ' The length of the recovery-rate array is likewise the width of its region.
                Dim _nrrEle As Integer = _aSp.BottomRight.Col - _aSp.TopLeft.Col + 1

                'how many assets 
                Dim _nAss As Integer = NumberAssets()

                'loop over the assets and make a dictionary of the issuers
                Dim _iss As New Dictionary(Of String, pvXML.Issuer)
                ' First pass: build one Issuer per issuer id, so that assets sharing an id can
                ' share a single Issuer node.
                For cnt As Integer = 0 To _nAss - 1
                    Dim _tmpI As New pvXML.Issuer
                    Dim _iName As String = ""
                    ' A row without a readable issuer id contributes no issuer, and its asset
                    ' later gets no Issuer node.
                    If GetObjectStr("ABSIssuerId", _iName, cnt, 0) Then
                        _tmpI.IID = New pvXML.TyStr With {.v = _iName}

                        If GetObjectStr("ABSIssuerName", _str, cnt, 0) Then
                            _tmpI.IName = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectStr("ABSSubSector", _str, cnt, 0) Then
                            _tmpI.ABSSubsector = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectStr("ABSCountry", _str, cnt, 0) Then
                            _tmpI.Country = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectStr("ABSStatic", _str, cnt, 0) Then
                            _tmpI.ABSStatic = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectInt("ABSVintage", _int, cnt, 0) Then
                            _tmpI.ABSOrigY = New pvXML.TyInt With {.v = _int}
                        End If

                        ' The first row seen for an id wins. Later rows with the same id but a
                        ' different name, country, subsector, static flag or vintage are not
                        ' reflected, and all assets with that id reference the same Issuer object.
                        If Not _iss.ContainsKey(_iName) Then
                            _iss.Add(_iName, _tmpI)
                        End If
                    End If
                Next

                'put out the attributes for each asset
                Dim _ods As New List(Of pvXML.IODataPtflAsst)()

                ' Second pass: one IODataPtflAsst per asset row, in sheet order.
                For cnt As Integer = 0 To _nAss - 1

                    _ods.Add(New pvXML.IODataPtflAsst)
                    Dim aine As New pvXML.Ain
                    With aine
                        ' The type is always set, so entries written here pass the structured
                        ' finance test in ReadFromXML.
                        .AType = New pvXML.TyStr With {.v = "structured finance"}

                        If GetObjectStr("ABSAssetName", _str, cnt, 0) Then
                            .AName = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectStr("ABSAssetId", _str, cnt, 0) Then
                            .AID = New pvXML.TyStr With {.v = _str}
                        End If

                        ' The Issuer is attached only when the row's issuer id is readable and was
                        ' collected in the first pass.
                        If GetObjectStr("ABSIssuerId", _str, cnt, 0) Then
                            Dim _tmpI As New pvXML.Issuer
                            If _iss.TryGetValue(_str, _tmpI) Then
                                .Issuer = _tmpI
                            End If
                        End If

                        If GetObjectDec("ABSMasterNotional", _dec, cnt, 0) Then
                            .ParVal = New pvXML.TyDec With {.v = CDec(_dec)}
                        End If

                        If GetObjectDate("ABSCurrentBalDate", _date, cnt, 0) Then
                            .CBalDate = New pvXML.TyDate With {.v = _date}
                        End If

                        If GetObjectDate("ABSMaturity", _date, cnt, 0) Then
                            .MatDate = New pvXML.TyDate With {.v = _date}
                        End If


                        If GetObjectStr("ABSFitchRating", _str, cnt, 0) Then
                            .FRat = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectStr("ABSFitchRatingStatus", _str, cnt, 0) Then
                            .FStatus = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectStr("ABSAlternativeRating2", _str, cnt, 0) Then
                            .SPRat = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectStr("ABSAlternativeRatingStatus2", _str, cnt, 0) Then
                            .SPStatus = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectStr("ABSAlternativeRating1", _str, cnt, 0) Then
                            .MRat = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectStr("ABSAlternativeRatingStatus1", _str, cnt, 0) Then
                            .MStatus = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectDec("ABSDPMultiplier", _dec, cnt, 0) Then
                            .PDMlt = New pvXML.TyDec With {.v = CDec(_dec)}
                        End If

                        If GetObjectStr("ABSSeniority", _str, cnt, 0) Then
                            .Seniority = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectDec("ABSRRMultiplier", _dec, cnt, 0) Then
                            .RRMlt = New pvXML.TyDec With {.v = CDec(_dec)}
                        End If

                        If GetObjectStr("ABSZeroRRRating", _str, cnt, 0) Then
                            .ABSZeroRat = New pvXML.TyStr With {.v = _str}
                        End If

                        If GetObjectDec("ABSTrancheSize", _dec, cnt, 0) Then
                            .ABSTrancheSize = New pvXML.TyDec With {.v = CDec(_dec)}
                        End If

                        'take the amortisation schedule
                        Dim _tmpA(_nEle - 1) As pvXML.Pair
                        ' The array always has one slot per schedule column. A cell without a
                        ' readable decimal leaves its slot as Nothing, and ReadFromXML skips such
                        ' slots.
                        For cntI = 0 To _nEle - 1
                            If GetObjectDec("ABSAmortisationStart", _dec, cnt, cntI) Then
                                _tmpA(cntI) = New pvXML.Pair
                                ' The index is the month at the end of each year: column 0 gives
                                ' 12 and column 2 gives 36. This is the inverse of the i \ 12 - 1
                                ' used in ReadFromXML.
                                _tmpA(cntI).i = (cntI + 1) * 12
                                _tmpA(cntI).v = CDec(_dec)
                            End If
                        Next
                        .AoSch = _tmpA

                        'and the asset specific recovery rates
                        Dim _tmpR(_nrrEle - 1) As pvXML.Pair
                        For cntI = 0 To _nrrEle - 1
                            If GetObjectDec("ABSAssetSpecificRRStart", _dec, cnt, cntI) Then
                                _tmpR(cntI) = New pvXML.Pair
                                ' The index is the plain column offset, which ReadFromXML adds
                                ' back to the start column.
                                _tmpR(cntI).i = cntI
                                _tmpR(cntI).v = CDec(_dec)
                            End If
                        Next
                        .RRASp = _tmpR

                    End With

                    ' Attaches the input record built above to this asset's entry.
                    _ods(cnt).Ain = New pvXML.Ain
                    _ods(cnt).Ain = aine

                    ' now provide an asset output structure in case an ASTROLOGER run follows
                    Dim aoute As New pvXML.Aout
                    ' Every output field first gets a default ("n/a" or 0), which a readable cell
                    ' then overwrites. The serialised string therefore always holds a value for
                    ' every field.
                    With aoute
                        .AType = "structured finance"
                        If GetObjectStr("ABSAssetId", _str, cnt, 0) Then
                            .AID = _str
                        End If

                        .AName = "n/a"
                        If GetObjectStr("ABSAssetName", _str, cnt, 0) Then
                            .AName = _str
                        End If

                        .ra = "n/a"
                        If GetObjectStr("ABSFinalRatingStringOut", _str, cnt, 0) Then
                            .ra = _str
                        End If

                        .pd1y = 0
                        If GetObjectDec("ABSOneYearPDOut", _dec, cnt, 0) Then
                            .pd1y = CDec(_dec)
                        End If

                        .pdwal = 0
                        If GetObjectDec("ABSWALPDOut", _dec, cnt, 0) Then
                            .pdwal = CDec(_dec)
                        End If

                        .rrbs = 0
                        If GetObjectDec("ABSBaseCaseRROut", _dec, cnt, 0) Then
                            .rrbs = CDec(_dec)
                        End If

                        .rr3a = 0
                        If GetObjectDec("ABSAAARROut", _dec, cnt, 0) Then
                            .rr3a = CDec(_dec)
                        End If

                        .rr2a = 0
                        If GetObjectDec("ABSAARROut", _dec, cnt, 0) Then
                            .rr2a = CDec(_dec)
                        End If

                        .rr1a = 0
                        If GetObjectDec("ABSARROut", _dec, cnt, 0) Then
                            .rr1a = CDec(_dec)
                        End If

                        .rr3b = 0
                        If GetObjectDec("ABSBBBRROut", _dec, cnt, 0) Then
                            .rr3b = CDec(_dec)
                        End If

                        .rr2b = 0
                        If GetObjectDec("ABSBBRROut", _dec, cnt, 0) Then
                            .rr2b = CDec(_dec)
                        End If

                        .rr1b = 0
                        If GetObjectDec("ABSBRROut", _dec, cnt, 0) Then
                            .rr1b = CDec(_dec)
                        End If

                        .wal = 0
                        ' The weighted average life is read as an integer, unlike the other
                        ' numeric outputs, which are decimals.
                        If GetObjectInt("ABSWeightedAverageMaturityOut", _int, cnt, 0) Then
                            .wal = _int
                        End If

                        .pdm = 0
                        If GetObjectDec("ABSDPAdustmentOut", _dec, cnt, 0) Then
                            .pdm = CDec(_dec)
                        End If

                        .el = 0
                        If GetObjectDec("ABSExpectedLoss", _dec, cnt, 0) Then
                            .el = CDec(_dec)
                        End If

                        .ocs = "n/a"
                        If GetObjectStr("ABSOcuSelectionOut", _str, cnt, 0) Then
                            .ocs = _str
                        End If

                        .ze = "n/a"
                        If GetObjectStr("ABSZeroRRRatingOut", _str, cnt, 0) Then
                            .ze = _str
                        End If

                        ' No sheet column feeds this field, so it is always "n/a".
                        .ind = "n/a"
                    End With

                    ' Stored as a string, which ReadFromXML turns back into an Aout with
                    ' GetAssetOutputfromString.
                    _ods(cnt).AOstr = pvXML.xmlUtils.GetSTRfromAssetOutput(aoute)
                Next

                'put out the result into the calling code, this is complicated by a need to possibly extend the array contained by the calling code
                If xmlInput.Ptfl.Asst Is Nothing Then
                    ' With no existing entries, the new list becomes the whole array; if there are
                    ' no assets, that is an empty array.
                    xmlInput.Ptfl.Asst = _ods.ToArray
                Else
                    ' Existing entries keep their positions and the new assets follow them.
                    Dim _n As Integer = xmlInput.Ptfl.Asst.GetLength(0)
                    ' The upper bound _n + _nAss - 1 gives room for _n + _nAss entries. For
                    ' example, 3 existing entries and 4 assets give a 7-slot array, with the new
                    ' assets in slots 3 to 6.
                    Dim _o As pvXML.IODataPtflAsst() = New pvXML.IODataPtflAsst(_n + _nAss - 1) {}
                    Array.Copy(xmlInput.Ptfl.Asst, _o, _n)
                    Array.Copy(_ods.ToArray(), 0, _o, _n, _ods.Count)
                    xmlInput.Ptfl.Asst = _o
                End If
            End Sub

            ''' <summary>
            ''' Rebuilds block_ from a supplied array instead of the sheet. Reset and ReadFromXML
            ''' use this to load data they hold in memory.
            ''' </summary>
            Public Overrides Sub Refresh(ByVal _data As Object(,))
                If IsValidWrapper = False Then
                    Return
                End If

                Dim _locs = coords_

                ' The helper's result replaces the parameter; the caller's array reference is not
                ' changed, because the parameter is passed ByVal.
                _data = RefreshCacheHelper(coords_, topLeft_, _data)

                Dim _cp = coords_.Item("ABSAssetId")
                Dim _nAss As Integer = NumberAssets(_data)
                ' The upper bound is inclusive, so the block has (asset count + start row of the
                ' asset region + 1) rows. For example, a start row of 3 and 5 assets give bounds 0
                ' to 8, which is 9 rows.
                Dim _db(_nAss + _cp.TopLeft(coords_.FirstCell).Row, _data.GetLength(1) - 1) As Object
                ' Array.Copy treats both arrays as flat and row-major. Because the column counts
                ' are equal, this copies whole leading rows and drops the rows past the last
                ' asset. The source must have at least as many rows as _db.
                Array.Copy(_data, _db, _db.Length)
                block_ = New Block(topLeft_, _db, blockName_)

                ' Inner blocks are added only when there is at least one asset. Validate and
                ' ValidateOutput test NumberInnerBlocks to decide whether to do their own checks.
                If _nAss > 0 Then
                    For Each _stc In InnerBlocksPresentHelper(coords_, _nAss)
                        block_.Add(_stc.Value, _stc.Key)
                    Next
                End If
            End Sub

            ''' <summary>
            ''' Rebuilds block_ from the worksheet. The rows read are limited by a coarse probe for
            ''' where the asset data ends.
            ''' </summary>
            Public Overrides Sub Refresh()

                If IsValidWrapper = False Then
                    Return
                End If

                Dim _locs = coords_

                'determine the number of rows which is the number between the upper and lower limits
                Dim _nrw As Integer = _locs.LastCell.Row - _locs.FirstCell.Row + 1
                ' _nrw and _ncl are the full size of the layout; the probe below only samples rows
                ' inside it.
                Dim _ncl As Integer = _locs.LastCell.Col - _locs.FirstCell.Col + 1

                'incrementally read past the end of that region until there is a blank row at which point one assumes all the assets have been found
                Dim _rtst As Integer = 1000, _isBlank As Boolean
                ' Samples one row every 1000 rows, starting at offset 1000, while still inside the
                ' layout. If the layout has 1000 rows or fewer, the loop never runs.
                While _rtst < _nrw

                    ' Reads a single row, _ncl cells wide, at the probe offset from the top-left
                    ' cell.
                    Dim _dtst(,) = pvUtilities.GetData(Of Object)(topLeft_.Worksheet, topLeft_.Range.Offset(_rtst, 0), 1, _ncl, True, Nothing)
                    _isBlank = False
                    Dim _ct As Integer
                    For _ct = 0 To _dtst.GetLength(1) - 1
                        ' The flag is set as soon as the sampled row holds any non-Nothing cell.
                        If (_dtst(0, _ct) Is Nothing) = False Then
                            _isBlank = True
                            Exit For
                        End If
                    Next

                    ' The first sampled row with no values ends the probe. Rows below it are not
                    ' read even if they hold assets.
                    If _isBlank = False Then
                        Exit While
                    End If

                    _rtst += 1000

                End While

                ' Keeps the row count inside the layout. For example, with _nrw = 5000, where rows
                ' 1000 and 2000 hold data but row 3000 does not, _rtst is 3000. With _nrw = 800,
                ' it is 800.
                _rtst = Math.Min(_rtst, _nrw)

                Dim _cp = coords_.Item("ABSAssetId")
                ' The probe offset counts from the top-left cell, so the asset region's start row
                ' is added on top of it in the read below.
                Dim _topOfAss As Integer = _cp.TopLeft(coords_.FirstCell).Row

                ' One bulk read of the sampled extent; NumberAssets then decides how many of these
                ' rows belong to assets.
                Dim _data As Object(,) = pvUtilities.GetData(Of Object)(topLeft_.Worksheet, topLeft_.Range, _rtst + _topOfAss, _ncl, True, Nothing)
                Dim _nAss As Integer = NumberAssets(_data)
                Dim _db(_nAss + _cp.TopLeft(coords_.FirstCell).Row, _data.GetLength(1) - 1) As Object
                Array.Copy(_data, _db, _db.Length)
                block_ = New Block(topLeft_, _db, blockName_)

                If _nAss > 0 Then
                    For Each _stc In InnerBlocksPresentHelper(coords_, _nAss)
                        block_.Add(_stc.Value, _stc.Key)
                    Next
                End If

            End Sub

            ''' <summary>
            ''' Applies its own checks only when there is at least one asset; otherwise it defers to
            ''' the base class. ValidateAssets must run before ValidateDropDownMenus, because it
            ''' fills _REITCoords, which the seniority lists depend on.
            ''' </summary>
            Public Overrides Function Validate() As pvUtilities.ValidationErrorReport

                'OK, so revalidate the worksheet, check that perhaps a few assets have been deleted or added
                If IsValidWrapper And block_.NumberInnerBlocks > 0 Then
                    Dim _bc As New Collection
                    Dim _REITCoords As New Collection
                    Dim _ret As New pvUtilities.ValidationErrorReport

                    'validate the asset dependent columns
                    ValidateAssets(block_.AllData, _bc, _REITCoords)
                    ' Re-applies the drop-down lists on every validation, sized to the current
                    ' asset count, so added or deleted rows are covered.
                    ValidateDropDownMenus(_REITCoords)
                    ValidateAmortisationSchedule(block_.AllData, _bc)
                    _ret.SheetName = coords_.SheetName
                    _ret.FirstCellName = coords_.FirstCellName
                    ' The collected bad cells are turned into coordinates relative to cell A1,
                    ' using the layout's first cell.
                    _ret.BadCells = New List(Of XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, _bc))
                    Return _ret
                End If

                ' Reached when the wrapper is invalid or there are no assets.
                Return MyBase.Validate
            End Function

            ''' <summary>
            ''' Checks the output columns of each asset row in the same way Validate checks the
            ''' inputs, falling back to the base class when there are no assets.
            ''' </summary>
            Public Overrides Function ValidateOutput() As pvUtilities.ValidationErrorReport

                'OK, so revalidate the worksheet, check that perhaps a few assets have been deleted or added
                If IsValidWrapper AndAlso block_.NumberInnerBlocks > 0 Then
                    Dim _bc As New Collection
                    ' ValidateAssetOutputs collects any bad cells into _bc.
                    ValidateAssetOutputs(block_.AllData, _bc)
                    Dim _ret As New pvUtilities.ValidationErrorReport
                    _ret.SheetName = coords_.SheetName
                    _ret.FirstCellName = coords_.FirstCellName
                    _ret.BadCells = New List(Of XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, _bc))
                    Return _ret
                End If

                Return MyBase.ValidateOutput
            End Function

            ''' <summary>
            ''' Restores the block to the snapshot taken at the end of Initialise, writes it back to
            ''' the sheet and removes the cell colours.
            ''' </summary>
            Public Overrides Sub Reset()
                If IsValidWrapper Then
                    ' This overload reloads block_ from originalData_ without rereading the sheet,
                    ' so Publish writes the snapshot out.
                    Refresh(originalData_)
                    Publish()
                    ClearColours()
                End If
            End Sub

            ''' <summary>
            ''' Empties block_, then writes the empty block to the sheet and clears colours.
            ''' Initialise calls this before loading XML, so stale rows do not survive.
            ''' </summary>
            Public Overrides Sub Clear()
                If IsValidWrapper Then
                    block_.ClearAllData()
                    Publish()
                    ClearColours()
                End If
            End Sub

            ''' <summary>
            ''' Removes fill colours from the asset area and unlocks its cells, with sheet
            ''' protection lifted only while this runs.
            ''' </summary>
            Public Overrides Sub ClearColours()
                If IsValidWrapper Then

                    ' The sheet has to be unprotected before its formatting can change; it is
                    ' protected again at the end.
                    ProtectSheet(topLeft_.Worksheet, "narses_sheets", False)

                    Dim _rg As XL.Range = Nothing
                    Dim _rg2 As XL.Range = Nothing
                    Try

                        'use the assetName field
                        Dim _cor As CoordinatePair = coords_.Item("ABSAssetName")
                        If (_cor Is Nothing) = False Then
                            Dim _tl2 = _cor.TopLeft
                            _rg = topLeft_.Range.Offset(_tl2.Row, _tl2.Col)
                            ' The range runs from the ABSAssetName start to the layout's last
                            ' cell, inclusive. For example, a start of (3, 0) and a last cell of
                            ' (50, 40) give 48 rows by 41 columns.
                            _rg = _rg.Resize(coords_.LastCell.Row - _tl2.Row + 1, coords_.LastCell.Col - _tl2.Col + 1)
                        End If


                        With _rg
                            'clear colours
                            .Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
                            ' Unlocked cells stay editable by the user once protection is
                            ' restored.
                            .Locked = False

                        End With
                    Finally
                        ' Releases the COM range objects whether or not the formatting succeeded.
                        ReleaseAnyComObject(_rg)
                        ReleaseAnyComObject(_rg2)
                    End Try

                    ' Restores protection after the formatting changes.
                    ProtectSheet(topLeft_.Worksheet, "narses_sheets", True)
                End If
            End Sub

            ''' <summary>
            ''' Delegates to the shared helper, using this wrapper's layout.
            ''' </summary>
            Public Overrides Sub HideRegion(ByVal _region As DataModel.Locations.HidableRegions, ByVal _hide As Boolean, ByVal _bycols As Boolean)
                HideRegionHelper(_region, _hide, _bycols, coords_)
            End Sub

            Private Sub ValidateAmortisationSchedule(ByRef _data As Object(,), ByRef _badCoords As Collection)
            End Sub

            ''' <summary>
            ''' Writes each source list to a row to the right of the layout, then attaches it as a
            ''' drop-down to the matching column for all asset rows. It re-applies the seniority
            ''' drop-down to the rows in _REITsCoords using the REIT list.
            ''' </summary>
            Private Sub ValidateDropDownMenus(ByRef _REITsCoords As Collection)
                Dim _yes As List(Of String) = globalData.ValidationData.Instance().GetYesNoList()
                Dim _seniority As List(Of String) = globalData.ValidationData.Instance().GetABSSeniorityList()
                Dim _country As List(Of String) = globalData.ValidationData.Instance().GetCountryList()
                Dim _fitch As List(Of String) = globalData.ValidationData.Instance().GetFitchRatingsList()
                Dim _ratingStatus As List(Of String) = globalData.ValidationData.Instance().GetRatingStatusList()
                Dim _moodys As List(Of String) = globalData.ValidationData.Instance().GetMoodysRatingsList()
                Dim _vintage As List(Of String) = globalData.ValidationData.Instance().GetABSVintageList()
                Dim _subsector As List(Of String) = globalData.ValidationData.Instance().GetABSSubSectorList()
                Dim _zeroRR As List(Of String) = globalData.ValidationData.Instance().GetZeroRRRatingList()
                Dim _yesNoBlank As List(Of String) = globalData.ValidationData.Instance().GetYesNoBlankList()
                Dim _reitseniorities As List(Of String) = globalData.ValidationData.Instance().GetREITSeniorityList

                ' The dictionary maps region names to coordinates; each list is set only for the
                ' regions present in it.
                Dim _cpds As Dictionary(Of String, CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)
                Dim _cop As New CoordinatePair(Nothing, Nothing)
                Dim _nAss As Integer = NumberAssets()

                'define the column that the lists will be placed
                Dim _colListLeft As Integer = 0
                ' The lists begin five columns past the layout's last column. Each list takes its
                ' own row, offset 0 to 9 from the top, and runs across the columns from this one.
                Dim _newListLeft As Integer = coords_.LastCell.Col + 5    'this constant is held in PortfolioPreferences but has not been included here

                ' Validation rules cannot be changed on a protected sheet, so protection is lifted
                ' here and restored at the end.
                ProtectSheet(topLeft_.Worksheet, "narses_sheets", False)

                'Put New Drop-Down menus over ABSCountry, ABSVintage and ABSSubSector:
                If _cpds.TryGetValue("ABSCountry", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    ' Each call takes the target cells, the list name, the sheet cell where the
                    ' list is written and the list values. Country goes in list row 0, subsector
                    ' 1, Fitch 2, zero recovery 3, Moody's 4, rating status 5, yes/no/blank 6,
                    ' vintage 7, seniority 8 and REIT seniority 9.
                    pvUtilities.ResetValidationListWithRangeFormula(_comboRange, CountryValidationListName, False,
                                                                       topLeft_.Range.Offset(_colListLeft, _newListLeft), topLeft_.Workbook, topLeft_.Worksheet,
                                                                       _country, New XlCoordinate(_colListLeft, _newListLeft), New XlCoordinate(_colListLeft, _newListLeft + _country.Count), True)

                End If
                If _cpds.TryGetValue("ABSSubSector", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)
                    pvUtilities.ResetValidationListWithRangeFormula(_comboRange, SubSectorValidationListName, False,
                                                                        topLeft_.Range.Offset(_colListLeft + 1, _newListLeft), topLeft_.Workbook, topLeft_.Worksheet,
                                                                        _subsector, New XlCoordinate(_colListLeft + 1, _newListLeft), New XlCoordinate(_colListLeft + 1, _newListLeft + _subsector.Count), True)

                End If


                If _cpds.TryGetValue("ABSFitchRating", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    pvUtilities.ResetValidationListWithRangeFormula(_comboRange, FitchRatingsListName, False,
                                                                        topLeft_.Range.Offset(_colListLeft + 2, _newListLeft), topLeft_.Workbook, topLeft_.Worksheet,
                                                                        _fitch.ConvertAll(Of String)(AddressOf pvUtilities.CapitaliseAll), New XlCoordinate(_colListLeft + 2, _newListLeft), New XlCoordinate(_colListLeft + 2, _newListLeft + _fitch.Count), True)


                End If

                If _cpds.TryGetValue("ABSAlternativeRating2", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    ' No list is written here. The formula refers to the same name that the Fitch
                    ' branch above passes as FitchRatingsListName, so this column shares that
                    ' list.
                    pvUtilities.ResetValidationList(_comboRange, "=AbsFitchRatingsList", True, True)

                End If

                If _cpds.TryGetValue("ABSZeroRRRating", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    pvUtilities.ResetValidationListWithRangeFormula(_comboRange, ZeroRRratingListName, False,
                                                                        topLeft_.Range.Offset(_colListLeft + 3, _newListLeft), topLeft_.Workbook, topLeft_.Worksheet,
                                                                        _zeroRR.ConvertAll(Of String)(AddressOf pvUtilities.CapitaliseAll), New XlCoordinate(_colListLeft + 3, _newListLeft), New XlCoordinate(_colListLeft + 3, _newListLeft + _zeroRR.Count), True)


                End If


                If _cpds.TryGetValue("ABSAlternativeRating1", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    pvUtilities.ResetValidationListWithRangeFormula(_comboRange, MoodysRatingsListName, False,
                                                                        topLeft_.Range.Offset(_colListLeft + 4, _newListLeft), topLeft_.Workbook, topLeft_.Worksheet,
                                                                        _moodys.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), New XlCoordinate(_colListLeft + 4, _newListLeft), New XlCoordinate(_colListLeft + 4, _newListLeft + _moodys.Count), True)

                End If

                If _cpds.TryGetValue("ABSFitchRatingStatus", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    pvUtilities.ResetValidationListWithRangeFormula(_comboRange, RatingStatusListName, False,
                                                                        topLeft_.Range.Offset(_colListLeft + 5, _newListLeft), topLeft_.Workbook, topLeft_.Worksheet,
                                                                        _ratingStatus.ConvertAll(Of String)(AddressOf pvUtilities.CapitaliseAll), New XlCoordinate(_colListLeft + 5, _newListLeft), New XlCoordinate(_colListLeft + 5, _newListLeft + _ratingStatus.Count), True)


                End If


                If _cpds.TryGetValue("ABSAlternativeRatingStatus1", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    ' Both alternative rating status columns reuse the list named by
                    ' RatingStatusListName, which the Fitch status branch sets up.
                    pvUtilities.ResetValidationList(_comboRange, "=AbsRatingStatusList", True, True)


                End If

                If _cpds.TryGetValue("ABSAlternativeRatingStatus2", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    pvUtilities.ResetValidationList(_comboRange, "=AbsRatingStatusList", True, True)
                End If

                If _cpds.TryGetValue("ABSStatic", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    pvUtilities.ResetValidationListWithRangeFormula(_comboRange, yesnoblankListName, False,
                                                                        topLeft_.Range.Offset(_colListLeft + 6, _newListLeft), topLeft_.Workbook, topLeft_.Worksheet,
                                                                        _yesNoBlank, New XlCoordinate(_colListLeft + 6, _newListLeft), New XlCoordinate(_colListLeft + 6, _newListLeft + _yesNoBlank.Count), True)

                End If

                If _cpds.TryGetValue("ABSVintage", _cop) Then

                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    pvUtilities.ResetValidationListWithRangeFormula(_comboRange, VintageYearListName, False,
                                                                        topLeft_.Range.Offset(_colListLeft + 7, _newListLeft), topLeft_.Workbook, topLeft_.Worksheet,
                                                                        _vintage, New XlCoordinate(_colListLeft + 7, _newListLeft), New XlCoordinate(_colListLeft + 7, _newListLeft + _vintage.Count), True)

                End If

                Dim _cln As Integer


                If _cpds.TryGetValue("ABSSeniority", _cop) Then
                    'Setting the non-REIT validation range
                    Dim _xlcord As XlCoordinate = _cop.TopLeft
                    ' The column is remembered so that the REIT cells below are taken from the
                    ' same seniority column.
                    _cln = _xlcord.Col
                    Dim _comboRange As XL.Range = topLeft_.Range.Offset(_xlcord.Row, _xlcord.Col).Resize(_nAss, 1)

                    pvUtilities.ResetValidationListWithRangeFormula(_comboRange, SeniorityListName, False,
                                                                        topLeft_.Range.Offset(_colListLeft + 8, _newListLeft), topLeft_.Workbook, topLeft_.Worksheet,
                                                                        _seniority.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), New XlCoordinate(_colListLeft + 8, _newListLeft), New XlCoordinate(_colListLeft + 8, _newListLeft + _seniority.Count), True)


                    'Setting the REIT validation range
                    Dim _REITComboRange As XL.Range = Nothing
                    ' Joins the seniority cell of each REIT row into a single range with Union, so
                    ' one validation call covers them all.
                    For Each _xlc As XlCoordinate In _REITsCoords
                        If _REITComboRange Is Nothing Then
                            _REITComboRange = topLeft_.Range.Offset(_xlc.Row, _cln)
                        Else
                            _REITComboRange = topLeft_.Workbook.Application.Union(_REITComboRange, topLeft_.Range.Offset(_xlc.Row, _cln))
                        End If
                    Next

                    ' This runs after the general seniority list has been set on the whole column.
                    ' As a result, the REIT rows end up with the REIT seniority choices, while
                    ' every other row keeps the general ones.
                    pvUtilities.ResetValidationListWithRangeFormula(_REITComboRange, REITSeniorityListName, False,
                                                                        topLeft_.Range.Offset(_colListLeft + 9, _newListLeft), topLeft_.Workbook, topLeft_.Worksheet,
                                                                        _reitseniorities.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), New XlCoordinate(_colListLeft + 9, _newListLeft), New XlCoordinate(_colListLeft + 9, _newListLeft + _reitseniorities.Count), True)
                End If

                ' Restores protection after all the validation changes.
                ProtectSheet(topLeft_.Worksheet, "narses_sheets", True)

            End Sub

        End Class

    End Module
End Namespace
