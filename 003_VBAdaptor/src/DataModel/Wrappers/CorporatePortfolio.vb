' Moves the corporate assets of a portfolio between the XML input/output object tree and a block
' of cells on an Excel sheet. The module's factory builds the wrapper for a workbook. Initialise
' then builds the coordinates, reads the sheet, clears it, fills a cell grid from the XML,
' publishes it and keeps a copy for Reset. ReadFromXML puts each corporate asset on one row below
' every field's top-left cell, and WriteToXML walks the same rows back into asset records, a
' shared issuer table and inner CDO entries. Refresh rebuilds block_ and its per-field inner
' blocks sized to the current asset count, which Validate, the drop-down setup and ClearColours
' then rely on.
Imports Microsoft.Office.Interop

Namespace DataModel.Wrappers
''' <summary>
''' Module holding the factory and the corporate wrapper class, so callers reach the wrapper only
''' through MakeWrapper or the class name.
''' </summary>
Public Module CorporatePortfolio
    ''' <summary>
    ''' Factory that returns the corporate wrapper typed as the shared base, so calling code can
    ''' hold every kind of wrapper alike. The workbook is only handed on to the constructor; nothing
    ''' is read from the sheet until Initialise runs.
    ''' </summary>
    Public Function MakeWrapper(ByRef _wkbk As Excel.Workbook) As WrapperBase
        Dim w As WrapperBase = New pvWrapperPortfolioCorp(_wkbk)
        Return w
    End Function

    Partial Public Class pvWrapperPortfolioCorp
        Inherits VBAdaptor.DataModel.Wrappers.ExcelWrapperBase
        ''' <summary>
        ''' Names under which the drop-down source lists are registered in the workbook. The country
        ''' and industry names are used only when the lists are built, but the Fitch name is also
        ''' pasted into "=" formulas for other columns, so a rename reaches those columns too.
        ''' </summary>
        Protected Const CountryValidationListName As String = "CorpCountryValidationListName"
        Protected Const IndustryValidationListName As String = "CorpIndustryValidationListName"

        ''' <summary>
        ''' The rating-status name's text also appears as a literal in the two alternative-status
        ''' formulas in ValidateDropDownMenus, so changing this constant alone would leave those
        ''' columns pointing at a list that no longer exists.
        ''' </summary>
        Protected Const yesListName As String = "CorpYesList"
        Protected Const SeniorityListName As String = "CorpSeniorityList"
        Protected Const FitchRatingsListName As String = "CorpFitchRatingsList"
        Protected Const MoodysRatingsListName As String = "CorpMoodysRatingsList"
        Protected Const RatingStatusListName As String = "CorpRatingStatusList"
        ''' <summary>
        ''' Converter delegate wrapping LCase, shaped so it can be passed straight to List(Of
        ''' String).ConvertAll to lowercase a whole list.
        ''' </summary>
        Protected ReadOnly makeLowerCase As Converter(Of String, String) = AddressOf LCase


        ''' <summary>
        ''' Passes the name of the anchor cell to the base class, which resolves topLeft_ from it.
        ''' blockName_ is the label given to every Block that Refresh builds for this wrapper.
        ''' </summary>
        Sub New(ByRef _wkbk As Excel.Workbook)
            MyBase.New(_wkbk, "CorpFirstCell")
            blockName_ = "CorporatePortfolioTop"
        End Sub

        ''' <summary>
        ''' Call order matters here. coords_ must exist before Refresh, because Refresh reads its
        ''' first, last and asset-ID cells. Clear runs before ReadFromXML so that rows left on the
        ''' sheet by a longer earlier portfolio do not survive under the new data. Publish writes
        ''' the filled block to the sheet, and the snapshot taken last is what Reset goes back to.
        ''' </summary>
        Public Overrides Sub Initialise(ByRef xmlInput As pvXML.IOData)
            ' The location table is built from the anchor cell, so every field coordinate used
            ' below is relative to topLeft_.
            coords_ = New VBAdaptor.DataModel.Locations.LocationsPortfolioCorp(topLeft_)
            Refresh()
            ' Nothing past this point runs when the wrapper is not valid. In that case
            ' originalData_ is never filled, and Reset has no snapshot to go back to.
            If IsValidWrapper Then
                Clear()
                ReadFromXML(xmlInput)
                Publish()
                ' The snapshot has the same bounds as block_.AllData, so Array.Copy fills it
                ' element by element in row order. It copies the cell values and not the block
                ' itself, so later edits to block_ do not reach it.
                ReDim originalData_(block_.AllData.GetLength(0) - 1, block_.AllData.GetLength(1) - 1)
                Array.Copy(block_.AllData, originalData_, block_.AllData.Length)
            End If
        End Sub

        ''' <summary>
        ''' Builds a cell grid for the whole coordinate area and writes each XML field into it at
        ''' (field top row + asset row offset, field column). Repeated per-period values spread
        ''' across the columns to the right of their start cell. The finished grid goes through
        ''' Refresh, which rebuilds block_, and the block is then trimmed to the rows that hold
        ''' assets. Elements missing from the XML leave the grid cell as the cache helper returned
        ''' it.
        ''' </summary>
        Public Overrides Sub ReadFromXML(ByRef xmlInput As pvXML.IOData)
            Dim thiscoord As PCMTypes.CoordinatePair = Nothing
            ' All writes below go into this array. None of them reach block_ or the sheet until
            ' Refresh(thisData) near the end and a later Publish by the caller.
            Dim thisData As Object(,) = MyBase.RefreshCacheHelper(coords_, topLeft_)

            Dim mapOldSeniorityToNewSeniority As Dictionary(Of String, String) = New Dictionary(Of String, String)
            ' The lookups below use keys that have been lowercased and trimmed. The dictionaries
            ' created on the declaration lines are replaced at once by the ones from the shared
            ' ValidationData instance.
            mapOldSeniorityToNewSeniority = globalData.ValidationData.Instance.GetMappingOldCorpSenioritiesToNewCategories
            Dim mapOldCorpIndustryToNewCorpIndustry As Dictionary(Of String, String) = New Dictionary(Of String, String)
            mapOldCorpIndustryToNewCorpIndustry = globalData.ValidationData.Instance.GetMappingOldCorpIndustryToNewIndustry()

            ' first check that there are portfolio assets
            If xmlInput.Ptfl IsNot Nothing Then  ' the ptfl node is present but still could be asset, asst or assets  
                Dim localListOfAsst As New List(Of pvXML.IODataPtflAsst)
                ' In the current layout the entries are taken as they are, including non-corporate
                ' ones. The corporate test happens in the row loop.
                If xmlInput.Ptfl.Asst IsNot Nothing Then
                    ' generated ptfl format from 11.2.0.1 
                    For Each thisAsst As pvXML.IODataPtflAsst In xmlInput.Ptfl.Asst
                        localListOfAsst.Add(thisAsst)
                    Next
                ElseIf xmlInput.Ptfl.Asset IsNot Nothing Then
                    ' generated ptfl format previous to block model, table 2.3.6 of cdo interface spec
                    Dim assetIdToIndex As New Dictionary(Of Long, Integer)
                    Dim counter As Long = 0
                    ' Legacy entries count as corporate only when the type, lowercased and with
                    ' leading spaces removed, equals "corporate". "  Corporate" passes, but
                    ' "Corporate " fails because only leading spaces are stripped.
                    For Each thisOldAsset As pvXML.IODataPtflAsset In xmlInput.Ptfl.Asset
                        If thisOldAsset IsNot Nothing AndAlso thisOldAsset.AType IsNot Nothing AndAlso LTrim(LCase(thisOldAsset.AType.v)) = "corporate" Then
                            If thisOldAsset.AID IsNot Nothing Then
                                ' Only numeric IDs are recorded, and a repeated ID keeps the index of
                                ' its last occurrence. The counter advances for every corporate
                                ' asset, including those without an ID.
                                Dim assetId As Long
                                If Long.TryParse(thisOldAsset.AID.v, assetId) Then assetIdToIndex(assetId) = counter
                                Dim thisAsst As New pvXML.IODataPtflAsst
                                ' Only Ain is filled on the converted record, so a legacy asset
                                ' reaches the row loop with no Aout or AOstr and writes no output
                                ' columns.
                                thisAsst.Ain = ConvertAssetToAin(thisOldAsset)
                                localListOfAsst.Add(thisAsst)
                            End If
                            counter += 1

                        End If
                    Next
                End If

                ' Row offset below each field's top-left cell. It advances only after a corporate
                ' asset has been written, so skipped entries leave no blank rows. For entries
                ' [corporate, cash, corporate] the two corporate assets land on offsets 0 and 1.
                Dim asstIndex As Integer = 0
                For Each asst As pvXML.IODataPtflAsst In localListOfAsst
                    If asst.Ain IsNot Nothing Then
                        With asst.Ain
                            ' only proceed if asset type exists and is corporate, otherwise ignore
                            If .AType IsNot Nothing AndAlso LTrim(LCase(.AType.v)) = "corporate" Then


                                ' Each input element is optional and is written only when present.
                                ' A missing one leaves that cell as the grid already held it,
                                ' which after Initialise's Clear is empty.
                                If .AName IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpAssetName")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .AName.v
                                End If
                                If .AID IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpAssetId")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .AID.v
                                End If
                                If .ParVal IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpMasterNotional")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .ParVal.v
                                End If

                                If .CBalDate IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpCurrentBalDate")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .CBalDate.v
                                End If

                                If .MatDate IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpMaturity")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .MatDate.v
                                End If

                                ' The three rating sources go to separate columns, each with its
                                ' own status column. The S&P pair goes to alternative column 2 and
                                ' the Moody's pair to alternative column 1.
                                If .FRat IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpFitchRating")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .FRat.v
                                End If
                                If .FStatus IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpFitchRatingStatus")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .FStatus.v
                                End If
                                If .SPRat IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpAlternativeRating2")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .SPRat.v
                                End If
                                If .SPStatus IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpAlternativeRatingStatus2")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .SPStatus.v
                                End If
                                If .MRat IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpAlternativeRating1")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .MRat.v
                                End If
                                If .MStatus IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpAlternativeRatingStatus1")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .MStatus.v
                                End If
                                If .CoMIRRat IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpMIR")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .CoMIRRat.v
                                End If
                                If .PDMlt IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpDPMultiplier")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .PDMlt.v
                                End If
                                If .Seniority IsNot Nothing Then
                                    ' The stored seniority is looked up by its lowercased, trimmed
                                    ' form. When no mapping exists the raw value, with its
                                    ' original case and spaces, is written instead. For " Senior "
                                    ' the lookup key is "senior"; if that key is absent, the cell
                                    ' receives " Senior " unchanged.
                                    Dim oldValue As String = .Seniority.v.ToLower.Trim
                                    Dim newValue As String = ""
                                    Dim isSuccess As Boolean
                                    isSuccess = mapOldSeniorityToNewSeniority.TryGetValue(oldValue, newValue)
                                    If Not isSuccess Then
                                        newValue = .Seniority.v
                                    End If
                                    thiscoord = coords_.Item("CorpSeniority")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = newValue
                                End If
                                If .RRMlt IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpRRMultiplier")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .RRMlt.v
                                End If
                                If .RREstimate IsNot Nothing Then
                                    thiscoord = coords_.Item("CorpRE")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .RREstimate.v
                                End If
                                ' A recovery time of zero or below is not written, so such assets
                                ' show an empty cell instead of 0.
                                If .RRTime IsNot Nothing AndAlso .RRTime.v > 0 Then
                                    thiscoord = coords_.Item("CorpRT")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .RRTime.v
                                End If

                                If .CorpIRB IsNot Nothing Then
                                    thiscoord = coords_.Item("CORPIRBasis")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .CorpIRB.v
                                End If
                                If .CorpIRFloor IsNot Nothing Then
                                    thiscoord = coords_.Item("CORPIRFloor")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .CorpIRFloor.v

                                End If
                                If .CorpIRM IsNot Nothing Then
                                    thiscoord = coords_.Item("CORPIRMargin")
                                    thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .CorpIRM.v
                                End If

                                ' The nested Issuer element takes precedence. When it is present,
                                ' the flat issuer fields on the asset are ignored entirely, even
                                ' if they are also filled.
                                If .Issuer IsNot Nothing Then
                                    If .Issuer.IName IsNot Nothing Then
                                        thiscoord = coords_.Item("CorpIssuerName")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .Issuer.IName.v
                                    End If
                                    If .Issuer.IID IsNot Nothing Then
                                        thiscoord = coords_.Item("CorpIssuerId")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .Issuer.IID.v
                                    End If
                                    If .Issuer.OCUS IsNot Nothing Then
                                        thiscoord = coords_.Item("CorpOcuSelection")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .Issuer.OCUS.v
                                    End If
                                    If .Issuer.CoIndustry IsNot Nothing Then
                                        ' The industry is mapped with the same lowercased, trimmed
                                        ' lookup as seniority, and the raw value is kept on a
                                        ' miss. Only the nested-issuer path applies this mapping;
                                        ' the flat-field path below copies industry verbatim.
                                        Dim oldValue As String = .Issuer.CoIndustry.v.ToLower.Trim
                                        Dim newValue As String = ""
                                        Dim one_hasValue As Boolean
                                        one_hasValue = mapOldCorpIndustryToNewCorpIndustry.TryGetValue(oldValue, newValue)
                                        If Not one_hasValue Then
                                            newValue = .Issuer.CoIndustry.v
                                        End If
                                        thiscoord = coords_.Item("CorpIndustry")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = newValue
                                    End If
                                    If .Issuer.Country IsNot Nothing Then
                                        thiscoord = coords_.Item("CorpCountry")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .Issuer.Country.v
                                    End If
                                Else
                                    'here should be only for the old version of ptfl
                                    If .IName IsNot Nothing Then
                                        ' Flat issuer fields are copied without any industry
                                        ' mapping, so an old industry name stays on the sheet as
                                        ' written.
                                        thiscoord = coords_.Item("CorpIssuerName")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .IName.v
                                    End If
                                    If .IID IsNot Nothing Then
                                        thiscoord = coords_.Item("CorpIssuerId")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .IID.v
                                    End If
                                    If .OCUS IsNot Nothing Then
                                        thiscoord = coords_.Item("CorpOcuSelection")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .OCUS.v
                                    End If
                                    If .CoIndustry IsNot Nothing Then
                                        thiscoord = coords_.Item("CorpIndustry")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .CoIndustry.v
                                    End If
                                    If .Country IsNot Nothing Then
                                        thiscoord = coords_.Item("CorpCountry")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .Country.v
                                    End If

                                End If


                                If .RRASp IsNot Nothing Then
                                    ' Each pair is placed by its own index: the pair with i = 2
                                    ' goes two columns right of the start cell. Pairs may arrive
                                    ' in any order, and indices that are absent leave their cells
                                    ' untouched.
                                    thiscoord = coords_.Item("CorpAssetSpecificRRStart")
                                    For Each RRASpSingleItem As pvXML.Pair In .RRASp
                                        If RRASpSingleItem IsNot Nothing Then
                                            thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col + RRASpSingleItem.i) = RRASpSingleItem.v
                                        End If
                                    Next
                                End If


                                If .AoSch IsNot Nothing Then
                                    ' Unlike the other pair lists, the amortisation pairs are
                                    ' placed by position and not by i. The i value is written into
                                    ' the shared schedule header row, which has no asset offset,
                                    ' and v into the asset's own row. Pairs (12, 0.9) and (24,
                                    ' 0.5) put 12 and 24 in header columns 0 and 1 and 0.9 and 0.5
                                    ' beside them on the asset row. A later asset with different
                                    ' periods overwrites the header row.
                                    Dim index As Long = 0
                                    For Each amort As pvXML.Pair In .AoSch
                                        If amort IsNot Nothing Then
                                            thiscoord = coords_.Item("CorpAmortisationScheduleStart")
                                            thisData(thiscoord.TopLeft.Row, thiscoord.TopLeft.Col + index) = amort.i
                                            thiscoord = coords_.Item("CorpAmortisationStart")
                                            thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col + index) = amort.v
                                            index += 1
                                        End If
                                    Next
                                End If

                                If .CoCDO IsNot Nothing Then
                                    ' Inner CDO notionals are placed by pair index, like the
                                    ' recovery-rate pairs, so the column order follows the inner
                                    ' CDO IDs used by the CDO term and attachment rows.
                                    thiscoord = coords_.Item("CorpInnerCdoNotionalStart")
                                    For Each innercdo As pvXML.Pair In .CoCDO
                                        If innercdo IsNot Nothing Then
                                            thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col + innercdo.i) = innercdo.v
                                        End If
                                    Next
                                End If

                                ' The structured Aout is preferred. The string form is parsed only
                                ' when Aout is absent, and with neither present the output columns
                                ' are left alone.
                                Dim output As pvXML.Aout = Nothing
                                If asst.Aout IsNot Nothing Then
                                    output = New pvXML.Aout
                                    output = asst.Aout
                                ElseIf asst.AOstr IsNot Nothing Then
                                    output = New pvXML.Aout
                                    output = VBAdaptor.pvXML.xmlUtils.GetAssetOutputfromString(asst.AOstr)
                                End If
                                If output IsNot Nothing Then
                                    With output
                                        thiscoord = coords_.Item("CorpFinalRatingStringOut")
                                        ' The rating is written in upper case, whatever the case
                                        ' in the stored output.
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = UCase(.ra)
                                        thiscoord = coords_.Item("CorpOneYearPDOut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .pd1y
                                        thiscoord = coords_.Item("CorpWALPDOut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .pdwal
                                        thiscoord = coords_.Item("CorpBaseCaseRROut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .rrbs
                                        thiscoord = coords_.Item("CorpAAARROut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .rr3a
                                        thiscoord = coords_.Item("CorpAARROut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .rr2a
                                        thiscoord = coords_.Item("CorpARROut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .rr1a
                                        thiscoord = coords_.Item("CorpBBBRROut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .rr3b
                                        thiscoord = coords_.Item("CorpBBRROut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .rr2b
                                        thiscoord = coords_.Item("CorpBRROut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .rr1b
                                        thiscoord = coords_.Item("CorpWeightedAverageMaturityOut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .wal
                                        thiscoord = coords_.Item("CorpExpectedLoss")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .el
                                        thiscoord = coords_.Item("CorpOcuSelectionOut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .ocs

                                        thiscoord = coords_.Item("CorpDPAdustmentOut")
                                        thisData(thiscoord.TopLeft.Row + asstIndex, thiscoord.TopLeft.Col) = .pdm
                                    End With
                                End If

                                'increase the row index by the number of corporate assets copied -- must be done last to copy 
                                asstIndex += 1
                            End If  ' .AType IsNot Nothing AndAlso LTrim(LCase(.AType.v)) = "corporate"
                        End With
                    End If 'asst.Ain IsNot Nothing
                Next
            End If

            ' Inner CDO properties are portfolio-wide, not per asset. Each goes to a single row,
            ' with the column taken from the CDO's ID: ID 2 lands two columns right of the start
            ' cell. Writing any of the three properties reads innercdo.ID.v, so each listed CDO is
            ' expected to carry an ID.
            If xmlInput.Ptfl IsNot Nothing AndAlso xmlInput.Ptfl.InnerCDO IsNot Nothing Then
                For Each innercdo As pvXML.IODataPtflInnerCDO In xmlInput.Ptfl.InnerCDO
                    If innercdo IsNot Nothing Then

                        If innercdo.MaturityDate IsNot Nothing Then
                            thiscoord = coords_.Item("CDOTerm")
                            thisData(thiscoord.TopLeft.Row, thiscoord.TopLeft.Col + innercdo.ID.v) = innercdo.MaturityDate.v
                        End If

                        If innercdo.AttachmentPoint IsNot Nothing Then
                            thiscoord = coords_.Item("CDOattachpoint")
                            thisData(thiscoord.TopLeft.Row, thiscoord.TopLeft.Col + innercdo.ID.v) = innercdo.AttachmentPoint.v
                        End If

                        If innercdo.DetachmentPoint IsNot Nothing Then
                            thiscoord = coords_.Item("CDOdetachpoint")
                            thisData(thiscoord.TopLeft.Row, thiscoord.TopLeft.Col + innercdo.ID.v) = innercdo.DetachmentPoint.v
                        End If


                    End If
                Next
            End If

            ' Refresh(thisData) rebuilds block_ from the filled grid, cutting it to the asset rows
            ' it counts and attaching inner blocks only when there is at least one asset.
            Refresh(thisData)

            Dim assetCoord As VBAdaptor.PcmTypes.CoordinatePair = coords_.Item("CorpAssetId")
            Dim numAssets As Integer = NumberAssets(thisData)
            ' Trims the block so it ends at the asset-ID field's top row plus the asset count. For
            ' an asset-ID top row of 4 and 10 assets, the value passed is 14.
            block_.TrimData(assetCoord.TopLeft.Row + numAssets)

        End Sub

        ''' <summary>
        ''' Reads the sheet rows back into XML in two passes over the same row count. The first
        ''' builds one Issuer per distinct issuer ID; the second builds each asset's input record
        ''' and a serialised output string. The assets are then appended to any existing Asst array,
        ''' and the portfolio's inner CDO list is rebuilt from the CDO header rows. xmlInput.Ptfl
        ''' must already exist, because its members are read and assigned without a null check.
        ''' </summary>
        Public Overrides Sub WriteToXML(ByRef xmlInput As pvXML.IOData)
            ' Scratch values shared by every read in this method. A field is copied into the XML
            ' only when its GetObject call returns True, so a stale scratch value is never stored
            ' for a failed read.
            Dim inputcorpInteger As Integer = 0
            Dim inputcorpString As String = ""
            Dim inputcorpDecimal As String = 0
            Dim inputcorpDate As DateTime

            Dim amortcoord As VBAdaptor.PcmTypes.CoordinatePair = coords_.Item("CorpAmortisationStart")
            ' Widths come from each area's column span: a start area from column 20 to column 31
            ' gives 12 columns. These sizes fix the lengths of the pair arrays built for every
            ' asset.
            Dim amortwidth As Integer = amortcoord.BottomRight.Col - amortcoord.TopLeft.Col + 1
            Dim rrASpcoord As VBAdaptor.PcmTypes.CoordinatePair = coords_.Item("CorpAssetSpecificRRStart")
            Dim rrASpwidthcoord As Integer = rrASpcoord.BottomRight.Col - rrASpcoord.TopLeft.Col + 1
            Dim innercdocoord As VBAdaptor.PcmTypes.CoordinatePair = coords_.Item("CorpInnerCdoNotionalStart")
            Dim innercdowidth As Integer = innercdocoord.BottomRight.Col - innercdocoord.TopLeft.Col + 1

            'get constants values from coordinates COB
            Dim numAssets As Integer = NumberAssets()

            ' First pass: one Issuer per issuer ID, keyed by the ID text. Rows without an issuer
            ' ID add nothing.
            Dim issuerDict As Dictionary(Of String, pvXML.Issuer) = New Dictionary(Of String, pvXML.Issuer)
            For thisIndex = 0 To numAssets - 1
                Dim localIss As pvXML.Issuer = New pvXML.Issuer
                Dim inputcorpIssuerID As String = ""
                If GetObjectStr("CorpIssuerId", inputcorpIssuerID, thisIndex, 0) Then
                    localIss.IID = New pvXML.TyStr
                    localIss.IID.v = inputcorpIssuerID
                    If GetObjectStr("CorpIssuerName", inputcorpString, thisIndex, 0) Then
                        localIss.IName = New pvXML.TyStr
                        localIss.IName.v = inputcorpString
                    End If
                    If GetObjectStr("CorpOcuSelection", inputcorpString, thisIndex, 0) Then
                        localIss.OCUS = New pvXML.TyStr
                        localIss.OCUS.v = inputcorpString
                    End If
                    If GetObjectStr("CorpIndustry", inputcorpString, thisIndex, 0) Then
                        localIss.CoIndustry = New pvXML.TyStr
                        localIss.CoIndustry.v = inputcorpString
                    End If
                    If GetObjectStr("CorpCountry", inputcorpString, thisIndex, 0) Then
                        localIss.Country = New pvXML.TyStr
                        localIss.Country.v = inputcorpString
                    End If

                    ' The first row for an ID wins. Later rows with the same ID but a different
                    ' name, industry or country are not stored; ValidateIssuers flags the industry
                    ' and country mismatches.
                    If Not issuerDict.ContainsKey(inputcorpIssuerID) Then
                        issuerDict.Add(inputcorpIssuerID, localIss)
                    End If
                End If
            Next

            ' create array with asset objects
            Dim assetArray(0 To numAssets - 1) As pvXML.IODataPtflAsst
            Dim assetOut(0 To numAssets - 1) As pvXML.Aout

            ' for every asset (portfolio row)
            For thisIndex = 0 To numAssets - 1

                ' One XML record per sheet row, in sheet order, so the Asst index matches the row
                ' offset that ReadFromXML uses.
                assetArray(thisIndex) = New pvXML.IODataPtflAsst

                ' create corp asset object
                Dim assetIn As pvXML.Ain = New pvXML.Ain

                With assetIn

                    ' this is a corporate asset type
                    .AType = New pvXML.TyStr : .AType.v = "corporate"

                    ' add asset name and assetID
                    If GetObjectStr("CorpAssetName", inputcorpString, thisIndex, 0) Then .AName = New pvXML.TyStr : .AName.v = inputcorpString
                    ' The asset ID and name are read again further down for the output string, so
                    ' both the input record and the output carry the same values.
                    If GetObjectStr("CorpAssetId", inputcorpString, thisIndex, 0) Then .AID = New pvXML.TyStr : .AID.v = inputcorpString

                    ' Every asset with the same issuer ID receives the same Issuer object from the
                    ' table, so the issuer details come from the first row that used that ID.
                    If GetObjectStr("CorpIssuerId", inputcorpString, thisIndex, 0) Then
                        Dim tmpIssuer As pvXML.Issuer = New pvXML.Issuer
                        If issuerDict.TryGetValue(inputcorpString, tmpIssuer) Then
                            .Issuer = tmpIssuer
                        End If

                    End If

                    ' add how much we own (and the value on the mark date)
                    If GetObjectDec("CorpMasterNotional", inputcorpDecimal, thisIndex, 0) Then .ParVal = New pvXML.TyDec : .ParVal.v = inputcorpDecimal
                    ' Dates and decimals go through typed readers. A cell that does not convert
                    ' leaves the XML element unset instead of storing text.
                    If GetObjectDate("CorpMaturity", inputcorpDate, thisIndex, 0) Then .MatDate = New pvXML.TyDate : .MatDate.v = inputcorpDate
                    If GetObjectDate("CorpCurrentBalDate", inputcorpDate, thisIndex, 0) Then .CBalDate = New pvXML.TyDate : .CBalDate.v = inputcorpDate
                    If GetObjectStr("CorpFitchRating", inputcorpString, thisIndex, 0) Then .FRat = New pvXML.TyStr : .FRat.v = inputcorpString
                    If GetObjectStr("CorpFitchRatingStatus", inputcorpString, thisIndex, 0) Then .FStatus = New pvXML.TyStr : .FStatus.v = inputcorpString
                    If GetObjectStr("CorpAlternativeRating2", inputcorpString, thisIndex, 0) Then .SPRat = New pvXML.TyStr : .SPRat.v = inputcorpString
                    If GetObjectStr("CorpAlternativeRatingStatus2", inputcorpString, thisIndex, 0) Then .SPStatus = New pvXML.TyStr : .SPStatus.v = inputcorpString
                    If GetObjectStr("CorpAlternativeRating1", inputcorpString, thisIndex, 0) Then .MRat = New pvXML.TyStr : .MRat.v = inputcorpString
                    If GetObjectStr("CorpAlternativeRatingStatus1", inputcorpString, thisIndex, 0) Then .MStatus = New pvXML.TyStr : .MStatus.v = inputcorpString
                    If GetObjectStr("CorpMIR", inputcorpString, thisIndex, 0) Then .CoMIRRat = New pvXML.TyStr : .CoMIRRat.v = inputcorpString
                    If GetObjectDec("CorpDPMultiplier", inputcorpDecimal, thisIndex, 0) Then .PDMlt = New pvXML.TyDec : .PDMlt.v = inputcorpDecimal
                    If GetObjectStr("CorpSeniority", inputcorpString, thisIndex, 0) Then .Seniority = New pvXML.TyStr : .Seniority.v = inputcorpString
                    If GetObjectDec("CorpRRMultiplier", inputcorpDecimal, thisIndex, 0) Then .RRMlt = New pvXML.TyDec : .RRMlt.v = inputcorpDecimal
                    If GetObjectDec("CorpRT", inputcorpDecimal, thisIndex, 0) Then .RRTime = New pvXML.TyDec : .RRTime.v = inputcorpDecimal
                    If GetObjectDec("CorpRE", inputcorpDecimal, thisIndex, 0) Then .RREstimate = New pvXML.TyDec : .RREstimate.v = inputcorpDecimal

                    If GetObjectStr("CORPIRBasis", inputcorpString, thisIndex, 0) Then .CorpIRB = New pvXML.TyStr : .CorpIRB.v = inputcorpString
                    If GetObjectDec("CORPIRFloor", inputcorpDecimal, thisIndex, 0) Then .CorpIRFloor = New pvXML.TyDec : .CorpIRFloor.v = inputcorpDecimal
                    If GetObjectDec("CORPIRMargin", inputcorpDecimal, thisIndex, 0) Then .CorpIRM = New pvXML.TyDec : .CorpIRM.v = inputcorpDecimal

                    'copy array until first 0 entry or end of array
                    Dim thisAoSch() As pvXML.Pair
                    ' The amortisation array is sized to the full schedule width but filled
                    ' compactly. Only columns where both the header period and the asset value
                    ' read successfully use a slot. Values above 0.005 are appended in order. The
                    ' first value at or below 0.005 adds one closing pair with value 0 and ends
                    ' the copy. Values 100, 50, 0, 30 give pairs for 100, 50 and 0, and 30 is
                    ' never read. Unused trailing slots stay Nothing.
                    ReDim thisAoSch(0 To amortwidth - 1)
                    Dim y As Long = 0

                    For index As Integer = 0 To amortwidth - 1
                        If GetObjectInt("CorpAmortisationScheduleStart", inputcorpInteger, 0, index) Then
                            If GetObjectDec("CorpAmortisationStart", inputcorpDecimal, thisIndex, index) Then
                                ' 0.005 is the threshold for treating an amount as zero, so a
                                ' value of 0.004 also ends the schedule and is written as exactly
                                ' 0.
                                If inputcorpDecimal > 0.005 Then
                                    thisAoSch(y) = New pvXML.Pair
                                    thisAoSch(y).i = inputcorpInteger
                                    thisAoSch(y).v = inputcorpDecimal
                                    y += 1
                                Else
                                    thisAoSch(y) = New pvXML.Pair
                                    thisAoSch(y).i = inputcorpInteger
                                    thisAoSch(y).v = 0
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    .AoSch = thisAoSch
                    'RRASp Pair
                    Dim thisRRASp() As pvXML.Pair
                    ' Recovery-rate pairs are positional: slot k holds column k with i = k.
                    ' Columns that do not read leave their slot Nothing, so the array keeps its
                    ' full width with gaps.
                    ReDim thisRRASp(0 To rrASpwidthcoord - 1)
                    For index As Integer = 0 To rrASpwidthcoord - 1
                        If GetObjectDec("CorpAssetSpecificRRStart", inputcorpDecimal, thisIndex, index) Then
                            thisRRASp(index) = New pvXML.Pair
                            thisRRASp(index).i = index
                            thisRRASp(index).v = inputcorpDecimal
                        End If
                    Next
                    .RRASp = thisRRASp

                    'CoCDO Pair
                    Dim thisCoCDO() As pvXML.Pair
                    ' Inner CDO notionals use the same positional scheme, so i here matches the
                    ' inner CDO ID written for that column further down.
                    ReDim thisCoCDO(0 To innercdowidth - 1)
                    For index As Integer = 0 To innercdowidth - 1
                        If GetObjectDec("CorpInnerCdoNotionalStart", inputcorpDecimal, thisIndex, index) Then
                            thisCoCDO(index) = New pvXML.Pair
                            thisCoCDO(index).i = index
                            thisCoCDO(index).v = inputcorpDecimal
                        End If
                    Next
                    .CoCDO = thisCoCDO

                End With

                ' add to the outputs 
                assetArray(thisIndex).Ain = New pvXML.Ain
                ' The record is replaced by the fully built assetIn, so the Ain created on the
                ' line above is discarded.
                assetArray(thisIndex).Ain = assetIn

                ' also add asset output (if we have all mandatory fields)
                Dim thisAssetOut As pvXML.Aout = New pvXML.Aout

                ' Each output field gets a default ("n/a" or 0) before the sheet is read, so the
                ' serialised string below is complete even for rows whose results are blank. The
                ' string is stored in AOstr, which ReadFromXML parses back when no Aout element is
                ' present.
                With thisAssetOut
                    ' mandatory fields
                    .AType = "corporate"
                    If GetObjectStr("CorpAssetId", inputcorpString, thisIndex, 0) Then
                        .AID = inputcorpString
                    End If

                    ' mandatory input field - asset name
                    .AName = "n/a"
                    If GetObjectStr("CorpAssetName", inputcorpString, thisIndex, 0) Then
                        .AName = inputcorpString
                    End If

                    ' check for existence of mandatory results (we assume air.status = "calculated")
                    .ra = "n/a"
                    If GetObjectStr("CorpFinalRatingStringOut", inputcorpString, thisIndex, 0) Then
                        .ra = inputcorpString
                    End If
                    .pd1y = 0
                    If GetObjectDec("CorpOneYearPDOut", inputcorpDecimal, thisIndex, 0) Then
                        .pd1y = inputcorpDecimal
                    End If
                    .pdwal = 0
                    If GetObjectDec("CorpWALPDOut", inputcorpDecimal, thisIndex, 0) Then
                        .pdwal = inputcorpDecimal
                    End If
                    .rrbs = 0
                    If GetObjectDec("CorpBaseCaseRROut", inputcorpDecimal, thisIndex, 0) Then
                        .rrbs = inputcorpDecimal
                    End If
                    .rr3a = 0
                    If GetObjectDec("CorpAAARROut", inputcorpDecimal, thisIndex, 0) Then
                        .rr3a = inputcorpDecimal
                    End If
                    .rr2a = 0
                    If GetObjectDec("CorpAARROut", inputcorpDecimal, thisIndex, 0) Then
                        .rr2a = inputcorpDecimal
                    End If
                    .rr1a = 0
                    If GetObjectDec("CorpARROut", inputcorpDecimal, thisIndex, 0) Then
                        .rr1a = inputcorpDecimal
                    End If
                    .rr3b = 0
                    If GetObjectDec("CorpBBBRROut", inputcorpDecimal, thisIndex, 0) Then
                        .rr3b = inputcorpDecimal
                    End If
                    .rr2b = 0
                    If GetObjectDec("CorpBBRROut", inputcorpDecimal, thisIndex, 0) Then
                        .rr2b = inputcorpDecimal
                    End If
                    .rr1b = 0
                    If GetObjectDec("CorpBRROut", inputcorpDecimal, thisIndex, 0) Then
                        .rr1b = inputcorpDecimal
                    End If

                    .wal = 0
                    ' The weighted average maturity is read as an integer, so a cell that only
                    ' reads as a decimal leaves the default 0.
                    If GetObjectInt("CorpWeightedAverageMaturityOut", inputcorpInteger, thisIndex, 0) Then
                        .wal = inputcorpInteger
                    End If

                    .pdm = 0
                    If GetObjectDec("CorpDPAdustmentOut", inputcorpDecimal, thisIndex, 0) Then
                        .pdm = inputcorpDecimal
                    End If
                    .el = 0
                    If GetObjectDec("CorpExpectedLoss", inputcorpDecimal, thisIndex, 0) Then
                        .el = inputcorpDecimal
                    End If
                    .ocs = "n/a"
                    If GetObjectStr("CorpOcuSelectionOut", inputcorpString, thisIndex, 0) Then
                        .ocs = inputcorpString
                    End If

                    ' a corprorate asset cannot output a zero coupon
                    .ze = "n/a"
                    .ind = "n/a"

                End With

                ' add to the outputs 
                assetArray(thisIndex).AOstr = pvXML.xmlUtils.GetSTRfromAssetOutput(thisAssetOut)

            Next


            ' add array to COB
            If xmlInput.Ptfl.Asst Is Nothing Then
                ' When the portfolio has no assets yet, the new array is used directly as the Asst
                ' list.
                xmlInput.Ptfl.Asst = assetArray
            Else
                ' we're appending more assets here (not sure how this works), resize the existing array
                Dim oldsize As Integer = xmlInput.Ptfl.Asst.GetLength(0)
                ' Appending keeps existing assets first. With 3 existing and 5 new, the combined
                ' array has 8 entries: the old ones at 0 to 2 and the new ones at 3 to 7.
                Dim tempAsts(0 To oldsize + numAssets - 1) As pvXML.IODataPtflAsst
                Array.Copy(xmlInput.Ptfl.Asst, tempAsts, oldsize)
                Array.Copy(assetArray, 0, tempAsts, oldsize, assetArray.GetLength(0))
                xmlInput.Ptfl.Asst = tempAsts
            End If


            ' This section gets the COB data for the inner CDO dates
            Dim tmpInnerCDO(0 To innercdowidth - 1) As pvXML.IODataPtflInnerCDO
            ' A column becomes an inner CDO entry only when its date, attachment and detachment
            ' all read. The plain And evaluates all three reads every time. Columns missing any of
            ' them stay Nothing, and the column number becomes the ID, which matches how
            ' ReadFromXML places CDOs by ID.
            For index As Integer = 0 To innercdowidth - 1
                Dim inputcorpDateAt As DateTime
                Dim inputcorpDecAt As Decimal
                Dim inputcorpDecDet As Decimal
                If GetObjectDate("CDOTerm", inputcorpDateAt, 0, index) And GetObjectDec("CDOattachpoint", inputcorpDecAt, 0, index) And GetObjectDec("CDOdetachpoint", inputcorpDecDet, 0, index) Then
                    tmpInnerCDO(index) = New pvXML.IODataPtflInnerCDO
                    tmpInnerCDO(index).ID = New pvXML.TyInt : tmpInnerCDO(index).ID.v = index
                    tmpInnerCDO(index).MaturityDate = New pvXML.TyDate : tmpInnerCDO(index).MaturityDate.v = inputcorpDateAt
                    tmpInnerCDO(index).AttachmentPoint = New pvXML.TyDec : tmpInnerCDO(index).AttachmentPoint.v = inputcorpDecAt
                    tmpInnerCDO(index).DetachmentPoint = New pvXML.TyDec : tmpInnerCDO(index).DetachmentPoint.v = inputcorpDecDet
                End If
            Next
            ' Unlike the assets, the inner CDO list replaces whatever the portfolio held instead
            ' of being appended to it.
            xmlInput.Ptfl.InnerCDO = tmpInnerCDO

            ''''' END OF Inner CDO



        End Sub

        ''' <summary>
        ''' Rebuilds block_ from a supplied grid instead of the sheet. ReadFromXML and Reset use it
        ''' to turn an in-memory grid into the block that Publish writes.
        ''' </summary>
        Public Overrides Sub Refresh(ByVal _data As Object(,))
            If IsValidWrapper Then

                ' each data entry needs to know the extent of the block of which they
                '   are a part. For some data entry (like SEL's NotionDealNumber) this
                '   may vary by block. So, we need to find excel "real-estate" for
                '   each block.

                Dim thisData As Object(,) = MyBase.RefreshCacheHelper(coords_, topLeft_, _data)

                ' work out the number of assets in the portfolio
                Dim thisCoord As PCMTypes.CoordinatePair = coords_.Item("CorpAssetId")

                Dim numRows As Integer = NumberAssets(thisData)
                ' Upper bounds give rows 0 to numRows + offset, covering the header rows above the
                ' asset-ID cell, every asset row and one more row. With an offset of 3 and 10
                ' assets, 14 rows are kept. Array.Copy runs in row order and both arrays have the
                ' same width, so copying newData.Length elements takes exactly those leading rows.
                Dim newData(numRows + thisCoord.TopLeft.RelativeTo(coords_.FirstCell).Row, thisData.GetLength(1) - 1) As Object

                ' Trim data so that columns headings are not included
                Array.Copy(thisData, newData, newData.Length)

                ' don't need much of a block for the data input stuff, just a place to put all the inputs
                block_ = New Block(topLeft_, newData, blockName_)

                ' only add the inner blocks if not an empty block
                If numRows > 0 Then
                    ' Inner blocks are stretched to the current asset count. An empty portfolio
                    ' gets none, which makes Validate and ValidateOutput fall back to the base
                    ' report.
                    For Each innerBlock As KeyValuePair(Of String, PCMTypes.CoordinatePair) In InnerBlocksPresentHelper(coords_, numRows)
                        ' these are the inner regions
                        block_.Add(innerBlock.Value, innerBlock.Key)
                    Next
                End If

            End If
        End Sub

        ''' <summary>
        ''' Reads the block from the sheet. It first estimates how far down data reaches so that it
        ''' reads no more than needed, then builds block_ the same way as the overload that takes a
        ''' grid.
        ''' </summary>
        Public Overrides Sub Refresh()
            If IsValidWrapper Then
                Dim thisCoord As VBAdaptor.DataModel.Locations.LocationsBase = coords_
                ' Row and column counts of the whole coordinate area, inclusive of both ends.
                Dim lastRow As Integer = thisCoord.LastCell.Row - thisCoord.FirstCell.Row + 1
                Dim cols As Integer = thisCoord.LastCell.Col - thisCoord.FirstCell.Col + 1
                ' The search reads only one row at each multiple of 1000 below the anchor. An
                ' empty probe row ends it, otherwise it moves 1000 rows further. With data down to
                ' row 1500 and an area of 3500 rows, row 1000 holds data, row 2000 is empty, and
                ' 2000 rows are read.
                Dim dataNumRows As Integer = 1000
                Do While dataNumRows < lastRow
                    Dim tempData(,) As Object = pvUtilities.GetData(Of Object)(topLeft_.Worksheet, topLeft_.Range.Offset(dataNumRows, 0), 1, cols, True, Nothing)
                    Dim hasData As Boolean = False
                    For i = 0 To tempData.GetLength(1) - 1
                        If tempData(0, i) IsNot Nothing Then
                            hasData = True
                            Exit For
                        End If
                    Next i
                    If Not hasData Then Exit Do
                    dataNumRows = dataNumRows + 1000
                Loop
                ' Caps the read at the coordinate area, so a full probe at the last step cannot
                ' read past the area's bottom.
                dataNumRows = Math.Min(dataNumRows, lastRow)


                ' take top left corner of asset  and work out left and top offsets
                Dim idCoord As VBAdaptor.PcmTypes.CoordinatePair = coords_.Item("CorpAssetId")
                ' Rows between the anchor cell and the first asset row. They are added to the read
                ' height so that the header rows and every data row are both fetched.
                Dim topOffset As Integer = idCoord.TopLeft.RelativeTo(coords_.FirstCell).Row
                Dim rawData(,) As Object = pvUtilities.GetData(Of Object)(topLeft_.Worksheet, topLeft_.Range, dataNumRows + topOffset, cols, True, Nothing)

                ' The asset count taken from the raw sheet data decides how many rows survive into
                ' the block, so trailing rows outside that count are dropped.
                Dim numRows As Integer = NumberAssets(rawData)
                Dim newData(numRows + topOffset, rawData.GetLength(1) - 1) As Object

                Array.Copy(rawData, newData, newData.Length)

                ' don't need much of a block for the data input stuff, just a place to put all the inputs
                block_ = New Block(topLeft_, newData, blockName_)

                ' only add the inner blocks if not an empty block
                If numRows > 0 Then
                    For Each innerBlock As KeyValuePair(Of String, PCMTypes.CoordinatePair) In InnerBlocksPresentHelper(coords_, numRows)
                        ' these are the inner regions
                        block_.Add(innerBlock.Value, innerBlock.Key)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Full input validation. The drop-down lists are rebuilt first, and then each check
        ''' appends the coordinates of bad cells to one shared collection. Those block-relative
        ''' coordinates are converted to positions relative to cell A1 for the report. Without inner
        ''' blocks the base class report is returned instead.
        ''' </summary>
        Public Overrides Function Validate() As pvUtilities.ValidationErrorReport
            If IsValidWrapper AndAlso block_.NumberInnerBlocks > 0 Then

                ' first set up all the drop down algo stuff - be careful codenames dont change if user inserts/deletes assets
                ValidateDropDownMenus()

                ' One collection gathers bad cells from all checks, so a cell flagged twice can
                ' appear twice in the report.
                Dim listOfBadCoordinate As Collection = New Collection
                Dim report As New pvUtilities.ValidationErrorReport
                ValidateAssets(block_.AllData, listOfBadCoordinate)
                ValidateIssuers(block_.AllData, listOfBadCoordinate)
                ValidateAmortisationSchedule(block_.AllData, listOfBadCoordinate)
                ValidateInnerCdoNotionals(block_.AllData, listOfBadCoordinate)
                ValidateInnerCdoProperties(block_.AllData, listOfBadCoordinate)

                ' not sure what you want here, but probably the top left corner of some block on the sheet
                report.SheetName = coords_.SheetName
                ' The report names the sheet and anchor cell, so the bad-cell positions can be
                ' read against that sheet.
                report.FirstCellName = coords_.FirstCellName

                ' bad cells is a list of cells with errors
                report.BadCells = New List(Of PCMTypes.XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, listOfBadCoordinate))
                Return report
            Else
                Return MyBase.Validate

            End If

        End Function

        ''' <summary>
        ''' Checks only the output columns, using the same collection-and-report pattern as
        ''' Validate. With no inner blocks it falls back to the base class Validate.
        ''' </summary>
        Public Overrides Function ValidateOutput() As pvUtilities.ValidationErrorReport
            If IsValidWrapper AndAlso block_.NumberInnerBlocks > 0 Then

                Dim listOfBadCoordinate As Collection = New Collection
                Dim report As New pvUtilities.ValidationErrorReport
                ValidateAssetOutputs(block_.AllData, listOfBadCoordinate)


                ' not sure what you want here, but probably the top left corner of some block on the sheet
                report.SheetName = coords_.SheetName
                report.FirstCellName = coords_.FirstCellName

                ' bad cells is a list of cells with errors
                report.BadCells = New List(Of PCMTypes.XlCoordinate)(pvUtilities.GetCoordsRelativeToCellA1(coords_.FirstCell, listOfBadCoordinate))
                Return report
            Else
                Return MyBase.Validate
            End If
        End Function

        ''' <summary>
        ''' Restores the values captured at the end of Initialise. This needs Initialise to have run
        ''' on a valid wrapper, because only then is originalData_ filled.
        ''' </summary>
        Public Overrides Sub Reset()
            If IsValidWrapper Then
                ' go back to data as read from XML
                Refresh(originalData_)

                ' write to the sheet
                Publish()

                ClearColours()
            End If
        End Sub

        ''' <summary>
        ''' Blanks every value in the block, writes the blank block to the sheet and removes the
        ''' colour cues, leaving the block's extent unchanged.
        ''' </summary>
        Public Overrides Sub Clear()
            If IsValidWrapper Then

                ' clear all the data
                block_.ClearAllData()

                ' set the sheet with the cleared data
                Publish()

                ClearColours()
            End If
        End Sub

        ''' <summary>
        ''' Removes fill colour from the asset entry area and the inner-properties area and unlocks
        ''' their cells, so the user can type into them while the rest of the sheet stays protected.
        ''' </summary>
        Public Overrides Sub ClearColours()
            If IsValidWrapper Then
                ' Clear all the colour cues - if you have put any there
                Dim fullEntryArea As Excel.Range = Nothing ' this might be everything you entered into
                Dim protArea As Excel.Range = Nothing
                Dim extraArea As Excel.Range = Nothing
                ' The sheet has to be unprotected before formats and Locked can change; protection
                ' is turned back on after the Try block.
                pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", False)
                Try
                    Dim thisCoord As VBAdaptor.PcmTypes.CoordinatePair = coords_.Item("CorpAssetName")
                    If thisCoord IsNot Nothing Then
                        Dim fullEntryAreaUpperLeft As VBAdaptor.PcmTypes.XlCoordinate = thisCoord.TopLeft
                        ' The entry area runs from the asset-name field's top-left cell to the
                        ' coordinate area's last cell. With the name at (5, 1) and the last cell
                        ' at (500, 40), it covers 496 rows by 40 columns.
                        fullEntryArea = topLeft_.Range.Offset(fullEntryAreaUpperLeft.Row, fullEntryAreaUpperLeft.Col)
                        fullEntryArea = fullEntryArea.Resize(coords_.LastCell.Row - fullEntryAreaUpperLeft.Row + 1, coords_.LastCell.Col - fullEntryAreaUpperLeft.Col + 1)
                    End If
                    Dim thisCoord2 As VBAdaptor.PcmTypes.CoordinatePair = coords_.Item("CorpInnerProperties")
                    If thisCoord2 IsNot Nothing Then
                        Dim extraAreaUpperLeft As VBAdaptor.PcmTypes.XlCoordinate = thisCoord2.TopLeft
                        Dim extraAreaBottomRight As VBAdaptor.PcmTypes.XlCoordinate = thisCoord2.BottomRight
                        extraArea = topLeft_.Range.Offset(extraAreaUpperLeft.Row, extraAreaUpperLeft.Col)
                        extraArea = extraArea.Resize(extraAreaBottomRight.Row - extraAreaUpperLeft.Row + 1, extraAreaBottomRight.Col - extraAreaUpperLeft.Col + 1)
                    End If
                    ' Both areas are treated as one range so that colour and lock changes are made
                    ' in a single pass.
                    Dim unionArea As Excel.Range = topLeft_.Workbook.Application.Union(fullEntryArea, extraArea)
                    unionArea.Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
                    unionArea.Locked = False
                Finally
                    ' The Range COM references are released in Finally, so they are freed even
                    ' when the formatting throws.
                    pvUtilities.ReleaseAnyComObject(fullEntryArea)
                    pvUtilities.ReleaseAnyComObject(protArea)
                    pvUtilities.ReleaseAnyComObject(extraArea)
                End Try
                pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", True)
            End If
        End Sub

        ''' <summary>
        ''' Delegates to the shared helper with this wrapper's coordinates, so hiding is limited to
        ''' the areas in coords_.
        ''' </summary>
        Public Overrides Sub HideRegion(ByVal _region As Locations.HidableRegions, ByVal _hide As Boolean, ByVal _bycols As Boolean)
            ' Only want the asset input stuff in this block to be hidden
            HideRegionHelper(_region, _hide, _bycols, coords_)
        End Sub

        ''' <summary>
        ''' Gives each data-entry area its extent for a given number of assets. The four CDO and
        ''' inner-property areas keep their fixed size. Every other area keeps its top-left cell and
        ''' right column, and its bottom row becomes top row + NumRows: an area at (5, 2) to (?, 4)
        ''' with 10 assets becomes (5, 2) to (15, 4). Callers that pass 0 get single-row areas and
        ''' then use only their top or bottom row.
        ''' </summary>
        Protected Overrides Function InnerBlocksPresentHelper(ByVal coords_ As VBAdaptor.DataModel.Locations.LocationsBase, ByVal NumRows As Integer) As System.Collections.Generic.Dictionary(Of String, PCMTypes.CoordinatePair)
            Dim value As New Dictionary(Of String, PCMTypes.CoordinatePair)
            For Each portField As KeyValuePair(Of String, PCMTypes.CoordinatePair) In coords_.DataEntryAreas
                If portField.Value.TopLeft IsNot Nothing And portField.Value.TopLeft IsNot Nothing Then
                    ' These areas describe the portfolio-wide inner CDO table, not per-asset rows,
                    ' so they do not grow with the asset count.
                    If portField.Key = "CorpInnerProperties" Or portField.Key = "CDOTerm" Or portField.Key = "CDOattachpoint" Or portField.Key = "CDOdetachpoint" Then
                        value.Item(portField.Key) = New PCMTypes.CoordinatePair(portField.Value.TopLeft, portField.Value.BottomRight)
                    Else
                        ' gotta fix up so different entry areas have the right asset numbers hanging off them
                        With portField.Value
                            value.Item(portField.Key) = New PCMTypes.CoordinatePair(.TopLeft, New PCMTypes.XlCoordinate(.TopLeft.Row + NumRows, .BottomRight.Col))
                        End With
                    End If
                End If

            Next
            Return value
        End Function

        ''' <summary>
        ''' Attaches list validation to each drop-down column, sized to the current asset count.
        ''' Source lists are written on the sheet starting five columns past the coordinate area's
        ''' last column, one list per row, in this order: country, industry, yes/no, seniority,
        ''' Fitch ratings, Moody's ratings, rating status, basis rate. Some columns only point at a
        ''' list created earlier, so the blocks must keep their order.
        ''' </summary>
        Private Sub ValidateDropDownMenus()
            Dim thisIndex As Integer
            Dim thisData As PCMTypes.CoordinatePair

            Dim listofValues As List(Of String) = globalData.ValidationData.Instance.GetCorpIndustryList
            Dim listofValues2 As List(Of String) = globalData.ValidationData.Instance.GetCorpSeniorityList
            Dim listofValues3 As List(Of String) = globalData.ValidationData.Instance.GetCountryList
            Dim listofValues4 As List(Of String) = globalData.ValidationData.Instance.GetFitchRatingsList
            Dim listofValues5 As List(Of String) = globalData.ValidationData.Instance.GetRatingStatusList
            Dim listofValues6 As List(Of String) = globalData.ValidationData.Instance.GetMoodysRatingsList
            Dim listofValues7 As List(Of String) = globalData.ValidationData.Instance.GetYesList
            Dim listofValues8 As List(Of String) = globalData.ValidationData.Instance.GetSAbasisRateList
            ' list of all inner blocks
            Dim allpresentBlockList As Dictionary(Of String, PCMTypes.CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)

            ' just going to use the ratings block for now
            Dim lastBlockCoord As New PCMTypes.CoordinatePair(Nothing, Nothing)

            ' The asset count sets how many rows each validated column covers, starting at the
            ' field's top-left cell.
            Dim numAssets As Integer = NumberAssets()

            Dim topRowValidation As Integer = 0
            ' Placing the lists five columns past the data keeps them clear of the entry area.
            ' Each list occupies the row given by thisIndex.
            Dim firstColValidation As Integer = coords_.LastCell.Col + 5 ' so existing data and previous dropdown menu items are not overwritten

            ' unprotect the sheet while the validation lists are set
            pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", False)

            ' Loop through Input tab
            If allpresentBlockList.TryGetValue("CorpCountry", lastBlockCoord) Then  ' might get an error here if no blocks at all
                ' Row 0 of the list area holds the country list.
                thisIndex = 0

                ' set data
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                ' The range covers one column and numAssets rows starting at the field's first
                ' asset cell.
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range
                Dim validationRange As Excel.Range = topLeft_.Range.Offset(topRowValidation + thisIndex, firstColValidation)
                ' Writes the values across one row from the start column to start column + count
                ' and registers them under the given name. That name is then the list source for
                ' the data range.
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, CountryValidationListName, False, _
                                                                validationRange, _
                                                                topLeft_.Workbook, topLeft_.Worksheet, _
                                                                listofValues3, _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation + listofValues3.Count), True)
            End If

            If allpresentBlockList.TryGetValue("CorpIndustry", lastBlockCoord) Then
                thisIndex = 1

                ' set data
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range
                Dim validationRange As Excel.Range = topLeft_.Range.Offset(topRowValidation + thisIndex, firstColValidation)
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, IndustryValidationListName, False, _
                                                                validationRange, _
                                                                topLeft_.Workbook, topLeft_.Worksheet, _
                                                                listofValues, _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation + listofValues.Count), True)

            End If
            ' The OCU selection column takes its choices from the yes list on row 2.
            If allpresentBlockList.TryGetValue("CorpOcuSelection", lastBlockCoord) Then
                ' One or All
                thisIndex = 2

                ' set data
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range
                Dim validationRange As Excel.Range = topLeft_.Range.Offset(topRowValidation + thisIndex, firstColValidation)
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, yesListName, False, _
                                                                validationRange, _
                                                                topLeft_.Workbook, topLeft_.Worksheet, _
                                                                listofValues7, _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation + listofValues7.Count), True)

            End If

            If allpresentBlockList.TryGetValue("CorpSeniority", lastBlockCoord) Then
                thisIndex = 3

                ' set data
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range
                Dim validationRange As Excel.Range = topLeft_.Range.Offset(topRowValidation + thisIndex, firstColValidation)
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, SeniorityListName, False, _
                                                                validationRange, _
                                                                topLeft_.Workbook, topLeft_.Worksheet, _
                                                                listofValues2, _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation + listofValues2.Count), True)

            End If

            If allpresentBlockList.TryGetValue("CorpFitchRating", lastBlockCoord) Then
                ' set data
                thisIndex = 4
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range
                Dim validationRange As Excel.Range = topLeft_.Range.Offset(topRowValidation + thisIndex, firstColValidation)
                ' Fitch ratings are stored upper case via CapitaliseAll, so the sheet values match
                ' what ReadFromXML writes for the final rating.
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, FitchRatingsListName, False, _
                                                                validationRange, _
                                                                topLeft_.Workbook, topLeft_.Worksheet, _
                                                                listofValues4.ConvertAll(Of String)(AddressOf pvUtilities.CapitaliseAll), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation + listofValues4.Count), True)

            End If

            ' The MIR column reuses the Fitch list through a formula. It works only because the
            ' Fitch block above has already registered that name, so it must stay after it.
            If allpresentBlockList.TryGetValue("CorpMIR", lastBlockCoord) Then
                ' set data
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range - no need to set it again, it references the one above which has already been set
                pvUtilities.ResetValidationList(dataRange, "=" & FitchRatingsListName, True, True)

            End If

            ' The second alternative rating also reuses the Fitch list through the same formula,
            ' so it shares that list's order dependency.
            If allpresentBlockList.TryGetValue("CorpAlternativeRating2", lastBlockCoord) Then

                ' set data
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range - no need to set it again, it references the one above which has already been set
                pvUtilities.ResetValidationList(dataRange, "=" & FitchRatingsListName, True, True)

            End If

            ' Moody's ratings use Capitalise and not CapitaliseAll, so their case differs from the
            ' Fitch list.
            If allpresentBlockList.TryGetValue("CorpAlternativeRating1", lastBlockCoord) Then
                ' set data
                thisIndex = 5
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range
                Dim validationRange As Excel.Range = topLeft_.Range.Offset(topRowValidation + thisIndex, firstColValidation)
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, MoodysRatingsListName, False, _
                                                                validationRange, _
                                                                topLeft_.Workbook, topLeft_.Worksheet, _
                                                                listofValues6.ConvertAll(Of String)(AddressOf pvUtilities.Capitalise), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation + listofValues6.Count), True)

            End If

            ' The rating-status list on row 6 is the one that both alternative-status columns
            ' below refer to by name.
            If allpresentBlockList.TryGetValue("CorpFitchRatingStatus", lastBlockCoord) Then
                ' set data
                thisIndex = 6
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range
                Dim validationRange As Excel.Range = topLeft_.Range.Offset(topRowValidation + thisIndex, firstColValidation)
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, RatingStatusListName, False, _
                                                                validationRange, _
                                                                topLeft_.Workbook, topLeft_.Worksheet, _
                                                                listofValues5.ConvertAll(Of String)(AddressOf pvUtilities.CapitaliseAll), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation + listofValues5.Count), True)

            End If

            ' The literal name here matches RatingStatusListName, and it resolves only because the
            ' status list was registered just above.
            If allpresentBlockList.TryGetValue("CorpAlternativeRatingStatus1", lastBlockCoord) Then

                ' set data
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range
                pvUtilities.ResetValidationList(dataRange, "=CorpRatingStatusList", True, True)

            End If

            If allpresentBlockList.TryGetValue("CorpAlternativeRatingStatus2", lastBlockCoord) Then

                ' set data
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                pvUtilities.ResetValidationList(dataRange, "=CorpRatingStatusList", True, True)
            End If

            ' The basis-rate list is registered under a literal name, not a class constant, on row
            ' 7 of the list area.
            If allpresentBlockList.TryGetValue("CORPIRBasis", lastBlockCoord) Then
                ' set data
                thisIndex = 7
                thisData = lastBlockCoord
                Dim coord1 As PCMTypes.XlCoordinate = thisData.TopLeft
                Dim dataRange As Excel.Range = topLeft_.Range.Offset(coord1.Row, coord1.Col).Resize(numAssets, 1)

                ' set validation range
                Dim validationRange As Excel.Range = topLeft_.Range.Offset(topRowValidation + thisIndex, firstColValidation)
                pvUtilities.ResetValidationListWithRangeFormula(dataRange, "basisrateList", False, _
                                                                validationRange, _
                                                                topLeft_.Workbook, topLeft_.Worksheet, _
                                                                listofValues8.ConvertAll(Of String)(AddressOf pvUtilities.CapitaliseAll), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation), _
                                                                New PCMTypes.XlCoordinate(topRowValidation + thisIndex, firstColValidation + listofValues8.Count), True)
            End If

            ' reset the protection on the sheet
            pvUtilities.ProtectSheet(topLeft_.Worksheet, "<sheet-password>", True)
        End Sub

        ''' <summary>
        ''' Checks that every asset sharing an issuer ID also shares the industry and country of the
        ''' first asset with that ID. Cells that differ are reported through the string comparison
        ''' helper, and the ID cell is added too, so the offending issuer is easy to spot.
        ''' </summary>
        Private Sub ValidateIssuers(ByRef _data As Object(,), ByRef _badCoords As Collection)
            ' With 0 rows each area's bottom row equals its top row, so bottom row + ast addresses
            ' asset ast directly in _data.
            Dim allpresentBlockList As Dictionary(Of String, PCMTypes.CoordinatePair) = InnerBlocksPresentHelper(coords_, 0)

            Dim dataBlock As PCMTypes.CoordinatePair = Nothing
            Dim coordIDNumber As PCMTypes.XlCoordinate = Nothing
            Dim coordIndustry As PCMTypes.XlCoordinate = Nothing
            Dim coordCountry As PCMTypes.XlCoordinate = Nothing

            Dim issuer_IDNumber As String = Nothing
            Dim issuer_Industry As String = Nothing
            Dim issuer_Country As String = Nothing

            'this dictionary has the issuerID for the key and issuerIndustry & issuerCountry for the value
            Dim issuerDict As New Dictionary(Of String, Tuple(Of String, String))
            ' The table holds the first industry and country seen for each ID. Later rows are
            ' compared against those values and never replace them. For a duplicate, both
            ' comparisons run because Or does not short-circuit, so each field is checked even
            ' when the first already differs.
            Dim issuerDictTuple As Tuple(Of String, String) = Nothing

            ' The row count comes from NumberAssets() rather than from _data, so it follows the
            ' block's current asset count.
            Dim numAssets As Long = NumberAssets()
            For ast As Integer = 0 To numAssets - 1

                'Get issuerID
                If allpresentBlockList.TryGetValue("CorpIssuerId", dataBlock) Then
                    With dataBlock.BottomRight
                        coordIDNumber = New PCMTypes.XlCoordinate(.Row + ast, .Col)
                        ' The cell value is converted to String, so an empty cell gives Nothing
                        ' and that row is not compared at all.
                        issuer_IDNumber = _data(.Row + ast, .Col)
                    End With
                End If

                'Get issuerIndustry
                If allpresentBlockList.TryGetValue("CorpIndustry", dataBlock) Then
                    With dataBlock.BottomRight
                        coordIndustry = New PCMTypes.XlCoordinate(.Row + ast, .Col)
                        issuer_Industry = _data(.Row + ast, .Col)

                    End With
                End If
                'Get issuer's Country
                If allpresentBlockList.TryGetValue("CorpCountry", dataBlock) Then
                    With dataBlock.BottomRight
                        coordCountry = New PCMTypes.XlCoordinate(.Row + ast, .Col)
                        issuer_Country = _data(.Row + ast, .Col)
                    End With
                End If

                'Check whether the Key (here ID) is in the Dictionary Or not.
                If issuer_IDNumber Is Nothing Then
                    'Rows without an issuer ID carry no issuer, so there is nothing to compare
                ElseIf issuerDict.TryGetValue(issuer_IDNumber, issuerDictTuple) Then
                    'Item already exist in the dictionary
                    'Hence, we need to check whether the industry & country have the same values as previously
                    If pvUtilities.BadPortfolioStringValueInput(issuer_Industry, coordIndustry, issuerDictTuple.Item1, False, _badCoords, "") Or pvUtilities.BadPortfolioStringValueInput(issuer_Country, coordCountry, issuerDictTuple.Item2, False, _badCoords, "") Then
                        'We put all three fields as being bad since the key is taken as being the issuerID. Hence, so the user can see at a glance which issuerID fields has a problem
                        _badCoords.Add(coordIDNumber)
                    End If
                Else
                    'If item not in the dictionary, add it to the dictionary 
                    'Will save the issuer's industry & country with the IssuerID, so that we're able to check if we find the same issuerID for another asset later in the portfolio
                    issuerDict.Add(issuer_IDNumber, New Tuple(Of String, String)(issuer_Industry, issuer_Country))
                End If


            Next

        End Sub

        Private Sub ValidateAmortisationSchedule(ByRef _data As Object(,), ByRef _badCoords As Collection)

        End Sub

    End Class

End Module
End Namespace
