' Moves the PF portfolio area of an Excel workbook between the worksheet and the IOData XML model.
' MakeWrapper creates pvWrapperPortfolioPF. Its Initialise builds the cell map coords_, reads the
' sheet into block_, clears it, fills it from XML, publishes it and keeps a snapshot for Reset.
' ReadFromXML and WriteToXML share one layout: one row per PF asset, one row per distinct issuer
' ID, and one sovereign row per country, where each country comes from an issuer's local region
' through the validation data's region-to-country map. Both Refresh overloads size block_ to the
' larger of the asset and issuer counts and attach one inner block per data-entry area, which
' Validate and the drop-down setup depend on. Colour clearing and drop-down setup unprotect the
' sheet first and protect it again afterwards.
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.pvXML
Imports VBAdaptor.PcmTypes

Namespace DataModel.Wrappers

    ''' <summary>
    ''' PF portfolio top 
    ''' Wrapper class for the pf portfolio top
    ''' </summary>
    Public Module PFPortfolio

        ''' <summary>
        ''' Entry point for all pf portfolio stuff
        ''' </summary>
        ''' <param name="_wkbk">workbook for which we are constructing the wrapper</param>
        ''' <returns>wrapper for pf portfolio</returns>
        Public Function MakeWrapper(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook) As WrapperBase
            ' Only constructs the wrapper. coords_, block data and the originalData_ snapshot used
            ' by Reset are set up later by Initialise, and the other members read coords_ and
            ' block_, so Initialise has to run before them.
            Return New pvWrapperPortfolioPF(_wkbk)
        End Function

        ''' <summary>
        '''   wrapper class for pf portfolio sheet
        ''' </summary>
        Partial Public Class pvWrapperPortfolioPF
            Inherits VBAdaptor.DataModel.Wrappers.ExcelWrapperBase
            ''' <summary>
            ''' Names of the workbook lists that ValidateDropDownMenus writes onto the sheet.
            ''' Several later validation formulas refer to these lists by literal text; for example
            ''' "=PFSeniorityList" is the value of SeniorityListName. Renaming a constant therefore
            ''' also means changing those formula strings.
            ''' </summary>
            Protected Const CountryValidationListName As String = "PFCountryValidationListName"
            Protected Const IndustryValidationListName As String = "PFIndustryValidationListName"
            Protected Const yesListName As String = "PFYesList"
            Protected Const SeniorityListName As String = "PFSeniorityList"
            Protected Const FitchRatingsListName As String = "PFFitchRatingsList"
            Protected Const MoodysRatingsListName As String = "PFMoodysRatingsList"
            Protected Const RatingStatusListName As String = "PFRatingStatusList"
            ''' <summary>
            '''   just converts a string to lowercase
            ''' </summary>
            Protected ReadOnly makeLowerCase As Converter(Of String, String) = AddressOf LCase

            ''' <summary>
            ''' create wrapper for given workbook uses firstcell to retrieve locations and create Block
            ''' </summary>
            ''' <param name="_wkbk">workbook to wrap</param>
            ''' <remarks>originally in this method we were using a name called something like PFAssetIdHardLoad to get the top left of the PF portfolio
            ''' now we have a name called PFFirstCell which should act in lieu..</remarks>
            Public Sub New(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook)
                ' The name passed to the base constructor identifies the first cell of the PF
                ' area. Initialise later builds coords_ from topLeft_, so every area offset in
                ' this class is relative to that cell.
                MyBase.New(_wkbk, "PFFirstCell")
                ' blockName_ labels every Block that the Refresh overloads create, so it has to be
                ' set before Initialise calls Refresh.
                Me.blockName_ = "PFPortfolioTop"
            End Sub

            ''' <summary>
            '''   create coords and fill block
            ''' </summary>
            ''' <param name = "xmlInput">xmlInput to be filled with data</param>
            Public Overrides Sub Initialise(ByRef xmlInput As IOData)
                ' coords_ has to exist before Refresh runs, because both Refresh overloads read
                ' the first cell, the last cell and the PFAssetId position from it.
                coords_ = New LocationsPortfolioPF(topLeft_)
                Me.Refresh()

                ' When the wrapper is not valid the method stops here. No clearing, XML reading or
                ' snapshot then takes place, originalData_ stays unset, and Reset also returns
                ' early through its own IsValidWrapper check.
                If Not Me.IsValidWrapper Then Return
                ' Clear empties the block, publishes it and resets the colours before ReadFromXML
                ' fills it. ReadFromXML writes only the cells for which the XML supplies a value.
                Me.Clear()  'make sure everything is empty

                'read from the xml into the sheet
                Me.ReadFromXML(xmlInput)

                'now publish the results
                Me.Publish()

                'now make a copy of the original data
                ReDim originalData_(block_.AllData.GetLength(0) - 1, block_.AllData.GetLength(1) - 1)
                ' originalData_ gets the same two dimensions as block_.AllData, so copying
                ' AllData.Length elements copies the whole grid. Example: a 12 x 40 block gives a
                ' 12 x 40 snapshot of 480 elements. Reset rebuilds the block from this snapshot.
                Array.Copy(block_.AllData, originalData_, block_.AllData.Length)

            End Sub

            ''' <summary>
            '''   number of issuers in the block
            ''' </summary>
            Public Function NumberIssuers() As Integer
                ' Counts issuers with NumberItems, starting from the PFIssuerId cell of the
                ' current block. WriteToXML reads exactly this many issuer rows.
                Return pvUtilities.NumberItems(coords_("PFIssuerId").TopLeft, block_.AllData)
            End Function

            ''' <summary>
            '''   number of sovereigns in the block
            ''' </summary>
            Public Function NumberSovereigns() As Integer
                ' Counts sovereign rows from the PFSovName cell. WriteToXML reads exactly this
                ' many rows of the sovereign table, so this count decides how many sovereigns are
                ' exported.
                Return pvUtilities.NumberItems(coords_("PFSovName").TopLeft, block_.AllData)
            End Function

            ''' <summary>
            '''   number of issuers in the given data
            ''' </summary>
            ''' <param name="_data">data to count in</param>
            Public Function NumberIssuers(ByVal _data(,) As Object) As Integer
                ' Same count as the parameterless overload, but over a grid the caller supplies.
                ' Both Refresh overloads use this form to size the block from freshly read data
                ' before block_ is replaced.
                Return pvUtilities.NumberItems(coords_("PFIssuerId").TopLeft, _data)
            End Function

            ''' <summary>
            '''   read data from xml to sheet
            ''' </summary>
            ''' <param name = "xmlInput">model xml data</param>
            ''' <remarks></remarks>
            Public Overrides Sub ReadFromXML(ByRef xmlInput As IOData)
                Dim coordPair As CoordinatePair = Nothing
                ' data is the grid every write below goes into. Each cell is addressed as the
                ' TopLeft of a named area from coords_, plus a row offset: i for assets,
                ' assetCount for issuers and issuerCount for sovereigns.
                Dim data(,) As Object = RefreshCacheHelper(coords_, Me.topLeft_)
                ' The map is keyed by lower-cased local region and gives the country. It is used
                ' twice below: to pick one issuer per country, and to name the sovereign rows.
                Dim localRegionToCountry As Dictionary(Of String, String) = globalData.ValidationData.Instance.GetPFLocalRegionToCountryMap

                'build a map of ISSUER_ID to ISSUER
                Dim allIssuerIID As New Dictionary(Of String, VBAdaptor.pvXML.Issuer)
                'build a map of country to the first ISSUER found in it
                Dim allIssuers As New Dictionary(Of String, VBAdaptor.pvXML.Issuer)
                '1. pfAsset
                If xmlInput.Ptfl IsNot Nothing Then
                    'now we have to extract all the assets into a list
                    Dim singleAssets As New List(Of IODataPtflAsst)
                    ' Ptfl.Asst may be absent. The assets are copied into a list, so an empty or
                    ' missing list simply produces no asset rows.
                    If xmlInput.Ptfl.Asst IsNot Nothing Then
                        For Each s As IODataPtflAsst In xmlInput.Ptfl.Asst
                            singleAssets.Add(s)
                        Next
                    End If
                    ' i counts only accepted PF assets. It is therefore the sheet row offset for
                    ' the next PF asset, not the asset's position in the XML list.
                    Dim i As Integer = 0
                    For Each singleIO As IODataPtflAsst In singleAssets
                        If singleIO.Ain IsNot Nothing Then
                            ' The AType test that follows accepts an asset only when its type,
                            ' lower-cased and with leading spaces removed, equals "pf". Other
                            ' assets are skipped and use up no sheet row. Example: assets typed
                            ' pf, corp, pf land in rows 0 and 1.
                            Dim assetInput As Ain = singleIO.Ain
                            'catch messed up ordering of portfolio
                            If assetInput.AType IsNot Nothing AndAlso Not (LTrim(LCase(assetInput.AType.v)) <> "pf") Then
                                If assetInput.AName IsNot Nothing Then
                                    coordPair = coords_("PFAssetName")
                                    ' Each optional XML element is written only when it is
                                    ' present. A missing element leaves that cell as it was in
                                    ' data.
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.AName.v
                                End If
                                If assetInput.AID IsNot Nothing Then
                                    coordPair = coords_("PFAssetId")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.AID.v
                                End If
                                If assetInput.ParVal IsNot Nothing Then
                                    coordPair = coords_("PFMasterNotional")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.ParVal.v
                                End If
                                If assetInput.CBalDate IsNot Nothing Then
                                    coordPair = coords_("PFCurrentBalDate")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.CBalDate.v
                                End If
                                If assetInput.MatDate IsNot Nothing Then
                                    coordPair = coords_("PFMaturity")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.MatDate.v
                                End If
                                If assetInput.FRat IsNot Nothing Then
                                    coordPair = coords_("PFFitchRating")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.FRat.v
                                End If
                                If assetInput.FStatus IsNot Nothing Then
                                    coordPair = coords_("PFFitchRatingStatus")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.FStatus.v
                                End If
                                If assetInput.SPRat IsNot Nothing Then
                                    coordPair = coords_("PFAlternativeRating2")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.SPRat.v
                                End If
                                If assetInput.SPStatus IsNot Nothing Then
                                    coordPair = coords_("PFAlternativeRatingStatus2")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.SPStatus.v
                                End If
                                If assetInput.MRat IsNot Nothing Then
                                    coordPair = coords_("PFAlternativeRating1")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.MRat.v
                                End If
                                If assetInput.MStatus IsNot Nothing Then
                                    coordPair = coords_("PFAlternativeRatingStatus1")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.MStatus.v
                                End If
                                If assetInput.PDMlt IsNot Nothing Then
                                    coordPair = coords_("PFDPMultiplier")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.PDMlt.v
                                End If
                                If assetInput.Seniority IsNot Nothing Then
                                    coordPair = coords_("PFSeniority")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.Seniority.v
                                End If
                                If assetInput.RRMlt IsNot Nothing Then
                                    coordPair = coords_("PFRRMultiplier")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.RRMlt.v
                                End If

                                ' PFEASD is the only asset input here with a default. When the XML
                                ' lacks it the cell gets 1.0, so a later WriteToXML exports 1.0
                                ' for that asset.
                                If assetInput.PFEASD IsNot Nothing Then
                                    coordPair = coords_("PFEASD")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.PFEASD.v
                                Else
                                    coordPair = coords_("PFEASD")
                                    data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = 1.0
                                End If

                                If assetInput.Issuer IsNot Nothing Then
                                    If assetInput.Issuer.IID IsNot Nothing Then
                                        coordPair = coords_("PFAssetIssuerID")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = assetInput.Issuer.IID.v
                                        ' Only the first Issuer seen for an IID is kept in
                                        ' allIssuerIID. Later assets with the same IID still get
                                        ' the IID in their own row, but their issuer details do
                                        ' not reach the issuer table.
                                        If Not allIssuerIID.ContainsKey(assetInput.Issuer.IID.v) Then allIssuerIID.Add(assetInput.Issuer.IID.v, assetInput.Issuer)
                                    End If
                                End If
                                'RRASp
                                If assetInput.RRASp IsNot Nothing Then
                                    ' RRASp pairs are placed by their index: a pair with i = 3
                                    ' goes three columns to the right of PFAssetSpecificRRStart.
                                    ' WriteToXML writes these pairs back with i set to the column
                                    ' offset, so the index survives a round trip.
                                    coordPair = coords_("PFAssetSpecificRRStart")
                                    For Each p As Pair In assetInput.RRASp
                                        If p IsNot Nothing Then
                                            data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col + p.i) = p.v
                                        End If
                                    Next
                                End If
                                If assetInput.AoSch IsNot Nothing Then
                                    ' Amortisation points are written left to right in the order
                                    ' they are met, and each point's own index is ignored. Nothing
                                    ' entries are skipped without leaving a gap. WriteToXML
                                    ' exports these columns with i = 12, 24, 36 and so on.
                                    Dim index As Int64 = 0
                                    For Each point As Pair In assetInput.AoSch
                                        If point IsNot Nothing Then
                                            coordPair = coords_("PFAmortisationStart")
                                            data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col + index) = point.v
                                            index += 1
                                        End If
                                    Next
                                End If

                                'read RATAS data from Aout
                                Dim assetOutput As Aout = Nothing
                                'handle currently existing cases where IOData.Ptfl.Asst(i).Aout is null but instead IOData.Ptfl.Asst(i).AOstr is filled in
                                If singleIO.Aout IsNot Nothing Then
                                    ' Results come from Aout when it is present, and otherwise
                                    ' from AOstr parsed by xmlUtils.GetAssetOutputfromString.
                                    ' WriteToXML fills only AOstr, so this fallback is what lets
                                    ' an exported file be read back.
                                    assetOutput = New Aout
                                    assetOutput = singleIO.Aout
                                ElseIf singleIO.AOstr IsNot Nothing Then
                                    assetOutput = New Aout
                                    assetOutput = xmlUtils.GetAssetOutputfromString(singleIO.AOstr)
                                End If

                                If assetOutput IsNot Nothing Then
                                    With assetOutput

                                        ' Unlike the inputs, every output field is written
                                        ' whenever an output object exists. The rating string is
                                        ' upper-cased on the way in.
                                        coordPair = coords_("PFFinalRatingStringOut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = UCase(.ra)
                                        coordPair = coords_("PFOneYearPDOut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .pd1y
                                        coordPair = coords_("PFWALPDOut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .pdwal
                                        coordPair = coords_("PFBaseCaseRROut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .rrbs
                                        coordPair = coords_("PFAAARROut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .rr3a
                                        coordPair = coords_("PFAARROut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .rr2a
                                        coordPair = coords_("PFARROut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .rr1a
                                        coordPair = coords_("PFBBBRROut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .rr3b
                                        coordPair = coords_("PFBBRROut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .rr2b
                                        coordPair = coords_("PFBRROut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .rr1b

                                        coordPair = coords_("PFWeightedAverageMaturityOut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .wal
                                        coordPair = coords_("PFExpectedLoss")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .el
                                        coordPair = coords_("PFOcuSelectionOut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .ocs
                                        coordPair = coords_("PFDPAdustmentOut")
                                        data(coordPair.TopLeft.Row + i, coordPair.TopLeft.Col) = .pdm
                                    End With
                                End If
                                ' Only PF assets advance i, which keeps the asset rows contiguous
                                ' from the first asset row down.
                                i += 1
                            End If
                        End If
                    Next
                End If

                '2. pfIssuer
                Dim assetCount As Integer = 0
                ' Issuer rows are written in the order allIssuerIID enumerates, one row per
                ' distinct IID, independently of the asset rows. Here assetCount is the issuer row
                ' offset.
                For Each singleIssuerDef As System.Collections.Generic.KeyValuePair(Of String, VBAdaptor.pvXML.Issuer) In allIssuerIID
                    Dim issuerDef As Issuer = singleIssuerDef.Value

                    If issuerDef.IID IsNot Nothing Then
                        coordPair = coords_("PFIssuerId")
                        data(coordPair.TopLeft.Row + assetCount, coordPair.TopLeft.Col) = issuerDef.IID.v
                    End If
                    ' An issuer without IType is written as "municipal", so WriteToXML later
                    ' exports that type explicitly for it.
                    If issuerDef.IType IsNot Nothing Then
                        coordPair = coords_("PFIssuerType")
                        data(coordPair.TopLeft.Row + assetCount, coordPair.TopLeft.Col) = issuerDef.IType.v
                    Else 'base case being municipal
                        coordPair = coords_("PFIssuerType")
                        data(coordPair.TopLeft.Row + assetCount, coordPair.TopLeft.Col) = "municipal"
                    End If
                    If issuerDef.IName IsNot Nothing Then
                        coordPair = coords_("PFIssuerName")
                        data(coordPair.TopLeft.Row + assetCount, coordPair.TopLeft.Col) = issuerDef.IName.v
                    End If
                    If issuerDef.OCUS IsNot Nothing Then
                        coordPair = coords_("PFOcuSelection")
                        data(coordPair.TopLeft.Row + assetCount, coordPair.TopLeft.Col) = issuerDef.OCUS.v
                    End If
                    If issuerDef.PFLocR IsNot Nothing Then
                        coordPair = coords_("PFRegionLocal")
                        data(coordPair.TopLeft.Row + assetCount, coordPair.TopLeft.Col) = issuerDef.PFLocR.v
                    End If

                    ' An issuer whose local region maps to a country becomes the source for that
                    ' country's sovereign row, unless an earlier issuer already took it. Example:
                    ' two issuers in regions of the same country give one entry, which holds the
                    ' first issuer.
                    If issuerDef.PFLocR IsNot Nothing Then
                        'store the local region and country information for the first item which has this local region to lucky guess what may be the best assumption for the given country.
                        Dim strCountry As String = ""
                        If localRegionToCountry.TryGetValue(LCase(LTrim(issuerDef.PFLocR.v)), strCountry) Then
                            If Not allIssuers.ContainsKey(LCase$(Trim(strCountry))) Then allIssuers.Add(LCase$(Trim(strCountry)), singleIssuerDef.Value)
                        End If
                    End If
                    assetCount += 1
                Next

                Dim issuerCount As Integer = 0
                ' allIssuers holds at most one issuer per country. This loop therefore writes at
                ' most one sovereign row per country, with the sovereign rating and status taken
                ' from that first issuer.
                For Each singleIssuer As System.Collections.Generic.KeyValuePair(Of String, VBAdaptor.pvXML.Issuer) In allIssuers
                    Dim strCountry As String = ""
                    ' A sovereign row is written only when the issuer's local region is found in the
                    ' local-region map. issuerCount moves on only then, so sovereign rows stay contiguous.
                    If localRegionToCountry.TryGetValue(LCase$(LTrim(singleIssuer.Value.PFLocR.v)), strCountry) Then ' check the country rule countries map used by pf.
                        coordPair = coords_("PFSovName")
                        data(coordPair.TopLeft.Row + issuerCount, coordPair.TopLeft.Col) = strCountry
                        Dim issuerDef As VBAdaptor.pvXML.Issuer = CType(singleIssuer.Value, VBAdaptor.pvXML.Issuer)
                        If issuerDef.ISovR IsNot Nothing Then
                            coordPair = coords_("PFSovFRat")
                            data(coordPair.TopLeft.Row + issuerCount, coordPair.TopLeft.Col) = issuerDef.ISovR.v
                        End If
                        If issuerDef.ISovRS IsNot Nothing Then
                            coordPair = coords_("PFSovFRatStatus")
                            data(coordPair.TopLeft.Row + issuerCount, coordPair.TopLeft.Col) = issuerDef.ISovRS.v
                        End If
                        issuerCount += 1
                    End If
                Next

                ' Refresh(data) rebuilds block_ from the filled grid. It sizes the block by the
                ' larger of the asset and issuer counts and attaches the inner blocks.
                Me.Refresh(data)

                'trim the data after changing values due to reading info into from the xml data
                coordPair = coords_("PFAssetId")
                ' The trim keeps rows down to the PFAssetId row plus the larger of the asset and
                ' issuer counts. Example: PFAssetId at row 2, with 5 assets and 7 issuers, trims
                ' at row 9.
                Dim lastPopulatedRow As Integer = Math.Max(Me.NumberAssets, NumberIssuers)
                Me.block_.TrimData(coordPair.TopLeft.Row + lastPopulatedRow)
            End Sub

            ''' <summary>
            '''   write data from sheet to xml 
            ''' </summary>
            ''' <param name = "xmlInput">model xml data</param>
            ''' <remarks></remarks>
            Public Overrides Sub WriteToXML(ByRef xmlInput As IOData)
                ' index, strtorna, strvaluetoreadfromCwsheet and dateVal are reused as out buffers
                ' by every GetObject call below. Each value is used only inside the branch where
                ' its call returned True.
                Dim index As Integer = 0
                Dim strtorna As String = ""
                Dim strvaluetoreadfromCwsheet As String = CStr(0.0)
                Dim dateVal As Date
                ' The same region-to-country map as in ReadFromXML. Here it leads from an issuer's
                ' local region to the sovereign ratings read from the sheet.
                Dim localRegionToCountry As Dictionary(Of String, String) = globalData.ValidationData.Instance.GetPFLocalRegionToCountryMap
                Dim rangetocheck As CoordinatePair = CType(coords_("PFAmortisationStart"), CoordinatePair)
                ' The widths of the two multi-column areas decide how many cells are read per
                ' asset row. For an amortisation area spanning columns 10 to 19, ColumnsTocheck is
                ' 10.
                Dim ColumnsTocheck As Integer = rangetocheck.BottomRight.Col - rangetocheck.TopLeft.Col + 1
                Dim rangetocheckrr As CoordinatePair = CType(coords_("PFAssetSpecificRRStart"), CoordinatePair)
                Dim ColumnsTocheckrr As Integer = rangetocheckrr.BottomRight.Col - rangetocheckrr.TopLeft.Col + 1

                '1.PFSovFRat and PFSovFRatStatus could be populated

                'List of sovereigns read from worksheet 
                Dim SovEREIGNLIST As New Dictionary(Of String, VBAdaptor.pvXML.Issuer)
                ' Sovereigns are read first because the issuers below copy their sovereign rating
                ' and status from this table, matched by country.
                For i As Integer = 0 To Me.NumberSovereigns - 1
                    Dim sovereign As New VBAdaptor.pvXML.Issuer

                    If GetObjectStr("PFSovName", strtorna, i, 0) Then
                        sovereign.Country = New TyStr
                        sovereign.Country.v = strtorna
                    End If

                    If GetObjectStr("PFSovFRat", strtorna, i, 0) Then
                        sovereign.ISovR = New TyStr
                        sovereign.ISovR.v = strtorna
                    End If
                    If GetObjectStr("PFSovFRatStatus", strtorna, i, 0) Then
                        sovereign.ISovRS = New TyStr
                        sovereign.ISovRS.v = strtorna
                    End If

                    ' Keys are trimmed and lower-cased so that the country found through the
                    ' region map matches regardless of case or padding. Dictionary.Add throws
                    ' ArgumentException when two sovereign rows give the same key.
                    SovEREIGNLIST.Add(LCase$(Trim(sovereign.Country.v)), sovereign)
                Next

                'Lets read issuers now
                Dim numIssuers As Integer = NumberIssuers()
                'build a map of ISSUER_ID to ISSUER
                Dim allIssuerIID As New Dictionary(Of String, VBAdaptor.pvXML.Issuer)

                ' Rows without a PFIssuerId are skipped entirely, and none of their other cells
                ' are exported.
                For i As Integer = 0 To numIssuers - 1
                    Dim issuerItem As New VBAdaptor.pvXML.Issuer

                    Dim strtorna1 As String = ""
                    'actual writing is happening below when we find values ,
                    'if for some members we do not hav values ,we use defaults or blank values as per input format

                    If GetObjectStr("PFIssuerId", strtorna1, i, 0) Then
                        issuerItem.IID = New TyStr
                        issuerItem.IID.v = strtorna1

                        If GetObjectStr("PFIssuerName", strtorna, i, 0) Then
                            issuerItem.IName = New TyStr
                            issuerItem.IName.v = strtorna
                        End If

                        If GetObjectStr("PFIssuerType", strtorna, i, 0) Then
                            issuerItem.IType = New TyStr
                            issuerItem.IType.v = strtorna
                        End If

                        If GetObjectStr("PFOcuSelection", strtorna, i, 0) Then
                            issuerItem.OCUS = New TyStr
                            issuerItem.OCUS.v = strtorna
                        End If

                        If GetObjectStr("PFRegionLocal", strtorna, i, 0) Then
                            issuerItem.PFLocR = New TyStr
                            issuerItem.PFLocR.v = strtorna
                            'store the local region and country information for the first item which has this local region to lucky guess what may be the best assumption for the given country.
                            Dim strCountry As String = ""
                            ' Sovereign ratings reach an issuer only along the path region, then
                            ' country, then sovereign row. If either lookup fails, the issuer is
                            ' exported without ISovR and ISovRS.
                            If localRegionToCountry.TryGetValue(LCase(Trim(strtorna)), strCountry) Then
                                Dim IODsovIssuer As New VBAdaptor.pvXML.Issuer
                                'this matches the country from the local region and takes the sovereign ratings read for that country
                                If SovEREIGNLIST.TryGetValue(LCase$(Trim(strCountry)), IODsovIssuer) Then
                                    If IODsovIssuer.ISovR IsNot Nothing Then
                                        issuerItem.ISovR = New TyStr()
                                        issuerItem.ISovR.v = IODsovIssuer.ISovR.v
                                    End If
                                    If IODsovIssuer.ISovRS IsNot Nothing Then
                                        issuerItem.ISovRS = New TyStr()
                                        issuerItem.ISovRS.v = IODsovIssuer.ISovRS.v
                                    End If
                                End If
                            End If
                        End If
                        ' When an issuer ID repeats, the first row wins and later rows with that
                        ' ID are dropped.
                        If Not allIssuerIID.ContainsKey(strtorna1) Then allIssuerIID.Add(strtorna1, issuerItem)

                    End If

                Next


                'lets now read the ptfl nodee 
                Dim Numasset As Integer = Me.NumberAssets
                ' One IODataPtflAsst is created per asset row. With zero assets the upper bound is
                ' -1, which gives an empty array.
                Dim assetArr(Numasset - 1) As IODataPtflAsst

                For j As Integer = 0 To Numasset - 1

                    assetArr(j) = New IODataPtflAsst
                    'Assetarr is an array of type IODataPtflAsst and has a member called AIn whose data members has to be populated
                    Dim asset As New Ain
                    With asset
                        .AType = New TyStr
                        ' Every exported asset is typed "pf", which is the type ReadFromXML
                        ' accepts on the way back in.
                        .AType.v = "pf"

                        If GetObjectStr("PFAssetName", strtorna, j, 0) Then
                            .AName = New TyStr
                            .AName.v = strtorna
                        End If

                        If GetObjectStr("PFAssetId", strtorna, j, 0) Then
                            .AID = New TyStr
                            .AID.v = strtorna

                        End If

                        If GetObjectStr("PFAssetIssuerID", strtorna, j, 0) Then

                            Dim issuerIn As VBAdaptor.pvXML.Issuer = New VBAdaptor.pvXML.Issuer
                            ' The asset gets the issuer object built above for that ID, so several
                            ' assets with the same issuer share one Issuer instance. An ID missing
                            ' from the issuer table leaves .Issuer unset.
                            If allIssuerIID.TryGetValue(strtorna, issuerIn) Then
                                .Issuer = issuerIn
                            End If
                        End If

                        ' Decimal cells come back as strings and are converted to Decimal with
                        ' CType.
                        If GetObjectDec("PFMasterNotional", strvaluetoreadfromCwsheet, j, 0) Then
                            .ParVal = New TyDec
                            .ParVal.v = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        If GetObjectDate("PFMaturity", dateVal, j, 0) Then
                            .MatDate = New TyDate
                            .MatDate.v = dateVal

                        End If

                        If GetObjectDate("PFCurrentBalDate", dateVal, j, 0) Then
                            .CBalDate = New TyDate
                            .CBalDate.v = dateVal

                        End If

                        If GetObjectStr("PFFitchRating", strtorna, j, 0) Then
                            .FRat = New TyStr
                            .FRat.v = strtorna
                        End If

                        If GetObjectStr("PFFitchRatingStatus", strtorna, j, 0) Then
                            .FStatus = New TyStr
                            .FStatus.v = strtorna
                        End If

                        If GetObjectStr("PFAlternativeRating2", strtorna, j, 0) Then
                            .SPRat = New TyStr
                            .SPRat.v = strtorna
                        End If

                        If GetObjectStr("PFAlternativeRatingStatus2", strtorna, j, 0) Then
                            .SPStatus = New TyStr
                            .SPStatus.v = strtorna
                        End If

                        If GetObjectStr("PFAlternativeRating1", strtorna, j, 0) Then
                            .MRat = New TyStr
                            .MRat.v = strtorna
                        End If

                        If GetObjectStr("PFAlternativeRatingStatus1", strtorna, j, 0) Then
                            .MStatus = New TyStr
                            .MStatus.v = strtorna
                        End If

                        If GetObjectDec("PFDPMultiplier", strvaluetoreadfromCwsheet, j, 0) Then
                            .PDMlt = New TyDec
                            .PDMlt.v = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        If GetObjectStr("PFSeniority", strtorna, j, 0) Then
                            .Seniority = New TyStr
                            .Seniority.v = strtorna
                        End If

                        If GetObjectDec("PFRRMultiplier", strvaluetoreadfromCwsheet, j, 0) Then
                            .RRMlt = New TyDec
                            .RRMlt.v = CType(strvaluetoreadfromCwsheet, Decimal)

                        End If
                        If GetObjectDec("PFEASD", strvaluetoreadfromCwsheet, j, 0) Then
                            .PFEASD = New TyDec
                            .PFEASD.v = CType(strvaluetoreadfromCwsheet, Decimal)

                        End If

                        ' The array always has one slot per amortisation column. Empty cells leave
                        ' Nothing in their slot, and ReadFromXML skips such slots.
                        Dim AoSchval(ColumnsTocheck - 1) As Pair
                        For k As Integer = 0 To ColumnsTocheck - 1
                            If GetObjectDec("PFAmortisationStart", strvaluetoreadfromCwsheet, j, k) Then
                                AoSchval(k) = New Pair
                                ' Column k gets i = (k + 1) * 12, so column 0 gives 12 and column
                                ' 2 gives 36.
                                AoSchval(k).i = (k + 1) * 12
                                AoSchval(k).v = CType(strvaluetoreadfromCwsheet, Decimal)

                            End If
                        Next
                        .AoSch = AoSchval

                        Dim pairArr(ColumnsTocheckrr - 1) As Pair 'collection to store all the rr values as pairs for a given row
                        For k As Integer = 0 To ColumnsTocheckrr - 1
                            If GetObjectDec("PFAssetSpecificRRStart", strvaluetoreadfromCwsheet, j, k) Then
                                pairArr(k) = New Pair
                                ' Here the index is the plain column offset, which matches how
                                ' ReadFromXML places RRASp pairs.
                                pairArr(k).i = k
                                pairArr(k).v = CType(strvaluetoreadfromCwsheet, Decimal)
                            End If
                        Next
                        .RRASp = pairArr

                    End With

                    'assign asset to assetarr
                    assetArr(j).Ain = New Ain
                    assetArr(j).Ain = asset

                    'Adding code to populate the response from model,Model does a writeback for the following fields 
                    Dim assetOut As New Aout
                    ' The results the model wrote back to the sheet are packed into an Aout. Each
                    ' field starts at a default ("n/a", 0 or "corporate") and is overwritten only
                    ' when its cell has a value.
                    With assetOut
                        'no Value available from CWS.Default values to be used
                        .AType = "corporate"
                        'populating the read data 
                        If GetObjectStr("PFAssetId", strtorna, j, 0) Then
                            .AID = strtorna
                        End If

                        .AName = "n/a"
                        If GetObjectStr("PFAssetName", strtorna, j, 0) Then
                            .AName = strtorna
                        End If

                        .ra = "n/a"
                        If GetObjectStr("PFFinalRatingStringOut", strtorna, j, 0) Then
                            .ra = strtorna
                        End If

                        .pd1y = CType(0.0, Decimal)
                        If GetObjectDec("PFOneYearPDOut", strvaluetoreadfromCwsheet, j, 0) Then
                            .pd1y = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        .pdwal = CType(0.0, Decimal)
                        If GetObjectDec("PFWALPDOut", strvaluetoreadfromCwsheet, j, 0) Then
                            .pdwal = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        .rrbs = CType(0.0, Decimal)
                        If GetObjectDec("PFBaseCaseRROut", strvaluetoreadfromCwsheet, j, 0) Then
                            .rrbs = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        .rr3a = CType(0.0, Decimal)
                        If GetObjectDec("PFAAARROut", strvaluetoreadfromCwsheet, j, 0) Then
                            .rr3a = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        .rr2a = CType(0.0, Decimal)
                        If GetObjectDec("PFAARROut", strvaluetoreadfromCwsheet, j, 0) Then
                            .rr2a = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        .rr1a = CType(0.0, Decimal)
                        If GetObjectDec("PFARROut", strvaluetoreadfromCwsheet, j, 0) Then
                            .rr1a = CType(strvaluetoreadfromCwsheet, Decimal)

                        End If

                        .rr3b = CType(0.0, Decimal)
                        If GetObjectDec("PFBBBRROut", strvaluetoreadfromCwsheet, j, 0) Then
                            .rr3b = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        .rr2b = CType(0.0, Decimal)
                        If GetObjectDec("PFBBRROut", strvaluetoreadfromCwsheet, j, 0) Then
                            .rr2b = CType(strvaluetoreadfromCwsheet, Decimal)

                        End If
                        .rr1b = CType(0.0, Decimal)
                        If GetObjectDec("PFBRROut", strvaluetoreadfromCwsheet, j, 0) Then
                            .rr1b = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        .wal = 0
                        ' The weighted average maturity is read as an integer into index, which
                        ' nothing else in this method uses.
                        If GetObjectInt("PFWeightedAverageMaturityOut", index, j, 0) Then
                            .wal = index
                        End If

                        .pdm = CType(0.0, Decimal)
                        If GetObjectDec("PFDPAdustmentOut", strvaluetoreadfromCwsheet, j, 0) Then
                            .pdm = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        .el = CType(0.0, Decimal)
                        If GetObjectDec("PFExpectedLoss", strvaluetoreadfromCwsheet, j, 0) Then
                            .el = CType(strvaluetoreadfromCwsheet, Decimal)
                        End If

                        .ocs = "n/a"
                        If GetObjectStr("PFOcuSelectionOut", strtorna, j, 0) Then
                            .ocs = strtorna
                        End If
                        ' The finished Aout is serialised into AOstr rather than stored as Aout.
                        ' ReadFromXML parses AOstr back when Aout is missing.
                        .ze = "n/a"
                        .ind = "n/a"
                    End With

                    'assign asset output to assetarr
                    assetArr(j).AOstr = xmlUtils.GetSTRfromAssetOutput(assetOut)
                Next
                'if no assets
                If xmlInput.Ptfl.Asst Is Nothing Then
                    ' xmlInput.Ptfl has to exist already, since its Asst member is read and
                    ' assigned directly.
                    xmlInput.Ptfl.Asst = assetArr
                Else 'assets have already been read 
                    'should not happen
                    'Add the new assets . Just concatenate the assets as it definitely is a different set 
                    'in theory we should not be here as the ptfl does not have a module. so the assets read from xml should be empty.
                    'coding this case anyways
                    Dim numasts As Integer = xmlInput.Ptfl.Asst.GetLength(0)
                    ' The merged array keeps the existing assets first and appends the sheet's
                    ' assets. Example: 2 existing and 3 new give 5 entries, with the existing ones
                    ' at 0 to 1 and the new ones at 2 to 4.
                    Dim comassetArr(numasts + Numasset - 1) As IODataPtflAsst  'making the final array per pf 
                    Array.Copy(xmlInput.Ptfl.Asst, comassetArr, numasts)
                    Array.Copy(assetArr, 0, comassetArr, numasts, assetArr.GetLength(0))
                    xmlInput.Ptfl.Asst = comassetArr

                End If

            End Sub

            ''' <summary>
            '''   refresh self with given data
            ''' </summary>
            ''' <param name = "_data">data used to create block</param>
            Public Overrides Sub Refresh(ByVal _data(,) As Object)
                ' When the wrapper is not valid, block_ keeps its previous contents.
                If (Not Me.IsValidWrapper) Then Return 'only refresh if current data is sensible
                Dim localData(,) As Object = RefreshCacheHelper(coords_, Me.topLeft_, _data)
                Dim pfAssetIdPair As CoordinatePair = Me.coords_("PFAssetId")
                ' The row count is the longer of the asset and issuer lists, because the two
                ' tables share rows and either one may be longer.
                Dim numAssets As Integer = Math.Max(NumberAssets(localData), NumberIssuers(localData))
                ' VB array bounds are upper bounds, so this keeps rows 0 through the PFAssetId row
                ' plus numAssets. Example: PFAssetId at row 2 with 4 assets keeps rows 0 to 6,
                ' which is 7 rows.
                Dim trimmedData(numAssets + pfAssetIdPair.TopLeft(coords_.FirstCell).Row, localData.GetLength(1) - 1) As Object
                ' Array.Copy treats both arrays as one row-major sequence with the same column
                ' count. Copying trimmedData.Length elements therefore takes the first rows of
                ' localData unchanged.
                Array.Copy(localData, trimmedData, trimmedData.Length)
                Me.block_ = New Block(Me.topLeft_, trimmedData, Me.blockName_) 'reassign my block to the changed data
                ' With no assets and no issuers the block gets no inner blocks. Validate and
                ' ValidateOutput then fall back to the base class report.
                If numAssets <= 0 Then Return 'no assets
                ' Each data-entry area becomes an inner block that reaches numAssets rows below
                ' its top-left cell; see InnerBlocksPresentHelper.
                For Each item As KeyValuePair(Of String, CoordinatePair) In InnerBlocksPresentHelper(Me.coords_, numAssets)
                    Me.block_.Add(item.Value, item.Key) 'add blocks
                Next
            End Sub

            ''' <summary>
            '''   read data from sheet to block
            ''' </summary>
            Public Overrides Sub Refresh()
                If Not Me.IsValidWrapper Then Return
                Dim nrows As Integer
                With coords_
                    nrows = .LastCell.Row - .FirstCell.Row + 1
                End With
                ' nrows and ncols span the whole declared area, from the first cell to the last
                ' cell.
                Dim ncols As Integer = coords_.LastCell.Col - coords_.FirstCell.Col + 1

                'amount to extend by eachtime we want to read more data
                'tune this later as needed . depends on how large data is expected to be 
                Dim step1 As Integer = 1000
                ' Rather than read down to the declared last row at once, the scan probes one row
                ' every step1 rows. It stops at the first probe whose cells are all empty.
                Dim rowIndexExtent As Integer = step1
                'keep incrementing the extent till evidence says we have reached the end 
                While rowIndexExtent < nrows
                    ' Reads a single row of ncols cells, rowIndexExtent rows below the first cell.
                    Dim nextRow(,) As Object = GetData(Of Object)(topLeft_.Worksheet, topLeft_.Range.Offset(rowIndexExtent, 0), 1, ncols)
                    Dim rowHasData As Boolean = False
                    For col As Integer = 0 To nextRow.GetLength(1) - 1
                        If nextRow(0, col) IsNot Nothing Then
                            rowHasData = True
                            Exit For
                        End If
                    Next
                    ' Example: nrows is 5000 and data runs down to row 1500. The probe at 1000 has
                    ' data, so the extent becomes 2000. The probe at 2000 is empty, so 2000 rows
                    ' plus the offset above the assets are read.
                    If rowHasData Then
                        rowIndexExtent += step1
                    Else
                        Exit While
                    End If
                End While

                ' The last increment can push the extent past nrows, and the loop condition alone
                ' does not cap it, so it is clamped here.
                rowIndexExtent = Math.Min(rowIndexExtent, nrows)
                ' ind is the PFAssetId row relative to the first cell. Adding it to the read
                ' height covers the rows that sit above the first asset.
                Dim ind As Integer = coords_("PFAssetId").TopLeft(coords_.FirstCell).Row
                Dim localData(,) As Object = GetData(Of Object)(topLeft_.Worksheet, topLeft_.Range, rowIndexExtent + ind, ncols)
                Dim numAssets As Integer = Math.Max(NumberAssets(localData), NumberIssuers(localData))
                ' Sized the same way as in the other Refresh overload: rows 0 to ind + numAssets,
                ' with every column of the read data.
                Dim data(numAssets + ind, localData.GetLength(1) - 1) As Object
                Array.Copy(localData, data, data.Length)
                'me.block_is an iteration of the block and only the DATA part is filled in using localData . 
                Me.block_ = New Block(Me.topLeft_, data, Me.blockName_)
                If numAssets <= 0 Then Return 'no assets
                For Each item As KeyValuePair(Of String, CoordinatePair) In InnerBlocksPresentHelper(Me.coords_, numAssets)
                    Me.block_.Add(item.Value, item.Key)
                Next
            End Sub

            ''' <summary>
            '''   validate data
            ''' </summary>
            ''' <returns>error report</returns>
            Public Overrides Function Validate() As ValidationErrorReport
                ' Validation needs at least one inner block. An invalid or empty wrapper returns
                ' the base class report instead.
                If Not Me.IsValidWrapper OrElse Me.block_.NumberInnerBlocks <= 0 Then Return MyBase.Validate()
                ' The drop-down lists are reset first, so they cover the current row counts before
                ' the cells are checked.
                Me.ValidateDropDownMenus()

                Dim errors As New Collection   'this will be filled with XlCoordinates of bad cells
                Dim report As New ValidationErrorReport  'this will be returned to user
                Me.ValidateAssets(Me.block_.AllData, errors)
                Me.ValidateAmortisationSchedule(Me.block_.AllData, errors)
                report.SheetName = Me.coords_.SheetName
                report.FirstCellName = Me.coords_.FirstCellName
                ' errors holds coordinates relative to the first cell. They are converted against
                ' cell A1 for the report.
                report.BadCells = New List(Of XlCoordinate)(GetCoordsRelativeToCellA1(Me.coords_.FirstCell, errors))
                Return report
            End Function
            ''' <summary>
            '''   validate output 
            ''' </summary>
            ''' <returns>output error report</returns>
            Public Overrides Function ValidateOutput() As ValidationErrorReport
                If Not Me.IsValidWrapper OrElse Me.block_.NumberInnerBlocks <= 0 Then Return MyBase.Validate()

                Dim errors As New Collection   'this will be filled with XlCoordinates of bad cells
                Dim report As New ValidationErrorReport  'this will be returned to user
                ' Only the output columns are checked here; the asset inputs are covered by
                ' Validate.
                Me.ValidateAssetOutputs(Me.block_.AllData, errors)
                report.SheetName = Me.coords_.SheetName
                report.FirstCellName = Me.coords_.FirstCellName
                report.BadCells = New List(Of XlCoordinate)(GetCoordsRelativeToCellA1(Me.coords_.FirstCell, errors))
                Return report
            End Function

            ''' <summary>
            ''' revert to original data
            ''' </summary>
            Public Overrides Sub Reset()
                If Not Me.IsValidWrapper Then Return
                ' Reset depends on the originalData_ snapshot taken in Initialise. The snapshot is
                ' rebuilt into block_, written back to the sheet, and then the colours are
                ' cleared.
                Me.Refresh(Me.originalData_)
                Me.Publish()
                Me.ClearColours()
            End Sub

            ''' <summary>
            ''' erase data
            ''' </summary>
            Public Overrides Sub Clear()
                If Not Me.IsValidWrapper Then Return
                ' Clearing the block alone changes nothing on the sheet; Publish writes the
                ' emptied block out.
                Me.block_.ClearAllData()
                Me.Publish()
                Me.ClearColours()
            End Sub


            ''' <summary>
            ''' set cell colors to white
            ''' </summary>
            Public Overrides Sub ClearColours()
                If Not Me.IsValidWrapper Then Return
                ' Excel rejects formatting and locking changes on a protected sheet. The sheet is
                ' therefore unprotected here and protected again after the Finally block.
                ProtectSheet(Me.topLeft_.Worksheet, "<sheet-password>", False)
                Dim cellToClear As Microsoft.Office.Interop.Excel.Range = Nothing
                Dim tmpRange As Microsoft.Office.Interop.Excel.Range = Nothing
                Dim LocalLastCell As Microsoft.Office.Interop.Excel.Range = Nothing
                Try
                    Dim coordPair As CoordinatePair = Nothing
                    coordPair = coords_("PFAssetName")

                    If (coordPair IsNot Nothing) Then

                        Dim xlCoord As XlCoordinate = coordPair.TopLeft  'this is the name of the first cell we should clear
                        ' The range starts at the PFAssetName row, offset from the first cell, and
                        ' covers every column of the area. Example: LastCell at row 200 and
                        ' PFAssetName at row 3 give a 197-row range starting 3 rows below the
                        ' first cell.
                        cellToClear = Me.topLeft_.Range.Offset(xlCoord.Row, 0)
                        cellToClear = cellToClear.Resize(Me.coords_.LastCell.Row - xlCoord.Row, Me.coords_.LastCell.Col - Me.coords_.FirstCell.Col + 1)

                    End If

                    With cellToClear
                        ' Cells lose their fill colour and are unlocked, so they stay editable
                        ' once protection is restored.
                        .Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
                        .Locked = False
                    End With
                Finally
                    ' The COM range references are released in Finally, so they are freed even
                    ' when formatting throws.
                    ReleaseAnyComObject(cellToClear)
                    ReleaseAnyComObject(tmpRange)
                    ReleaseAnyComObject(LocalLastCell)
                End Try
                ProtectSheet(Me.topLeft_.Worksheet, "<sheet-password>", True)
            End Sub

            ''' <summary>
            '''   hide a region
            ''' </summary>
            ''' <param name = "_region">region to hide</param>
            ''' <param name = "_hide">true=hide, false=unhide</param>
            ''' <param name = "_bycols">true=hide columns, false=hide rows</param>
            Public Overrides Sub HideRegion(ByVal _region As HidableRegions, ByVal _hide As Boolean, ByVal _bycols As Boolean)
                HideRegionHelper(_region, _hide, _bycols, Me.coords_)
            End Sub

            ''' <summary>
            ''' shift all inner blocks
            ''' </summary>
            ''' <param name="coords_">coords to shift</param>
            ''' <param name="NumRows">number of rows to shift by</param>
            ''' <returns>shifted block</returns>
            Protected Overrides Function InnerBlocksPresentHelper(ByVal coords_ As LocationsBase, ByVal NumRows As Integer) As Dictionary(Of String, CoordinatePair)
                ' Turns each data-entry area into a rectangle from its top-left cell down NumRows
                ' rows, ending in the area's right-most column. Example: top-left (5, 3), right
                ' column 3 and NumRows 4 give (5, 3) to (9, 3).
                Dim blocks As New Dictionary(Of String, CoordinatePair)
                For Each item As System.Collections.Generic.KeyValuePair(Of String, VBAdaptor.PcmTypes.CoordinatePair) In coords_.DataEntryAreas
                    If item.Value.TopLeft IsNot Nothing And item.Value.TopLeft IsNot Nothing Then
                        'add blocks with adjusted coordinates
                        Dim comp As CoordinatePair = item.Value 'reassign as type inference doesn't work with if-logic
                        blocks(item.Key) = New CoordinatePair( _
                            comp.TopLeft, _
                            New XlCoordinate(comp.TopLeft.Row + NumRows, comp.BottomRight.Col))
                    End If
                Next
                Return blocks
            End Function
            ''' <summary>
            '''   set validation drop-down menus
            ''' </summary>
            Private Sub ValidateDropDownMenus()

                Dim countryList As List(Of String) = globalData.ValidationData.Instance.GetCorpIndustryList()
                Dim senioritylist As List(Of String) = globalData.ValidationData.Instance.GetPFSeniorityList()
                Dim fitchRatingsList As List(Of String) = globalData.ValidationData.Instance.GetFitchRatingsList()
                Dim ratingStatusList As List(Of String) = globalData.ValidationData.Instance.GetRatingStatusList()
                Dim moodysRatingsList As List(Of String) = globalData.ValidationData.Instance.GetMoodysRatingsList
                Dim yesList As List(Of String) = globalData.ValidationData.Instance.GetYesList
                Dim PFLocalRegion As List(Of String) = globalData.ValidationData.Instance.GetPFLocalRegionList

                ' Only the top-left of each area is used here, so the row count passed is 0. The
                ' validation height comes from numAssets or NumIssures instead.
                Dim innerBlocksDictionary As Dictionary(Of String, CoordinatePair) = Me.InnerBlocksPresentHelper(Me.coords_, 0)
                Dim coordPair As New CoordinatePair(Nothing, Nothing)
                'Set a number for all asset level valueaations
                Dim numAssets As Integer = Math.Max(1, Me.NumberAssets)
                Dim NumIssures As Integer = Math.Max(1, Me.NumberIssuers)
                Dim initialoffset As Integer = 0 'starting at the row to build validation list
                ' The source lists are written onto the sheet five columns to the right of the
                ' area's last column, one list per row counted from initialoffset. Local regions
                ' go in row 0, the yes list in row 2, seniority in row 3, FitchRatingsListName in
                ' row 4, MoodysRatingsListName in row 5 and rating status in row 6. Each list is
                ' laid out across the columns.
                Dim offsetFromRight As Integer = Me.coords_.LastCell.Col + 5 'set some offset from last cell where calculations can be populated to build validation list
                ' The sheet stays unprotected from here until the end of the method, while
                ' validation lists and their source cells are written.
                ProtectSheet(Me.topLeft_.Worksheet, "<sheet-password>", False)
                If innerBlocksDictionary.TryGetValue("PFRegionLocal", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(NumIssures, 1)
                    ' Local-region cells are sized by the issuer count rather than the asset
                    ' count, because regions are part of the issuer table. Their list is stored
                    ' under the name held in CountryValidationListName.
                    ResetValidationListWithRangeFormula(localRange, CountryValidationListName, False, Me.topLeft_.Range.Offset(initialoffset, offsetFromRight), Me.topLeft_.Workbook, Me.topLeft_.Worksheet, PFLocalRegion, New XlCoordinate(initialoffset, offsetFromRight), New XlCoordinate(initialoffset, offsetFromRight + PFLocalRegion.Count), True)
                End If
                'ocu selection
                If innerBlocksDictionary.TryGetValue("PFOcuSelection", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(NumIssures, 1)
                    ResetValidationListWithRangeFormula(localRange, yesListName, False, Me.topLeft_.Range.Offset(initialoffset + 2, offsetFromRight), Me.topLeft_.Workbook, Me.topLeft_.Worksheet, yesList, New XlCoordinate(initialoffset + 2, offsetFromRight), New XlCoordinate(initialoffset + 2, offsetFromRight + yesList.Count), True)
                End If
                'seniority
                If innerBlocksDictionary.TryGetValue("PFSeniority", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(numAssets, 1)
                    ResetValidationListWithRangeFormula(localRange, SeniorityListName, False, Me.topLeft_.Range.Offset(initialoffset + 3, offsetFromRight), Me.topLeft_.Workbook, Me.topLeft_.Worksheet, senioritylist, New XlCoordinate(initialoffset + 3, offsetFromRight), New XlCoordinate(initialoffset + 3, offsetFromRight + senioritylist.Count), True)
                End If
                'issuer type
                If innerBlocksDictionary.TryGetValue("PFIssuerType", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(numAssets, 1)
                    ResetValidationList(localRange, "=PFSeniorityList", True, True)
                End If
                'fitch rating
                If innerBlocksDictionary.TryGetValue("PFFitchRating", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(numAssets, 1)
                    ' The rating lists are passed through CapitaliseAll or Capitalise before they
                    ' are written, so the drop-down entries take that capitalisation.
                    ResetValidationListWithRangeFormula(localRange, FitchRatingsListName, False, Me.topLeft_.Range.Offset(initialoffset + 4, offsetFromRight), Me.topLeft_.Workbook, Me.topLeft_.Worksheet, fitchRatingsList.ConvertAll(Of String)(AddressOf VBAdaptor.pvUtilities.CapitaliseAll), New XlCoordinate(initialoffset + 4, offsetFromRight), New XlCoordinate(initialoffset + 4, offsetFromRight + fitchRatingsList.Count), True)
                End If
                'fitch rating sovereign
                If innerBlocksDictionary.TryGetValue("PFSovFRat", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(numAssets, 1)
                    ' Areas like this one reuse a list by name through a formula. They therefore
                    ' depend on the ResetValidationListWithRangeFormula calls above having already
                    ' created that name.
                    ResetValidationList(localRange, "=PFFitchRatingsList", True, True)
                End If
                'alternative rating2
                If innerBlocksDictionary.TryGetValue("PFAlternativeRating2", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(numAssets, 1)
                    ResetValidationList(localRange, "=PFFitchRatingsList", True, True)
                End If
                'moodys rating1
                If innerBlocksDictionary.TryGetValue("PFAlternativeRating1", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(numAssets, 1)
                    ResetValidationListWithRangeFormula(localRange, MoodysRatingsListName, False, Me.topLeft_.Range.Offset(initialoffset + 5, offsetFromRight), Me.topLeft_.Workbook, Me.topLeft_.Worksheet, moodysRatingsList.ConvertAll(Of String)(AddressOf VBAdaptor.pvUtilities.Capitalise), New XlCoordinate(initialoffset + 5, offsetFromRight), New XlCoordinate(initialoffset + 5, offsetFromRight + moodysRatingsList.Count), True)
                End If
                'fitch rating status
                If innerBlocksDictionary.TryGetValue("PFFitchRatingStatus", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(numAssets, 1)
                    ResetValidationListWithRangeFormula(localRange, RatingStatusListName, False, Me.topLeft_.Range.Offset(initialoffset + 6, offsetFromRight), Me.topLeft_.Workbook, Me.topLeft_.Worksheet, ratingStatusList.ConvertAll(Of String)(AddressOf VBAdaptor.pvUtilities.CapitaliseAll), New XlCoordinate(initialoffset + 6, offsetFromRight), New XlCoordinate(initialoffset + 6, offsetFromRight + ratingStatusList.Count), True)
                End If
                If innerBlocksDictionary.TryGetValue("PFSovFRatStatus", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(numAssets, 1)
                    ResetValidationList(localRange, "=PFRatingStatusList", True, True)
                End If
                'alternative rating status1
                If innerBlocksDictionary.TryGetValue("PFAlternativeRatingStatus1", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(numAssets, 1)
                    ResetValidationList(localRange, "=PFRatingStatusList", True, True)
                End If
                'alternative rating status2
                If innerBlocksDictionary.TryGetValue("PFAlternativeRatingStatus2", coordPair) Then
                    Dim xlCoord As XlCoordinate = coordPair.TopLeft
                    Dim localRange As Microsoft.Office.Interop.Excel.Range = Me.topLeft_.Range.Offset(xlCoord.Row, xlCoord.Col).Resize(numAssets, 1)
                    ResetValidationList(localRange, "=PFRatingStatusList", True, True)
                End If
                ' Protection is restored only after every drop-down in this method has been set.
                ProtectSheet(Me.topLeft_.Worksheet, "<sheet-password>", True)
            End Sub

            ''' <summary>
            ''' validate amortisation schedule 
            ''' </summary>
            ''' <param name="_data">data to validate</param>
            ''' <param name="_badCoords">bad locations</param>
            Private Sub ValidateAmortisationSchedule(ByRef _data(,) As Object, ByRef _badCoords As Collection)
            End Sub
        End Class
    End Module

End Namespace
