' Maps a corporate SME loan portfolio between an Excel worksheet region and the XML input/output
' model. The region holds three separately counted tables: assets, issuers and collateral.
' Alongside them are a shared amortisation period row, per-asset recovery and schedule columns,
' and result columns. ReadFromXML fills a cell cache from the XML and Refresh(_data) turns it into
' block_, while WriteToXML reads cells back through the GetObject* accessors, links each asset to
' its issuer and its collateral, and appends the assets to Ptfl.Asst. Initialise must run first,
' since it sets coords_, imports, reloads and snapshots the data that Reset restores. Validate
' checks inputs, rebuilds the drop-down lists and checks the schedule, reporting bad cells
' relative to A1.
Imports Microsoft.Office.Interop
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.pvXML
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.globalData
Imports VBAdaptor.contractData

Namespace DataModel.Wrappers
''' <summary>
''' Module-level entry point: the factory below builds the wrapper class that is declared inside
''' this module.
''' </summary>
Public Module SMEPortfolio

    ''' <summary>
    ''' Factory that hands back the SME portfolio wrapper as a WrapperBase. It only constructs the
    ''' object, so Initialise still has to run before the block holds any data, because coords_ is
    ''' only set there.
    ''' </summary>
    Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
        Return New pvWrapperPortfolioSME(_wkbk)
    End Function

    ''' <summary>
    ''' Wraps the SME portfolio region of a worksheet. block_ holds the cell data read from the
    ''' sheet or from XML, and coords_ maps each column name, such as SMEAssetId or SMECollateralID,
    ''' to its position. originalData_ keeps the snapshot taken by Initialise for Reset. Asset,
    ''' issuer and collateral rows are counted independently, so one row index can refer to
    ''' different entities in different columns.
    ''' </summary>
    Public Class pvWrapperPortfolioSME
        Inherits ExcelWrapperBase

        '#########################################################################################################################
        ' members and constants
        '#########################################################################################################################

        Protected Const CountryValidationListName As String = "SMECountryValidationListName"
        ''' <summary>
        ''' Range names handed to pvUtilities.ResetValidationListWithRangeFormula by
        ''' ValidateDropDownMenus; each drop-down list built there is registered under one of these
        ''' names.
        ''' </summary>
        Protected Const IndustryValidationListName As String = "SMEIndustryValidationListName"
        Protected Const SeniorityListName As String = "SMECorpSeniorityList"
        Protected Const yesListName As String = "SMEYesList"
        Protected Const GallemexRatingsListName As String = "SMEGallemexRatingsList"
        Protected Const RatingTypeListName As String = "SMERatingTypeList"
        Protected Const DeliquencyListName As String = "SMEDeliquencyList"
        Protected Const AmoProfileListName As String = "SMEAmoProfileList"
        Protected Const PayFreqListName As String = "SMEPayFreqList"
        Protected Const CapListName As String = "SMECapList"
        Protected Const naceCodeListName As String = "SMENACECodeList"
        Protected Const collateralTypeListName As String = "SMECollateralType"
        Protected Const locationListName As String = "SMElocationListName"
        ''' <summary>
        ''' LCase wrapped as a Converter so List.ConvertAll can lower-case whole lists at once;
        ''' ValidateAssets and MappedList use it so listed values and mapped labels are compared in
        ''' lower case.
        ''' </summary>
        Protected ReadOnly makeLowerCase As Converter(Of String, String) = New Converter(Of String, String)(AddressOf LCase)

        Private wkbkGui_ As Excel.Workbook
        ''' <summary>
        ''' Residential data location taken from ValidationData when the wrapper is created;
        ''' Validate re-reads it and WriteToXML copies it into Para.PathResiEMEA only when it is not
        ''' empty.
        ''' </summary>
        Protected strPathResiEMEA_ As String = ValidationData.Instance().GetResiGlobalLocation()

        '#########################################################################################################################
        ' construction
        '#########################################################################################################################
        Public Sub New(ByRef _wkbk As Excel.Workbook)

            ' The base class locates the region from the named first cell SMEFirstCell; blockName_
            ' is the name given to every Block the Refresh overloads build.
            MyBase.New(_wkbk, "SMEFirstCell")
            blockName_ = "CorporateSMEPortfolioTop"

            wkbkGui_ = _wkbk

        End Sub


        '#########################################################################################################################
        ' public methods
        '#########################################################################################################################
        'additional initialisation for model output specific to this portfoio 
        Public Overrides Sub Initialise(ByRef xmlInput As IOData)

            ' coords_ must exist before Refresh, which reads its FirstCell, LastCell and named
            ' columns to decide how much of the sheet to read.
            coords_ = New LocationsPortfolioSME(topLeft_)
            Refresh()

            ' When the region is not found, the method does nothing further after this first
            ' Refresh.
            If Me.IsValidWrapper Then
                ' The order matters: Clear empties the block, ReadFromXML fills block_ from the
                ' XML, and Publish follows. The second Refresh then reloads block_ from the sheet,
                ' so the snapshot below reflects the sheet after the import.
                Clear()

                ReadFromXML(xmlInput)


                Publish()
                Refresh()

                'record original data to use in Reset()
                ReDim originalData_(0 To block_.AllData.GetLength(0) - 1, 0 To block_.AllData.GetLength(1) - 1)
                ' Array.Copy treats both two-dimensional arrays as flat sequences of the same
                ' shape, so the snapshot is an element-by-element copy; Reset later passes it to
                ' Refresh(_data).
                Array.Copy(block_.AllData, originalData_, block_.AllData.Length)
            End If

        End Sub

        ''' <summary>
        ''' Counts issuers in the current block_ by letting pvUtilities.NumberItems scan from the
        ''' top of the SMEIssuerId column; NumberCollateral below does the same from
        ''' SMECollateralID.
        ''' </summary>
        Public Function NumberIssuers() As Integer

            Return pvUtilities.NumberItems(coords_("SMEIssuerId").TopLeft, block_.AllData)

        End Function
        Public Function NumberCollateral() As Integer

            Return pvUtilities.NumberItems(coords_("SMECollateralID").TopLeft, block_.AllData)

        End Function

        ''' <summary>
        ''' Overloads that count on any cell array with the block's layout; both Refresh overloads
        ''' use them on freshly read data before block_ is replaced.
        ''' </summary>
        Public Function NumberIssuers(ByVal _data(,) As Object) As Integer

            Return pvUtilities.NumberItems(coords_("SMEIssuerId").TopLeft, _data)

        End Function
        Public Function NumberCollateral(ByVal _data(,) As Object) As Integer

            Return pvUtilities.NumberItems(coords_("SMECollateralID").TopLeft, _data)

        End Function

        ''' <summary>
        ''' Imports a portfolio from XML into the cell cache. Asset, issuer and collateral rows are
        ''' written with three independent counters (acnt, bcnt, ccnt), each starting at the top of
        ''' its own columns. Refresh(objectData) then turns the cache into block_, and TrimData cuts
        ''' it to the tallest of the three tables.
        ''' </summary>
        Public Overrides Sub ReadFromXML(ByRef xmlInput As IOData)

            Dim coord As CoordinatePair

            Dim smeAmoProfileBlankReplacement = ValidationData.Instance().GetSMEAmoProfileBlankReplacement()
            Dim oldSeniorityPCT = ValidationData.Instance().GetMappingOldSMESenioritiesToCollateralPct()

            Dim newIndustryMap As New Dictionary(Of String, String)
            newIndustryMap = ValidationData.Instance().GetMappingOldCorpIndustryToNewIndustry()
            ' Cell cache with the block's layout, obtained from RefreshCacheHelper; every write
            ' below goes into it at a column's TopLeft plus a row counter.
            Dim objectData(,) As Object = RefreshCacheHelper(coords_, topLeft_)

            '###
            ' transfer to  block
            Dim issuers As New Dictionary(Of String, Issuer)
            ' Collateral items in the order they are met, each paired with the ID of the asset
            ' that carried it; duplicates are kept, so each item becomes its own collateral row.
            Dim collaterals As New List(Of KeyValuePair(Of String, SMECltItem))
            Dim colsIds As New List(Of KeyValuePair(Of String, SMECltItem))


            '#######################################################################################################################

            '#######################################################################################################################
            If (xmlInput.Ptfl IsNot Nothing) Then

                'create list of IODataPtflAsst's and then if needed find and remove unwanted assets of a non 
                'corporate type as the IODataAsset type incorporates all asset types and is not model specific yet.

                Dim aList As New List(Of IODataPtflAsst)

                ' Asst is used whenever it is present; Asset is read only when Asst is Nothing, so
                ' a portfolio holding both takes its data from Asst alone.
                If xmlInput.Ptfl.Asst IsNot Nothing Then 'in this situation the ptfl asst's are already cleared of anything other than corporateSME assets

                    For Each a In xmlInput.Ptfl.Asst
                        aList.Add(a)
                    Next
                ElseIf xmlInput.Ptfl.Asset IsNot Nothing Then 'in this situation the ptfl asset's may contain non corporate asset types
                    'find the corporate asset positions 
                    Dim cllMap As New Dictionary(Of String, Integer)
                    Dim clistCnt As Long = 0

                    For Each a As IODataPtflAsset In xmlInput.Ptfl.Asset

                        ' Only leading blanks are trimmed before comparing: " CorpSME" counts as
                        ' an SME asset, "corpsme " does not.
                        If a IsNot Nothing AndAlso a.AType IsNot Nothing AndAlso LTrim(LCase(a.AType.v)) = "corpsme" Then

                            If a.AID IsNot Nothing Then
                                ' A repeated ID keeps the count of its last occurrence.
                                ' clistCnt counts every corpsme asset, including those without an
                                ' ID.
                                cllMap(a.AID.v) = CInt(clistCnt)

                                Dim ip As New IODataPtflAsst

                                'covert asset to ain so can be written to block                    
                                ip.Ain = ConvertAssetToAin(a)
                                ' Kept assets are converted to Ain form so the single loop below
                                ' handles both input shapes.
                                aList.Add(ip)
                            End If

                            clistCnt += 1

                        End If
                    Next

                End If


                ' acnt is the asset row offset; it only advances for corpsme entries that have an
                ' Ain, so skipped entries leave no blank rows.
                Dim acnt As Integer = 0

                For Each ass As IODataPtflAsst In aList

                    If ass.Ain IsNot Nothing Then

                        Dim asst As Ain = ass.Ain

                        If (asst.AType IsNot Nothing AndAlso LTrim(LCase(asst.AType.v)) = "corpsme") Then

                            'write asset attributes to block
                            If (asst.AName IsNot Nothing) Then
                                coord = coords_("SMEAssetName")
                                ' Each field lands at its column's top row plus acnt, e.g. the
                                ' third SME asset written goes two rows below the SMEAssetName
                                ' column's top-left row.
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.AName.v
                            End If

                            If (asst.AID IsNot Nothing) Then
                                coord = coords_("SMEAssetId")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.AID.v
                            End If

                            If (asst.ParVal IsNot Nothing) Then
                                coord = coords_("SMEMasterNotional")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.ParVal.v
                            End If

                            If (asst.MatDate IsNot Nothing) Then
                                coord = coords_("SMEMaturity")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.MatDate.v
                            End If

                            If (asst.PDMlt IsNot Nothing) Then
                                coord = coords_("SMEDPMultiplier")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.PDMlt.v
                            End If

                            If (asst.SMEBankIR Is Nothing) = False Then
                                coord = coords_("SMEBankIR")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.SMEBankIR.v
                            End If

                            ' The amortisation method is the only asset field given a default
                            ' here: a missing SMEAmM writes "bullet".
                            If (asst.SMEAmM IsNot Nothing) Then
                                coord = coords_("SMELoanAmoMethod")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.SMEAmM.v
                            Else
                                coord = coords_("SMELoanAmoMethod")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = "bullet"
                            End If

                            If (asst.SMEIR IsNot Nothing) Then
                                coord = coords_("SMELoanIR")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.SMEIR.v
                            End If

                            If (asst.SMEIRM IsNot Nothing) Then
                                coord = coords_("SMEIRMargin")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.SMEIRM.v
                            End If

                            If (asst.SMEIRB Is Nothing) = False Then
                                coord = coords_("SMEIRBasis")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.SMEIRB.v
                            End If

                            If (asst.SMEAmF Is Nothing) = False Then
                                coord = coords_("SMELoanPayFreq")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.SMEAmF.v
                            End If

                            If (asst.CBalDate IsNot Nothing) Then
                                coord = coords_("SMECurrentBalDate")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.CBalDate.v
                            End If

                            If (asst.RRMlt IsNot Nothing) Then
                                coord = coords_("SMERRMultiplier")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.RRMlt.v
                            End If

                            If (asst.SMEPDOneY IsNot Nothing) Then
                                coord = coords_("SMEOneYearPD")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.SMEPDOneY.v
                            End If


                            If (asst.RRASCap Is Nothing) = False Then
                                coord = coords_("SMEAssetSpecificRRCapFlag")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.RRASCap.v
                            End If

                            ' A day count in SMEDeld takes precedence over the older month bucket
                            ' SMEDel; a bucket of 3 becomes 90 days below.
                            If (asst.SMEDeld Is Nothing) = False Then
                                coord = coords_("SMEDeliquency")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.SMEDeld.v
                            ElseIf (asst.SMEDel Is Nothing) = False Then

                                'convert old 'bucket months' to days
                                coord = coords_("SMEDeliquency")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = (30 * asst.SMEDel.v)
                            End If

                            'ISSUER data. This need to be handled carefully as the issuer data is not asset specific.
                            If (asst.Issuer IsNot Nothing) Then

                                'Output 1
                                If asst.Issuer.IID IsNot Nothing Then
                                    ' An Issuer element wins over the flat issuer fields on the
                                    ' asset. If it has no IID, nothing is written and the flat
                                    ' fields are not looked at, because they sit in the ElseIf.
                                    ' Only the first asset naming an issuer ID supplies that
                                    ' issuer's columns; later assets with the same ID just write
                                    ' the ID in their own row.
                                    coord = coords_("SMEAssetIssuerID")
                                    objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.Issuer.IID.v
                                    'collect issuer info here
                                    If (issuers.ContainsKey(asst.Issuer.IID.v) = False) Then
                                        issuers.Add(asst.Issuer.IID.v, asst.Issuer)
                                    End If
                                End If
                                '#####
                                'Output 2
                            ElseIf asst.IID IsNot Nothing Then

                                ' Flat form: the issuer is rebuilt from fields carried on the
                                ' asset itself.
                                coord = coords_("SMEAssetIssuerID")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = asst.IID.v

                                If (issuers.ContainsKey(asst.IID.v) = False) Then

                                    ' The rebuilt issuer copies name, ID, OCUS, NACE, industry and
                                    ' country; size group is not among the flat fields, so
                                    ' SMEIssuerSizeGroup stays empty for issuers read this way.
                                    Dim tmpIssuer As New Issuer
                                    If asst.IName IsNot Nothing Then
                                        tmpIssuer.IName = New TyStr
                                        tmpIssuer.IName.v = asst.IName.v
                                    End If
                                    If asst.IID IsNot Nothing Then
                                        tmpIssuer.IID = New TyStr
                                        tmpIssuer.IID.v = asst.IID.v
                                    End If
                                    If asst.OCUS IsNot Nothing Then
                                        tmpIssuer.OCUS = New TyStr
                                        tmpIssuer.OCUS.v = asst.OCUS.v
                                    End If
                                    If asst.SMENace IsNot Nothing Then
                                        tmpIssuer.SMENace = New TyStr
                                        tmpIssuer.SMENace.v = asst.SMENace.v
                                    End If
                                    If asst.CoIndustry IsNot Nothing Then
                                        tmpIssuer.CoIndustry = New TyStr
                                        tmpIssuer.CoIndustry.v = asst.CoIndustry.v
                                    End If
                                    If asst.Country IsNot Nothing Then
                                        tmpIssuer.Country = New TyStr
                                        tmpIssuer.Country.v = asst.Country.v
                                    End If


                                    issuers.Add(asst.IID.v, tmpIssuer)
                                End If

                            End If


                            ' Collateral is only collected for assets with an ID. The pair's key
                            ' is that ID, but the rows written later take their asset column from
                            ' the item's own aID.
                            If asst.SMECltItem IsNot Nothing Then

                                For Each colls In asst.SMECltItem

                                    If (colls Is Nothing) = False AndAlso asst.AID IsNot Nothing Then
                                        Dim currentColl As New KeyValuePair(Of String, SMECltItem)
                                        currentColl = New KeyValuePair(Of String, SMECltItem)(asst.AID.v, colls)
                                        collaterals.Add(currentColl)

                                    End If

                                Next
                            End If

                            If asst.RRASp IsNot Nothing Then

                                ' ae.i is used as a column offset, so recovery values keep their
                                ' position and gaps stay blank; WriteToXML writes the offset q
                                ' back as i.
                                coord = coords_("SMEAssetSpecificRRStart")

                                For Each ae In asst.RRASp
                                    If (ae Is Nothing) = False Then
                                        objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col + ae.i) = ae.v
                                    End If
                                Next
                            End If

                            ' Periods go to the single header row SMEAmortisationScheduleStart,
                            ' shared by all assets, while amounts go to this asset's row. j counts
                            ' only non-null entries, so entries are packed from the first column.
                            ' Pairs (6,100) and (12,50) put periods 6 and 12 in header columns 0
                            ' and 1 with the amounts beneath. A later asset with different periods
                            ' overwrites those header cells.
                            If asst.AoSch IsNot Nothing Then

                                Dim j As Long = 0

                                For Each ae In asst.AoSch

                                    If (ae Is Nothing) = False Then
                                        coord = coords_("SMEAmortisationScheduleStart")
                                        objectData(coord.TopLeft.Row, coord.TopLeft.Col + j) = ae.i
                                        coord = coords_("SMEAmortisationStart")
                                        objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col + j) = ae.v

                                        j += 1
                                    End If
                                Next

                            End If

                            ' Asset results come either as an Aout object or as a string that
                            ' xmlUtils.GetAssetOutputfromString parses; the object form is used
                            ' when both exist.
                            Dim res As Aout = Nothing

                            If (ass.Aout IsNot Nothing) Then
                                res = New Aout()
                                res = ass.Aout

                            ElseIf (ass.AOstr IsNot Nothing) Then
                                res = New Aout()
                                res = xmlUtils.GetAssetOutputfromString(ass.AOstr)

                            End If


                            ' Result columns are filled from the Aout; WriteToXML reads the same
                            ' columns back into a new Aout.
                            If res IsNot Nothing Then
                                Dim a As Aout = res

                                coord = coords_("SMEOneYearPDOut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.pd1y

                                coord = coords_("SMETenYearPDOut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.pd10y


                                coord = coords_("SMEWALPDOut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.pdwal

                                coord = coords_("SMEBaseCaseRROut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.rrbs

                                coord = coords_("SMEAAARROut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.rr3a

                                coord = coords_("SMEAARROut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.rr2a

                                coord = coords_("SMEARROut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.rr1a

                                coord = coords_("SMEBBBRROut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.rr3b

                                coord = coords_("SMEBBRROut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.rr2b

                                coord = coords_("SMEBRROut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.rr1b

                                coord = coords_("SMEWeightedAverageMaturityOut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.wal

                                coord = coords_("SMEExpectedLoss")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.el

                                coord = coords_("SMEOcuSelectionOut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.ocs

                                coord = coords_("SMEDPAdustmentOut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.pdm

                                coord = coords_("SMEIndustryOut")
                                objectData(coord.TopLeft.Row + acnt, coord.TopLeft.Col) = a.ind

                            End If

                            ' Advanced only after the whole asset, including its results, has been
                            ' written to row acnt.
                            acnt += 1

                        End If
                    End If
                Next
            End If
            '#############################################################################################################


            'rewrite issuer info
            Dim bcnt As Integer = 0
            ' One issuer row per distinct ID collected above; bcnt starts at the top of the issuer
            ' columns independently of the asset rows.
            For Each kvp As KeyValuePair(Of String, Issuer) In issuers

                Dim issu As Issuer = kvp.Value

                If issu.IID IsNot Nothing Then
                    coord = coords_("SMEIssuerId")
                    objectData(coord.TopLeft.Row + bcnt, coord.TopLeft.Col) = issu.IID.v
                End If

                If issu.IName IsNot Nothing Then
                    coord = coords_("SMEIssuerName")
                    objectData(coord.TopLeft.Row + bcnt, coord.TopLeft.Col) = issu.IName.v
                End If

                If issu.OCUS IsNot Nothing Then
                    coord = coords_("SMEOCUSelection")
                    objectData(coord.TopLeft.Row + bcnt, coord.TopLeft.Col) = issu.OCUS.v
                End If

                If issu.CoIndustry IsNot Nothing Then
                    'convert the OLD corpIndustryList.csv validation data list to the NEW validationData.csv list

                    Dim NewInd As String = issu.CoIndustry.v.ToLower.Trim
                    Dim oldInd As String = ""

                    ' The industry is lower-cased and trimmed before lookup, so " Retail " is
                    ' looked up as "retail". A hit writes the mapped value; a miss writes the
                    ' original text unchanged, with its case and spaces.
                    If Not newIndustryMap.TryGetValue(NewInd, oldInd) Then
                        'cant find an old industry so old value must have been an old industry so leave as is!
                        oldInd = issu.CoIndustry.v
                    End If

                    coord = coords_("SMEIndustry")
                    objectData(coord.TopLeft.Row + bcnt, coord.TopLeft.Col) = oldInd

                ElseIf issu.SMENace IsNot Nothing Then
                    'This Else clause only to handle cases where the old XML doesnt include the NEW tag names

                    coord = coords_("SMEIndustry")
                    ' The NACE code is used only when no industry is given.
                    objectData(coord.TopLeft.Row + bcnt, coord.TopLeft.Col) = issu.SMENace.v

                End If

                If issu.Country IsNot Nothing Then
                    coord = coords_("SMECountry")
                    objectData(coord.TopLeft.Row + bcnt, coord.TopLeft.Col) = issu.Country.v
                End If

                ' Size group can only come from Issuer elements, as the flat form never sets it.
                If issu.SMEISize IsNot Nothing Then
                    coord = coords_("SMEIssuerSizeGroup")
                    objectData(coord.TopLeft.Row + bcnt, coord.TopLeft.Col) = issu.SMEISize.v
                End If


                bcnt += 1


            Next

            'rewrite collateral info
            Dim ccnt As Integer = 0

            ' One row per collected pair, in the order assets and their items appeared; collateral
            ' IDs are not merged, so a repeated ID yields repeated rows.
            For Each kvp As KeyValuePair(Of String, SMECltItem) In collaterals

                Dim clt As SMECltItem = kvp.Value

                If clt.ID IsNot Nothing Then
                    coord = coords_("SMECollateralID")
                    objectData(coord.TopLeft.Row + ccnt, coord.TopLeft.Col) = clt.ID.v
                End If

                If clt.aID IsNot Nothing Then
                    coord = coords_("SMECollateralAssetID")
                    objectData(coord.TopLeft.Row + ccnt, coord.TopLeft.Col) = clt.aID.v
                End If

                If (clt.Loc Is Nothing) = False Then
                    coord = coords_("SMECollatLocation")
                    objectData(coord.TopLeft.Row + ccnt, coord.TopLeft.Col) = clt.Loc.v
                End If

                If clt.PriorChrg IsNot Nothing Then
                    coord = coords_("SMECollatPriorCharge")
                    objectData(coord.TopLeft.Row + ccnt, coord.TopLeft.Col) = clt.PriorChrg.v
                End If

                If clt.Val IsNot Nothing Then
                    coord = coords_("SMECollatValue")
                    objectData(coord.TopLeft.Row + ccnt, coord.TopLeft.Col) = clt.Val.v
                End If

                If clt.MrgtInscrip IsNot Nothing Then
                    coord = coords_("SMECollatMrtgInscription")
                    objectData(coord.TopLeft.Row + ccnt, coord.TopLeft.Col) = clt.MrgtInscrip.v
                End If

                If clt.MrgtMandate IsNot Nothing Then
                    coord = coords_("SMECollatMrtgMandate")
                    objectData(coord.TopLeft.Row + ccnt, coord.TopLeft.Col) = clt.MrgtMandate.v
                End If

                If clt.ValDate IsNot Nothing Then
                    coord = coords_("SMECollatValDate")
                    objectData(coord.TopLeft.Row + ccnt, coord.TopLeft.Col) = clt.ValDate.v
                End If

                If (clt.Type Is Nothing) = False Then
                    coord = coords_("SMECollatType")
                    objectData(coord.TopLeft.Row + ccnt, coord.TopLeft.Col) = clt.Type.v
                End If


                If clt.CltMult IsNot Nothing Then
                    coord = coords_("SMECollatMult")
                    objectData(coord.TopLeft.Row + ccnt, coord.TopLeft.Col) = clt.CltMult.v
                End If


                ccnt += 1
            Next

            ' Rebuilds block_ from the cache and trims it to the rows the largest table needs; the
            ' counts below are then taken from that new block.
            Refresh(objectData)

            ' The trim row is the SMEAssetId top row plus the largest count, e.g. top row 4 with
            ' 10 assets, 3 issuers and 25 collateral rows gives 29.
            coord = coords_("SMEAssetId")

            'The coords_("SMEAssetId") block should be of the largest size compared to col/rr ranges to avoid the 'untidy' free space effect
            'which can cause problems in the read process.

            Dim numColRR = System.Math.Max(NumberAssets(), System.Math.Max(NumberIssuers(), NumberCollateral()))

            'final adjustment to account for less collateral/RR rows - trim block data. 
            block_.TrimData(coord.TopLeft.Row + numColRR)

        End Sub

        'writes the entire model class data to xmlInput
        'to avoid dependency on presentation layer assumes the above mentioned is available 
        'xmlInput is to be populated here
        Public Overrides Sub WriteToXML(ByRef xmlInput As IOData)

            ' Exports block_ to the XML model. Issuers and collateral are gathered first so each
            ' asset can link its issuer and collateral items. One Ain and one encoded result
            ' string per asset row are then appended to Ptfl.Asst. An empty residential path
            ' leaves Para.PathResiEMEA as it was.
            If Not strPathResiEMEA_ = "" Then
                xmlInput.Para.PathResiEMEA.v = strPathResiEMEA_
            End If

            'atributes of sme portfolio block are written to the xml file in the following code before writing the sme collateral block (cblock)

            '#####################################################
            Dim n As Integer = 0
            Dim s1 As String = ""
            Dim s2 As String = 0.0
            Dim d1 As Date

            Dim numAssets As Integer

            Dim coord As CoordinatePair

            coord = coords_("SMEAmortisationStart")
            ' Width of the amortisation amount area, e.g. columns 10 to 29 give 20; it sizes each
            ' asset's schedule array.
            Dim numAmoCols As Integer = coord.BottomRight.Col - coord.TopLeft.Col + 1

            coord = coords_("SMEAssetSpecificRRStart")
            ' Width of the asset-specific recovery area, sizing each asset's RRASp array.
            Dim numRRCols As Integer = coord.BottomRight.Col - coord.TopLeft.Col + 1

            Dim nissuers As Integer = NumberIssuers()
            Dim issuers As New Dictionary(Of String, Issuer)

            '#######
            'extract issuer info

            For p = 0 To nissuers - 1

                Dim issue As New Issuer
                Dim issueId As String = ""

                ' Issuer rows without an ID are skipped; rows with one become Issuer objects keyed
                ' by that ID.
                If GetObjectStr("SMEIssuerId", issueId, p, 0) Then

                    issue.IID = New TyStr
                    issue.IID.v = issueId

                    If GetObjectStr("SMEIssuerName", s1, p, 0) Then
                        issue.IName = New TyStr
                        issue.IName.v = s1
                    End If

                    If GetObjectStr("SMEOCUSelection", s1, p, 0) Then
                        issue.OCUS = New TyStr
                        issue.OCUS.v = s1
                    End If

                    If GetObjectStr("SMEIndustry", s1, p, 0) Then
                        issue.CoIndustry = New TyStr
                        issue.CoIndustry.v = s1
                    End If

                    If GetObjectStr("SMECountry", s1, p, 0) Then
                        issue.Country = New TyStr
                        issue.Country.v = s1
                    End If

                    If GetObjectStr("SMEIssuerSizeGroup", s1, p, 0) Then
                        issue.SMEISize = New TyStr
                        issue.SMEISize.v = s1
                    End If

                    ' If an ID repeats, only its first row is kept, so later rows' name, industry
                    ' or country are ignored.
                    If Not issuers.ContainsKey(issueId) Then
                        issuers.Add(issueId, issue)
                    End If

                End If

            Next

            '#######
            'extract colletral info here!

            Dim ncollat As Integer = NumberCollateral()

            ' Collateral ID to country, found through the asset and issuer tables; it fills Cntry,
            ' which has no column of its own on the sheet.
            Dim countries As Dictionary(Of String, String) = GetCollateralCountries()


            Dim collaterals As New Dictionary(Of String, List(Of SMECltItem))


            For p = 0 To ncollat - 1

                Dim collatId As String = ""
                Dim collatAssetId As String = ""

                ' A collateral row needs both its own ID and an asset ID; without either it is
                ' dropped entirely.
                If GetObjectStr("SMECollateralID", collatId, p, 0) AndAlso
                        GetObjectStr("SMECollateralAssetID", collatAssetId, p, 0) Then

                    Dim clItem As New SMECltItem
                    clItem.ID = New TyStr
                    clItem.ID.v = collatId
                    clItem.aID = New TyStr
                    clItem.aID.v = collatAssetId

                    If GetObjectDec("SMECollatValue", s2, p, 0) Then
                        clItem.Val = New TyDec
                        clItem.Val.v = s2
                    End If

                    If GetObjectDec("SMECollatPriorCharge", s2, p, 0) Then
                        clItem.PriorChrg = New TyDec
                        clItem.PriorChrg.v = s2
                    End If

                    If GetObjectDec("SMECollatMrtgInscription", s2, p, 0) Then
                        clItem.MrgtInscrip = New TyDec
                        clItem.MrgtInscrip.v = s2
                    End If

                    If GetObjectDec("SMECollatMrtgMandate", s2, p, 0) Then
                        clItem.MrgtMandate = New TyDec
                        clItem.MrgtMandate.v = s2
                    End If

                    If GetObjectStr("SMECollatLocation", s1, p, 0) Then
                        clItem.Loc = New TyStr
                        clItem.Loc.v = s1
                    End If

                    ' Cntry stays unset when the chain collateral to asset to issuer to country
                    ' breaks at any step.
                    If countries.ContainsKey(collatId) Then
                        clItem.Cntry = New TyStr
                        clItem.Cntry.v = countries(collatId)
                    End If

                    If GetObjectDate("SMECollatValDate", d1, p, 0) Then
                        clItem.ValDate = New TyDate
                        clItem.ValDate.v = d1
                    End If

                    If GetObjectStr("SMECollatType", s1, p, 0) Then
                        clItem.Type = New TyStr
                        clItem.Type.v = s1
                    End If

                    If GetObjectDec("SMECollatMult", s2, p, 0) Then
                        clItem.CltMult = New TyDec
                        clItem.CltMult.v = s2
                    End If


                    'build a dictionary method of managing collaterals against assetIDs enabling >1 collateral item per asset

                    If collaterals.ContainsKey(collatAssetId) Then 'add another cltitem to the list
                        ' Items are grouped by asset ID in sheet order, so an asset with three
                        ' collateral rows later gets a three-item array.
                        collaterals(collatAssetId).Add(clItem)
                    Else
                        'first coll item for assetID, create new list, add to that, and add list to dictionary
                        Dim alist As New List(Of SMECltItem)

                        alist.Add(clItem)

                        collaterals.Add(collatAssetId, alist)

                    End If

                End If

            Next

            '#######
            'write sme portfolio top block!

            numAssets = NumberAssets()

            ' Both arrays are sized from NumberAssets; with zero assets they are empty, and Asst
            ' then receives an empty array or keeps its existing contents.
            Dim assets(numAssets - 1) As IODataPtflAsst
            Dim outputs(numAssets - 1) As Aout

            ' Every counted row becomes an asset, even if its ID cell is blank; the row index p is
            ' shared by the input and result columns.
            For p = 0 To numAssets - 1

                assets(p) = New IODataPtflAsst
                Dim asst As New Ain()
                With asst

                    .AType = New TyStr
                    ' Written as "corpsme" so ReadFromXML's type test accepts the asset when it is
                    ' read back.
                    .AType.v = "corpsme"

                    If GetObjectStr("SMEAssetName", s1, p, 0) Then
                        .AName = New TyStr
                        .AName.v = s1
                    End If
                    If GetObjectStr("SMEAssetId", s1, p, 0) Then
                        .AID = New TyStr
                        .AID.v = s1

                        ' Collateral is attached by matching the row's asset ID to the
                        ' SMECollateralAssetID groups; collateral pointing at an ID that no asset
                        ' row has is left out.
                        If collaterals.ContainsKey(s1) Then

                            Dim v = collaterals(s1)

                            .SMECltItem = v.ToArray

                        End If
                    End If

                    ' The issuer is attached only if its ID was found in the issuer table;
                    ' otherwise the asset carries no Issuer.
                    If GetObjectStr("SMEAssetIssuerID", s1, p, 0) Then
                        Dim tmpIssuer As New Issuer
                        If (issuers.TryGetValue(s1, tmpIssuer)) Then
                            .Issuer = tmpIssuer
                        End If
                    End If

                    If GetObjectDec("SMEMasterNotional", s2, p, 0) Then
                        .ParVal = New TyDec
                        .ParVal.v = s2
                    End If

                    If GetObjectDate("SMECurrentBalDate", d1, p, 0) Then
                        .CBalDate = New TyDate
                        .CBalDate.v = d1
                    End If

                    If GetObjectDate("SMEMaturity", d1, p, 0) Then
                        .MatDate = New TyDate
                        .MatDate.v = d1
                    End If

                    ' Delinquency is written as days in SMEDeld, so an input that used the month
                    ' bucket SMEDel comes back in days.
                    If GetObjectInt("SMEDeliquency", n, p, 0) Then
                        .SMEDeld = New TyInt
                        .SMEDeld.v = n
                    End If

                    If GetObjectStr("SMEBankIR", s1, p, 0) Then
                        .SMEBankIR = New TyStr
                        .SMEBankIR.v = s1
                    End If

                    If GetObjectDec("SMEDPMultiplier", s2, p, 0) Then
                        .PDMlt = New TyDec
                        .PDMlt.v = s2
                    End If

                    If GetObjectDec("SMEOneYearPD", s2, p, 0) Then
                        .SMEPDOneY = New TyDec
                        .SMEPDOneY.v = s2
                    End If

                    If GetObjectStr("SMELoanAmoMethod", s1, p, 0) Then
                        .SMEAmM = New TyStr
                        .SMEAmM.v = s1
                    End If

                    If GetObjectDec("SMELoanIR", s2, p, 0) Then
                        .SMEIR = New TyDec
                        .SMEIR.v = s2
                    End If

                    If GetObjectDec("SMEIRMargin", s2, p, 0) Then
                        .SMEIRM = New TyDec
                        .SMEIRM.v = s2
                    End If

                    If GetObjectStr("SMEIRBasis", s1, p, 0) Then
                        .SMEIRB = New TyStr
                        .SMEIRB.v = s1
                    End If

                    If GetObjectStr("SMELoanPayFreq", s1, p, 0) Then
                        .SMEAmF = New TyStr
                        .SMEAmF.v = s1
                    End If

                    If GetObjectStr("SMEAssetSpecificRRCapFlag", s1, p, 0) Then
                        .RRASCap = New TyStr
                        .RRASCap.v = s1
                    End If

                    If GetObjectDec("SMERRMultiplier", s2, p, 0) Then
                        .RRMlt = New TyDec
                        .RRMlt.v = s2
                    End If


                    ' Pairs are taken column by column: the period must read as an integer from
                    ' the shared header row and the amount from this asset's row. Amounts above
                    ' 0.005 are kept; the first at or below it is stored as 0 in the next slot and
                    ' ends the schedule. Periods 6, 12, 18, 24 with amounts 100, 50, 0, 20 give
                    ' (6,100), (12,50), (18,0), and 20 is dropped. Blank periods or amounts are
                    ' skipped without ending it; unused slots stay Nothing.
                    Dim amoPairs(numAmoCols - 1) As Pair
                    Dim j As Long = 0

                    For q = 0 To numAmoCols - 1

                        'if SMEAmortisationScheduleStart is populated then so should SMEAmortisationStart 
                        If GetObjectInt("SMEAmortisationScheduleStart", n, 0, q) Then

                            If GetObjectDec("SMEAmortisationStart", s2, p, q) Then

                                'exclude entries less than 0.5cents to avoid being too long-winded
                                If CDbl(s2) > 0.005 Then

                                    amoPairs(j) = New Pair
                                    amoPairs(j).i = n
                                    amoPairs(j).v = CDec(s2)
                                    j += 1

                                Else

                                    amoPairs(j) = New Pair
                                    amoPairs(j).i = n
                                    amoPairs(j).v = 0
                                    Exit For
                                End If


                            End If
                        End If

                    Next

                    .AoSch = amoPairs

                    '###############
                    'asset specific rr

                    Dim pair2(numRRCols - 1) As Pair

                    ' Recovery pairs keep the column offset q as i, so blank columns leave Nothing
                    ' at that index; ReadFromXML places each value back at offset i.
                    For q = 0 To numRRCols - 1

                        If GetObjectDec("SMEAssetSpecificRRStart", s2, p, q) Then
                            pair2(q) = New Pair
                            pair2(q).i = q
                            pair2(q).v = CDec(s2)
                        End If
                    Next

                    .RRASp = pair2

                End With

                assets(p).Ain = New Ain()
                assets(p).Ain = asst

                'asset outputs!
                Dim result As New Aout()

                With result

                    ' Results default to 0 or "n/a" when a cell cannot be read, so an asset that
                    ' has never been priced still gets a complete output record.
                    result.AType = "corpsme"

                    If GetObjectStr("SMEAssetId", s1, p, 0) Then
                        .AID = s1
                    End If

                    .AName = "n/a"
                    If GetObjectStr("SMEAssetName", s1, p, 0) Then
                        .AName = s1
                    End If

                    .ra = "n/a"

                    .pd1y = 0
                    If GetObjectDec("SMEOneYearPDOut", s2, p, 0) Then
                        .pd1y = CDec(s2)
                    End If

                    .pd10y = 0
                    If GetObjectDec("SMETenYearPDOut", s2, p, 0) Then
                        .pd10y = CDec(s2)
                    End If

                    .pdwal = 0
                    If GetObjectDec("SMEWALPDOut", s2, p, 0) Then
                        .pdwal = CDec(s2)
                    End If

                    .rrbs = 0
                    If GetObjectDec("SMEBaseCaseRROut", s2, p, 0) Then
                        .rrbs = CDec(s2)
                    End If

                    .rr3a = 0
                    If GetObjectDec("SMEAAARROut", s2, p, 0) Then
                        .rr3a = CDec(s2)
                    End If

                    .rr2a = 0
                    If GetObjectDec("SMEAARROut", s2, p, 0) Then
                        .rr2a = CDec(s2)
                    End If

                    .rr1a = 0
                    If GetObjectDec("SMEARROut", s2, p, 0) Then
                        .rr1a = CDec(s2)
                    End If

                    .rr3b = 0
                    If GetObjectDec("SMEBBBRROut", s2, p, 0) Then
                        .rr3b = CDec(s2)
                    End If

                    .rr2b = 0
                    If GetObjectDec("SMEBBRROut", s2, p, 0) Then
                        .rr2b = CDec(s2)
                    End If

                    .rr1b = 0
                    If GetObjectDec("SMEBRROut", s2, p, 0) Then
                        .rr1b = CDec(s2)
                    End If

                    .wal = 0
                    ' wal is read as a decimal.
                    If GetObjectDec("SMEWeightedAverageMaturityOut", s2, p, 0) Then
                        .wal = CDec(s2)
                    End If

                    .pdm = 0
                    If GetObjectDec("SMEDPAdustmentOut", s2, p, 0) Then
                        .pdm = CDec(s2)
                    End If

                    .el = 0
                    If GetObjectDec("SMEExpectedLoss", s2, p, 0) Then
                        .el = CDec(s2)
                    End If

                    .ocs = "n/a"
                    If GetObjectStr("SMEOcuSelectionOut", s1, p, 0) Then
                        .ocs = s1
                    End If

                    .ind = "n/a"
                    If GetObjectStr("SMEIndustryOut", s1, p, 0) Then
                        .ind = s1
                    End If

                    .ze = "n/a"

                End With

                ' The results are stored only as the encoded AOstr string; ReadFromXML decodes it
                ' with GetAssetOutputfromString when no Aout object is present.
                assets(p).AOstr = xmlUtils.GetSTRfromAssetOutput(result)

            Next

            'handle the ambiguous case caused by the allowing of ptfl els w/o ptfl.asst els.
            If xmlInput.Ptfl.Asst Is Nothing Then
                'first header found so ok to set here
                xmlInput.Ptfl.Asst = assets
            Else

                'expand asst block to incorporate new asset data
                Dim numAssets0 = xmlInput.Ptfl.Asst.GetLength(0)

                ' Existing assets keep their positions and this block's assets follow, e.g. 3
                ' existing and 5 new give indices 0 to 2 and 3 to 7.
                Dim newAssets(0 To numAssets0 + numAssets - 1) As IODataPtflAsst

                Array.Copy(xmlInput.Ptfl.Asst, newAssets, numAssets0)
                Array.Copy(assets, 0, newAssets, numAssets0, assets.GetLength(0))
                xmlInput.Ptfl.Asst = newAssets

            End If

        End Sub

        ''' <summary>
        ''' Rebuilds block_ from a given cell array instead of the sheet; ReadFromXML and Reset use
        ''' it. The array is cut to the SMEAssetId top row plus the largest of the asset, issuer and
        ''' collateral counts. Inner blocks are registered only when one of those counts is above
        ''' zero.
        ''' </summary>
        Public Overrides Sub Refresh(ByVal _data(,) As Object)

            'DO NOT CALL BASE CLASS REFRESH WRITES DATA TO USER UI

            If Me.IsValidWrapper Then

                Dim lp As LocationsBase = coords_

                ' The cache comes from RefreshCacheHelper using _data; counting is done on it
                ' because block_ is about to be replaced.
                Dim objectData(,) As Object = RefreshCacheHelper(coords_, topLeft_, _data)
                Dim coord As CoordinatePair = coords_("SMEAssetId")
                Dim numAssets As Integer = NumberAssets(objectData)
                Dim numIssuers As Integer = NumberIssuers(objectData)
                Dim numCollateral As Integer = NumberCollateral(objectData)
                Dim block1RowCnt As Integer = System.Math.Max(numAssets, System.Math.Max(numIssuers, numCollateral))

                'trim the excess data!
                Dim objectData2(0 To block1RowCnt + coord.TopLeft.RelativeTo(coords_.FirstCell).Row, 0 To objectData.GetLength(1) - 1) As Object
                ' Both arrays have the same column count, so copying the first objectData2.Length
                ' elements in row order keeps whole top rows. With SMEAssetId three rows below the
                ' first cell and 12 as the largest count, rows 0 to 15 (16 rows) are kept.
                Array.Copy(objectData, objectData2, objectData2.Length)
                'relies on empty cell at end to trap end of block
                block_ = New Block(topLeft_, objectData2, blockName_)
                ' With no asset, issuer or collateral rows, block_ keeps only its top part and no
                ' inner blocks, which is what the NumberInnerBlocks test in Validate then sees.
                If (block1RowCnt > 0) Then

                    For Each kvp As KeyValuePair(Of String, CoordinatePair) In InnerBlocksPresentHelper(coords_, block1RowCnt)
                        block_.Add(kvp.Value, kvp.Key)
                    Next

                End If

            End If

        End Sub

        '(re)loads all data from working area of excel workbook to 
        'the eck framework 'object space' and shows in view
        Public Overrides Sub Refresh()

            'DO NOT CALL BASE CLASS REFRESH WRITES DATA TO USER UI
            If Me.IsValidWrapper Then

                ' Reads the region from the worksheet without loading all of it. Probe rows are
                ' checked every 1000 rows below the top-left cell until one is blank or the
                ' region's row count is reached. Only that many rows, plus the rows above
                ' SMEAssetId, are then read.
                Dim lp As LocationsBase = coords_

                ' Full region size from coords_, counting both end rows and both end columns.
                Dim numRows As Integer = lp.LastCell.Row - lp.FirstCell.Row + 1
                Dim numCols As Integer = lp.LastCell.Col - lp.FirstCell.Col + 1
                Dim initialChunkSize As Integer = 1000

                ' E.g. in a 5000-row region whose data ends around row 1500, the probe at 1000 is
                ' filled and the one at 2000 is empty, so 2000 rows are read. A region of 1000
                ' rows or fewer is never probed.
                While initialChunkSize < numRows
                    'get enough data to accomodate more assets than we currently have.
                    'OR, if we fall out the bottom of the chunk loop, we have read all
                    'there is to read
                    Dim dt As Object(,) = pvUtilities.GetData(Of Object)(topLeft_.Worksheet, topLeft_.Range.Offset(initialChunkSize, 0), 1, numCols, True, Nothing)

                    Dim rowIsPopulated = False

                    ' A row counts as filled when any column has a value; a row blank in every
                    ' column stops probing even if data continues below it.
                    For colIndex = 0 To dt.GetLength(1) - 1
                        If dt(0, colIndex) IsNot Nothing Then
                            rowIsPopulated = True
                            Exit For
                        End If
                    Next

                    'if we can't find anything in the block row below the proposed new chunk size
                    'then the end of the block must be before that
                    If Not rowIsPopulated Then
                        Exit While
                    Else
                        'increment the chunk and repeat
                        initialChunkSize += 1000
                    End If
                End While

                'ensure we dont read past the end of the range
                initialChunkSize = Math.Min(initialChunkSize, numRows)

                Dim coord As CoordinatePair = coords_("SMEAssetId")
                Dim topRow As Integer = coord.TopLeft(coords_.FirstCell).Row
                ' The SMEAssetId top row, relative to the first cell, is added so the rows above
                ' the data are read as well as the probed data rows.
                Dim objData(,) As Object = pvUtilities.GetData(Of Object)(topLeft_.Worksheet, topLeft_.Range, initialChunkSize + topRow, numCols, True, Nothing)

                Dim numAssets As Integer = NumberAssets(objData)
                Dim numIssuers As Integer = NumberIssuers(objData)
                Dim numCollateral As Integer = NumberCollateral(objData)
                Dim block1RowCnt As Integer = System.Math.Max(numAssets, System.Math.Max(numIssuers, numCollateral))

                'trim the excess data!
                Dim objData2(0 To block1RowCnt + coord.TopLeft.RelativeTo(coords_.FirstCell).Row, 0 To objData.GetLength(1) - 1) As Object
                ' Same trimming as in Refresh(_data): whole top rows are kept up to the SMEAssetId
                ' row plus the largest table count.
                Array.Copy(objData, objData2, objData2.Length)
                block_ = New Block(topLeft_, objData2, blockName_)

                ' Unlike Refresh(_data), inner blocks are registered whenever the region has rows,
                ' even if all three tables are empty.
                If (numRows > 0) Then

                    For Each kvp As KeyValuePair(Of String, CoordinatePair) In InnerBlocksPresentHelper(lp, block1RowCnt)
                        block_.Add(kvp.Value, kvp.Key)
                    Next

                End If

            End If

        End Sub


        ''' <summary>
        ''' Input validation. Its own checks run only when the region exists and has inner blocks;
        ''' otherwise the base Validate result is returned.
        ''' </summary>
        Public Overrides Function Validate() As pvUtilities.ValidationErrorReport

            If (IsValidWrapper() AndAlso block_.NumberInnerBlocks > 0) Then
                Dim badCellCollection As New Collection
                Dim subRep As New pvUtilities.ValidationErrorReport

                'to handle changes to validation list since last open workbook
                strPathResiEMEA_ = ValidationData.Instance().GetResiGlobalLocation()


                ' ValidateAssets also runs HasResiCollateral, which can set the
                ' residential-collateral flag in ValidationData. ValidateDropDownMenus rebuilds
                ' the lists, and ValidateAmortisationSchedule adds schedule cells. All bad
                ' coordinates gather in one collection, which is converted relative to A1 for the
                ' report.
                ValidateAssets(block_.AllData, badCellCollection)
                ValidateDropDownMenus()
                ValidateAmortisationSchedule(block_.AllData, badCellCollection)


                subRep.SheetName = coords_.SheetName
                subRep.FirstCellName = coords_.FirstCellName

                subRep.BadCells = New List(Of XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, badCellCollection))


                Return subRep
            Else
                'only validate subblocks if there are any
                Return MyBase.Validate()
            End If

        End Function

        'new method specific for validation of the CorpSME pricing output
        Public Overrides Function ValidateOutput() As pvUtilities.ValidationErrorReport

            ' Same structure as Validate but checks only the result columns; when there is nothing
            ' to check it returns the base Validate result.
            If (IsValidWrapper() AndAlso block_.NumberInnerBlocks > 0) Then

                Dim badCellCollection As New Collection
                Dim subRep As New pvUtilities.ValidationErrorReport

                ValidateAssetOutputs(block_.AllData, badCellCollection)

                subRep.SheetName = coords_.SheetName
                subRep.FirstCellName = coords_.FirstCellName
                subRep.BadCells = New List(Of XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, badCellCollection))

                Return subRep
            Else
                'only validate subblocks if there are any
                Return MyBase.Validate()
            End If

        End Function

        ''' <summary>
        ''' Restores the data captured at the end of Initialise, the only place this class sets
        ''' originalData_: Refresh(originalData_) rebuilds block_, then Publish runs and colours are
        ''' cleared.
        ''' </summary>
        Public Overrides Sub Reset()
            If Me.IsValidWrapper() Then

                'reset to original values
                Refresh(originalData_)
                Publish()
                ClearColours()

            End If
        End Sub

        ''' <summary>
        ''' Empties block_, publishes the empty block and clears colours; Initialise calls it before
        ''' importing XML.
        ''' </summary>
        Public Overrides Sub Clear()

            If Me.IsValidWrapper() Then

                block_.ClearAllData()
                Publish()
                ClearColours()
            End If

        End Sub

        ''' <summary>
        ''' Removes fill colour and unlocks the data area from the SMEAssetName top row down, plus
        ''' the amortisation period range; the sheet is unprotected while this runs and protected
        ''' again afterwards.
        ''' </summary>
        Public Overrides Sub ClearColours()
            If Me.IsValidWrapper() Then

                pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", False)

                Dim r1 As Excel.Range = Nothing
                Dim r4 As Excel.Range = Nothing

                Try

                    Dim coord As CoordinatePair

                    coord = coords_("SMEAssetName")

                    If coord IsNot Nothing Then
                        Dim tl As XlCoordinate = coord.TopLeft
                        r1 = topLeft_.Range.Offset(tl.Row, 0)
                        ' r1 spans every block column from the SMEAssetName top row; its height is
                        ' LastCell.Row minus that row, e.g. top row 5 and last row 200 give 195
                        ' rows.
                        r1 = r1.Resize(coords_.LastCell.Row - tl.Row, coords_.LastCell.Col - coords_.FirstCell.Col + 1)
                    End If

                    coord = coords_("SMEAmortisationScheduleStart")
                    If coord IsNot Nothing Then
                        Dim tl As XlCoordinate = coord.TopLeft
                        Dim br As XlCoordinate = coord.BottomRight
                        r4 = topLeft_.Range.Offset(tl.Row, tl.Col)
                        ' r4 covers the period header range including both corners, e.g. columns
                        ' 10 to 29 on one row give a 1 by 20 range.
                        r4 = r4.Resize(br.Row - tl.Row + 1, br.Col - tl.Col + 1)
                    End If


                    ' Union the source data ranges, ignoring the bits in between for utmost speed.
                    Dim uRng As Excel.Range = topLeft_.Workbook.Application.Union(r1, r4)

                    '#####################################################################################################################
                    'Do the work!
                    uRng.Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
                    ' Unlocked cells stay editable once the sheet is protected again.
                    uRng.Locked = False

                Finally

                    ' Both COM references are released in Finally, so they are freed whether or
                    ' not the colour change succeeds.
                    pvUtilities.ReleaseAnyComObject(r1)
                    pvUtilities.ReleaseAnyComObject(r4)

                End Try

                pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", True)

            End If

        End Sub

        ''' <summary>
        ''' Delegates to the base helper, passing this wrapper's coords_.
        ''' </summary>
        Public Overrides Sub HideRegion(ByVal _region As HidableRegions, ByVal _hide As Boolean, ByVal _bycols As Boolean)

            HideRegionHelper(_region, _hide, _bycols, coords_)

        End Sub

        ''' <summary>
        ''' Rebuilds the in-cell drop-down lists and the location hint. For each column present, the
        ''' helper receives the target range, sized to that table's row count, and a storage
        ''' position to the right of the region for the list values.
        ''' </summary>
        Private Sub ValidateDropDownMenus()

            ' Get the validation data.
            Dim corpIndList As List(Of String) = ValidationData.Instance().GetCorpIndustryList()
            Dim corpCountryList As List(Of String) = ValidationData.Instance().GetCountryList()
            Dim corpCountryListSME As List(Of String) = ValidationData.Instance().GetCountryListSME()
            Dim corpGallemexList As List(Of String) = ValidationData.Instance().GetFitchRatingsList()
            Dim DeliquencyList As List(Of String) = ValidationData.Instance().GetRatingStatusList()
            Dim yesList As List(Of String) = ValidationData.Instance().GetYesList()
            Dim isCollCovered As List(Of String) = ValidationData.Instance().GetCapList()
            Dim SMEAmoProfileList As List(Of String) = ValidationData.Instance().GetSMEAmoProfileList()
            Dim SMEPayFreqList As List(Of String) = ValidationData.Instance().GetSMEPayFreqList()
            Dim SMEcollateralTypeList As List(Of String) = ValidationData.Instance().GetSMECollateralTypeList()


            ' Build a list of the validated blocks on the actual worksheet.
            Dim blocksPresent As Dictionary(Of String, CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)

            ' Prepare the lengths of the lists that we associate with the
            ' ValidationLists.
            Dim corpAssetCoordPair As New CoordinatePair(Nothing, Nothing)
            ' Counts are at least 1 so an empty table still gets a one-cell list on its first row.
            Dim Assets As Integer = Math.Max(1, Me.NumberAssets())
            Dim numIssuers As Integer = Math.Max(1, Me.NumberIssuers())
            Dim numColl As Integer = Math.Max(1, Me.NumberCollateral())

            Dim hidingRow As Integer = 0
            ' Storage starts five columns past the region's last column. The country list alone
            ' uses row 0; the others share row 1, and each moves hidingCol on by its length plus
            ' one, so an industry list of 20 starting at 45 makes the next list start at 66.
            Dim hidingCol As Integer = coords_.LastCell.Col + 5

            ' Now do the work of re-creating the validationlists.
            pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", False)


            ' Handle the Corp Country on the top level to give some feedbacks of the pricing process

            If blocksPresent.TryGetValue("SMECountry", corpAssetCoordPair) Then
                Dim tl As XlCoordinate = corpAssetCoordPair.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(tl.Row, tl.Col).Resize(numIssuers, 1)
                ' Countries come from the SME country list and cover the issuer rows.
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, _
                                        CountryValidationListName, _
                                        False, _
                                        topLeft_.Range.Offset(hidingRow, hidingCol), _
                                        topLeft_.Workbook, _
                                        topLeft_.Worksheet, _
                                        corpCountryListSME, _
                                        New XlCoordinate(hidingRow, hidingCol), _
                    New XlCoordinate(hidingRow, hidingCol + corpCountryListSME.Count), _
                                        False)
            End If

            If blocksPresent.TryGetValue("SMEIndustry", corpAssetCoordPair) Then
                Dim tl As XlCoordinate = corpAssetCoordPair.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(tl.Row, tl.Col).Resize(numIssuers, 1)

                pvUtilities.ResetValidationListWithRangeFormula(dataRange, _
                                        IndustryValidationListName, _
                                        False, _
                                        topLeft_.Range.Offset(hidingRow + 1, hidingCol), _
                                        topLeft_.Workbook, _
                                        topLeft_.Worksheet, _
                                        corpIndList, _
                                        New XlCoordinate(hidingRow + 1, hidingCol), _
                    New XlCoordinate(hidingRow + 1, hidingCol + corpIndList.Count), _
                                        False)

                hidingCol += (corpIndList.Count + 1)

            End If
            '##############################################################



            If blocksPresent.TryGetValue("SMEOCUSelection", corpAssetCoordPair) Then
                Dim tl As XlCoordinate = corpAssetCoordPair.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(tl.Row, tl.Col).Resize(numIssuers, 1)
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, _
                                        yesListName, _
                                        False, _
                                        topLeft_.Range.Offset(hidingRow + 1, hidingCol), _
                                        topLeft_.Workbook, _
                                        topLeft_.Worksheet, _
                                        yesList, _
                                        New XlCoordinate(hidingRow + 1, hidingCol), _
                                        New XlCoordinate(hidingRow + 1, hidingCol + yesList.Count), _
                                        True)

                hidingCol += (yesList.Count + 1)
            End If


            '#################################################################            
            If blocksPresent.TryGetValue("SMELoanAmoMethod", corpAssetCoordPair) Then
                Dim tl As XlCoordinate = corpAssetCoordPair.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(tl.Row, tl.Col).Resize(Assets, 1)
                ' Amortisation method, pay frequency and cap lists are shown capitalised via
                ' pvUtilities.Capitalise, while ValidateAssets compares against lower-cased
                ' copies.
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, _
                                        AmoProfileListName, _
                                        False, _
                                        topLeft_.Range.Offset(hidingRow + 1, hidingCol), _
                                        topLeft_.Workbook, _
                                        topLeft_.Worksheet, _
                                        SMEAmoProfileList.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), _
                                        New XlCoordinate(hidingRow + 1, hidingCol), _
                                        New XlCoordinate(hidingRow + 1, hidingCol + SMEAmoProfileList.Count), _
                                        False)

                hidingCol += (SMEAmoProfileList.Count + 1)
            End If
            '##################################################################
            If blocksPresent.TryGetValue("SMELoanPayFreq", corpAssetCoordPair) Then
                Dim tl As XlCoordinate = corpAssetCoordPair.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(tl.Row, tl.Col).Resize(Assets, 1)
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, _
                                        PayFreqListName, _
                                        False, _
                                        topLeft_.Range.Offset(hidingRow + 1, hidingCol), _
                                        topLeft_.Workbook, _
                                        topLeft_.Worksheet, _
                                        SMEPayFreqList.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), _
                                        New XlCoordinate(hidingRow + 1, hidingCol), _
                                        New XlCoordinate(hidingRow + 1, hidingCol + SMEPayFreqList.Count), _
                                        False)

                hidingCol += (SMEPayFreqList.Count + 1)
            End If


            If blocksPresent.TryGetValue("SMEAssetSpecificRRCapFlag", corpAssetCoordPair) Then
                Dim tl As XlCoordinate = corpAssetCoordPair.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(tl.Row, tl.Col).Resize(Assets, 1)
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, _
                                        CapListName, _
                                        False, _
                                        topLeft_.Range.Offset(hidingRow + 1, hidingCol), _
                                        topLeft_.Workbook, _
                                        topLeft_.Worksheet, _
                                        isCollCovered.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), _
                                        New XlCoordinate(hidingRow + 1, hidingCol), _
                                        New XlCoordinate(hidingRow + 1, hidingCol + isCollCovered.Count), _
                                        False)

                hidingCol += (isCollCovered.Count + 1)
            End If

            '###################################################################
            If blocksPresent.TryGetValue("SMECollatType", corpAssetCoordPair) Then
                Dim tl As XlCoordinate = corpAssetCoordPair.TopLeft
                ' Collateral type lists cover the collateral rows, not the asset rows.
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(tl.Row, tl.Col).Resize(numColl, 1)
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, _
                                        collateralTypeListName, _
                                        False, _
                                        topLeft_.Range.Offset(hidingRow + 1, hidingCol), _
                                        topLeft_.Workbook, _
                                        topLeft_.Worksheet, _
                                        SMEcollateralTypeList, _
                                        New XlCoordinate(hidingRow + 1, hidingCol), _
                                        New XlCoordinate(hidingRow + 1, hidingCol + SMEcollateralTypeList.Count), _
                                        False)

                hidingCol += (SMEcollateralTypeList.Count + 1)
            End If
            '#########################################################################
            'no validation list for Location in SME model
            'Handle the postcode/ecb data entry option via an inputMessage

            If blocksPresent.TryGetValue("SMECollatLocation", corpAssetCoordPair) Then

                Dim tl As XlCoordinate = corpAssetCoordPair.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(tl.Row, tl.Col).Resize(numColl, 1)

                If dataRange IsNot Nothing Then

                    ' Location is free text, so any existing validation is deleted and replaced by
                    ' an input-only rule that just shows the hint when a cell is selected.
                    With dataRange.Validation
                        .Delete()
                        .Add(Type:=Excel.XlDVType.xlValidateInputOnly)
                        .InCellDropdown = False
                        .InputMessage = "Supported Countries; UK, NED, ESP, POR, IRL, ITA, GRE, BEL, FRA, GER. Enter a valid postcode or ECB Geographic Region (e.g. ITC11) for all countries."
                        .ShowInput = True
                    End With

                End If

            End If

            pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", True)

        End Sub

        ''' <summary>
        ''' Maps collateral ID to issuer country in three passes: asset ID to issuer ID, issuer ID
        ''' to country, then each collateral row through its asset's issuer. Collateral C1 on asset
        ''' A1, issued by I1 in country X, gives C1 to X. A repeated asset ID makes Dictionary.Add
        ''' throw, and a repeated collateral ID keeps the last row's country.
        ''' </summary>
        Private Function GetCollateralCountries() As Dictionary(Of String, String)

            Dim strCollatID As String = ""
            Dim strIssuerID As String = ""
            Dim strCountry As String = ""

            Dim assets_ As New Dictionary(Of String, String)
            Dim issuers_ As New Dictionary(Of String, String)
            Dim collateral_ As New Dictionary(Of String, String)

            ' get assets issuers
            For i = 0 To NumberAssets() - 1
                ' strCollatID and strIssuerID are reused in every pass as plain holders for that
                ' pass's key and value, whatever their names say.
                If GetObjectStr("SMEAssetId", strCollatID, i, 0) And
                    GetObjectStr("SMEAssetIssuerID", strIssuerID, i, 0) Then
                    'add to assets list
                    assets_.Add(strCollatID, strIssuerID)
                End If

            Next

            ' get issuers
            For i = 0 To NumberIssuers() - 1

                If GetObjectStr("SMEIssuerId", strCollatID, i, 0) And
                    GetObjectStr("SMECountry", strIssuerID, i, 0) Then

                    ' A repeated issuer ID keeps the first row's country.
                    If Not issuers_.ContainsKey(strCollatID) Then
                        issuers_.Add(strCollatID, strIssuerID)
                    End If
                End If

            Next

            Dim collAssetID As String

            For i = 0 To NumberCollateral() - 1

                If GetObjectStr("SMECollateralID", strCollatID, i, 0) And
                    GetObjectStr("SMECollateralAssetID", strIssuerID, i, 0) Then

                    strCountry = ""
                    collAssetID = ""

                    ' Here strIssuerID holds the collateral's asset ID and collAssetID receives
                    ' that asset's issuer ID.
                    If assets_.TryGetValue(strIssuerID, collAssetID) AndAlso
                        issuers_.TryGetValue(collAssetID, strCountry) Then
                        collateral_.Item(strCollatID) = strCountry

                    End If
                End If
            Next

            Return collateral_

        End Function

        'This models emloyment of the residental ptfl ie. different PC method for SME model if resi coll and has country either SPA or IRL
        Private Sub HasResiCollateral(ByVal numCltType As Integer)

            ' Sets the ValidationData residential-collateral flag to True when a checked
            ' SMECollatType cell reads "residential property" after trimming and lower-casing;
            ' nothing here sets it back to False.
            Dim corpCollCoordPair As New CoordinatePair(Nothing, Nothing)

            ' Build a list of the validated blocks on the actual worksheet.
            Dim blocksPresent As Dictionary(Of String, CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)

            For i = 0 To numCltType - 1
                If blocksPresent.TryGetValue("SMECollatType", corpCollCoordPair) Then

                    Dim br As XlCoordinate = corpCollCoordPair.BottomRight

                    ' Cells are read from the BottomRight row of the SMECollatType area downward,
                    ' for i from 0 to numCltType - 1.
                    If LCase(Trim(block_.AllData(br.Row + i, br.Col))) = "residential property" Then
                        ValidationData.Instance().SetSMEHasResidentialCollateral(True)
                    End If
                End If
            Next


        End Sub


        ''' <summary>
        ''' Checks the asset, issuer and collateral rows. Required: asset ID (unique across the
        ''' portfolios of this validation) with an issuer ID of the issuer table, notional (not
        ''' negative), maturity and one-year PD; issuer ID (unique), industry and country; collateral
        ''' ID (unique) with an asset ID of the asset table, type and value. Industry, collateral type,
        ''' amortisation method, payment frequency and interest basis may also be a lender's label
        ''' mapped on the mapping sheet. A blank amortisation method takes the blank replacement. The
        ''' other columns may be blank, and must hold a listed value or a number in range when filled.
        ''' </summary>
        Private Sub ValidateAssets(ByRef _data As Object(,), ByRef _badCoords As Collection)
            ' All allowed-value lists are lower case, and the mapped ones also include the lender
            ' labels added by MappedList.
            Dim vd As ValidationData = ValidationData.Instance()
            Dim industries As List(Of String) = MappedList(vd.GetCorpIndustryList(), vd.GetUMapIndustry())
            Dim cltTypes As List(Of String) = MappedList(vd.GetSMECollateralTypeList(), vd.GetUMapCltType())
            Dim amoMethods As List(Of String) = MappedList(vd.GetSMEAmoProfileList(), vd.GetUMapAmoMethod())
            Dim payFreqs As List(Of String) = MappedList(vd.GetSMEPayFreqList(), vd.GetUMapPayFrequ())
            Dim irBases As List(Of String) = MappedList(vd.GetSAbasisRateList(), vd.GetUMapLoanIntBas())
            Dim countries As List(Of String) = vd.GetCountryListSME().ConvertAll(makeLowerCase)
            Dim assetIDs As List(Of String) = vd.GetAssetIDList()
            Dim issuerIDsSeen As New List(Of String)
            Dim collateralIDsSeen As New List(Of String)
            Dim blocksPresent As Dictionary(Of String, CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)
            ' Issuer IDs and this block's asset IDs are collected first, so asset rows can be
            ' checked against the issuer table and collateral rows against the asset table
            ' whatever order the areas come in.
            Dim issuerIDs As List(Of String) = ColumnValues(_data, blocksPresent, "SMEIssuerId", NumberIssuers())
            Dim ownAssetIDs As List(Of String) = ColumnValues(_data, blocksPresent, "SMEAssetId", NumberAssets())
            For Each area As KeyValuePair(Of String, CoordinatePair) In blocksPresent
                ' issuer and collateral columns have their own row counts
                Dim numRows As Integer = NumberAssets()
                ' Each area is checked over its own table's row count: issuer columns over
                ' NumberIssuers, collateral columns over NumberCollateral, and all others over
                ' NumberAssets.
                Select Case area.Key
                    Case "SMEIssuerId", "SMEIssuerName", "SMEOCUSelection", "SMEIndustry", "SMECountry", "SMEIssuerSizeGroup" : numRows = NumberIssuers()
                    Case "SMECollateralID", "SMECollateralAssetID", "SMECollatType", "SMECollatValue", "SMECollatValDate", "SMECollatMult", _
                         "SMECollatPriorCharge", "SMECollatMrtgInscription", "SMECollatMrtgMandate", "SMECollatLocation" : numRows = NumberCollateral()
                End Select
                ' Multi-column areas such as SMEAssetSpecificRRStart are checked cell by cell
                ' across every column; r is an absolute row index into _data.
                For c As Integer = area.Value.TopLeft.Col To area.Value.BottomRight.Col
                    For row As Integer = 0 To numRows - 1
                        Dim r As Integer = area.Value.TopLeft.Row + row
                        Dim coord As New XlCoordinate(r, c)
                        Select Case area.Key
                            ' Areas not named in this Select, such as asset and issuer names, bank
                            ' rate, size group, location and the result columns, are not checked
                            ' here.
                            Case "SMEAssetId" : pvUtilities.BadPortfolioStringID(_data(r, c), coord, _badCoords, False, assetIDs)
                            Case "SMEAssetIssuerID" : pvUtilities.BadPortfolioStringIDList(_data(r, c), coord, _badCoords, False, issuerIDs)
                            Case "SMEMasterNotional" : pvUtilities.BadPortfolioNumericInput(_data(r, c), coord, _badCoords, False, 0)
                            Case "SMEMaturity" : pvUtilities.BadPortfolioDateInput(_data(r, c), coord, _badCoords, False)
                            Case "SMECurrentBalDate", "SMECollatValDate" : pvUtilities.BadPortfolioDateInput(_data(r, c), coord, _badCoords, True)
                            Case "SMEOneYearPD" : pvUtilities.BadPortfolioNumericInput(_data(r, c), coord, _badCoords, False, 0, 1)
                            Case "SMEDeliquency" : pvUtilities.CheckIntInput(_data(r, c), coord, True, _badCoords, 0)
                            Case "SMELoanAmoMethod" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, amoMethods, True, _badCoords, vd.GetSMEAmoProfileBlankReplacement())
                            Case "SMELoanPayFreq" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, payFreqs, True, _badCoords)
                            Case "SMEIRBasis" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, irBases, True, _badCoords)
                            Case "SMEAssetSpecificRRCapFlag" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, vd.GetCapList(), True, _badCoords)
                            Case "SMEDPMultiplier", "SMERRMultiplier", "SMECollatMult", "SMECollatPriorCharge", "SMECollatMrtgInscription", "SMECollatMrtgMandate"
                                pvUtilities.BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True, 0)
                            Case "SMELoanIR", "SMEIRMargin" : pvUtilities.BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True)
                            Case "SMEAssetSpecificRRStart" : pvUtilities.BadPortfolioNumericInput(_data(r, c), coord, _badCoords, True, 0, 1)
                            ' issuerIDsSeen and collateralIDsSeen start empty and are passed to
                            ' BadPortfolioStringID for the uniqueness check, whereas assetIDs
                            ' comes from ValidationData.
                            Case "SMEIssuerId" : pvUtilities.BadPortfolioStringID(_data(r, c), coord, _badCoords, False, issuerIDsSeen)
                            Case "SMEOCUSelection" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, vd.GetYesList(), True, _badCoords)
                            Case "SMEIndustry" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, industries, False, _badCoords)
                            Case "SMECountry" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, countries, False, _badCoords)
                            Case "SMECollateralID" : pvUtilities.BadPortfolioStringID(_data(r, c), coord, _badCoords, False, collateralIDsSeen)
                            Case "SMECollateralAssetID" : pvUtilities.BadPortfolioStringIDList(_data(r, c), coord, _badCoords, False, ownAssetIDs)
                            Case "SMECollatType" : pvUtilities.BadPortfolioStringInput(_data(r, c), coord, cltTypes, False, _badCoords)
                            Case "SMECollatValue" : pvUtilities.BadPortfolioNumericInput(_data(r, c), coord, _badCoords, False, 0)
                        End Select
                    Next
                Next
            Next
            ' Runs after all cell checks, scanning the collateral type column for residential
            ' collateral.
            HasResiCollateral(NumberCollateral())
        End Sub

        ''' <summary>
        ''' The listed values and the lender's labels mapped to them, lower case.
        ''' </summary>
        Private Function MappedList(ByVal _list As List(Of String), ByVal _map As Dictionary(Of String, String)) As List(Of String)
            ' E.g. list {"Bullet"} with map keys {"BUL"} gives {"bullet", "bul"}; a Nothing map
            ' leaves the list as is, and duplicates are not removed.
            Dim result As List(Of String) = _list.ConvertAll(makeLowerCase)
            If _map IsNot Nothing Then result.AddRange(New List(Of String)(_map.Keys).ConvertAll(makeLowerCase))
            Return result
        End Function

        ''' <summary>
        ''' The filled cells of the first _rows rows of one column, as text.
        ''' </summary>
        Private Function ColumnValues(ByRef _data As Object(,), ByVal _blocks As Dictionary(Of String, CoordinatePair), ByVal _key As String, ByVal _rows As Integer) As List(Of String)
            Dim result As New List(Of String)
            Dim pair As CoordinatePair = Nothing
            If _blocks.TryGetValue(_key, pair) Then
                For i As Integer = 0 To _rows - 1
                    ' CStr of an empty cell gives "", so empty cells are skipped; an area missing
                    ' from _blocks yields an empty list.
                    If CStr(_data(pair.TopLeft.Row + i, pair.TopLeft.Col)) <> "" Then result.Add(CStr(_data(pair.TopLeft.Row + i, pair.TopLeft.Col)))
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' Checks the result columns: PDs and recovery rates lie between 0 and 1, the weighted
        ''' average life and the expected loss are not negative. Blank cells (no run yet) pass.
        ''' </summary>
        Private Sub ValidateAssetOutputs(ByRef _data As Object(,), ByRef _badCoords As Collection)
            ' Delegates to the shared helper with the "SME" prefix and the asset row count.
            pvUtilities.ValidateAssetOutputsHelper(_data, InnerBlocksPresentHelper(coords_, 0), "SME", NumberAssets(), _badCoords)
        End Sub

        ''' <summary>
        ''' The schedule's period row holds whole, rising periods; each asset's amounts under it are
        ''' numbers, not negative. An amount under a blank period is bad: WriteToXML drops it.
        ''' </summary>
        Private Sub ValidateAmortisationSchedule(ByRef _data As Object(,), ByRef _badCoords As Collection)
            Dim blocksPresent As Dictionary(Of String, CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)
            Dim periods As CoordinatePair = Nothing
            Dim amounts As CoordinatePair = Nothing
            ' Skipped entirely unless both the period header and the amount area are present.
            If Not (blocksPresent.TryGetValue("SMEAmortisationScheduleStart", periods) AndAlso blocksPresent.TryGetValue("SMEAmortisationStart", amounts)) Then Exit Sub
            Dim numAssets As Integer = NumberAssets()
            ' lastPeriod starts at -1, so the first whole period, 0 included, passes the order
            ' test.
            Dim lastPeriod As Double = -1
            For q As Integer = 0 To amounts.BottomRight.Col - amounts.TopLeft.Col
                Dim pc As New XlCoordinate(periods.TopLeft.Row, periods.TopLeft.Col + q)
                Dim hasPeriod As Boolean = CStr(_data(pc.Row, pc.Col)) <> ""
                ' Order is only tested when CheckIntInput returns False for the period. Each
                ' period must exceed the last tested one: 6, 12, 12 flags the second 12, and 6, 3,
                ' 9 flags 3. lastPeriod still moves to a flagged value, so 9 passes.
                If hasPeriod AndAlso Not pvUtilities.CheckIntInput(_data(pc.Row, pc.Col), pc, False, _badCoords, 0) Then
                    If CDbl(_data(pc.Row, pc.Col)) <= lastPeriod Then _badCoords.Add(pc)
                    lastPeriod = CDbl(_data(pc.Row, pc.Col))
                End If
                For ast As Integer = 0 To numAssets - 1
                    Dim ac As New XlCoordinate(amounts.TopLeft.Row + ast, amounts.TopLeft.Col + q)
                    ' Blank amounts are not checked at all.
                    If CStr(_data(ac.Row, ac.Col)) = "" Then Continue For
                    ' An amount that BadPortfolioNumericInput accepts is still flagged when its
                    ' column has no period, since WriteToXML skips such columns.
                    If Not pvUtilities.BadPortfolioNumericInput(_data(ac.Row, ac.Col), ac, _badCoords, False, 0) AndAlso Not hasPeriod Then _badCoords.Add(ac)
                Next
            Next
        End Sub

    End Class

End Module

End Namespace
