' Provides one shared ValidationData object that holds the fixed lists and lookup maps used to
' check worksheet input and build drop-downs: ratings, yes/no choices, deal modes, countries,
' industries, seniorities, SME loan terms and regions. Instance creates it on first use, the
' private constructor fills every table, and Destruct only clears the created flag so that the
' next Instance call rebuilds everything. Getters return the stored list and dictionary objects
' themselves, not copies, so whatever a caller adds or removes changes the shared table. Some
' tables are filled later: the SME maps and asset IDs through setters, the residential location
' list and named-range index on first read, and the error reports through Add methods.
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.pvUtilities
Imports VBAdaptor.ExcelData

Partial Public Module globalData

    ''' <summary>
    ''' Signature for progress callbacks. The caller passes a whole-number percentage and gets a
    ''' Boolean back from the handler.
    ''' </summary>
    Public Delegate Function ProgressReportingCallBack(_pct As Integer) As Boolean

    Public Class excelErrors
        Public Const CursorInCell As Integer = -2146827284
        Public Const badRangeRef As String = "Unknown excel cell reference"
    End Class

    Partial Public Class ValidationData
        ''' <summary>
        ''' SME mapping tables. Each starts empty, and its SetUMap method swaps in the caller's own
        ''' dictionary object rather than copying the entries.
        ''' </summary>
        Private smeMapIndustry_,
            smeMapCountry_, smeMapAmoMethod_, smeMapPayFrequ_, smeMapCltType_, smeMapCltLoc_, smeMapBankIR_, smeMapLoanIntBas As Dictionary(Of String, String)

        ''' <summary>
        ''' Builds a new object whenever created_ is False, which is at first use and after
        ''' Destruct. Every list, map, cache and error report set on an older object is then left
        ''' behind.
        ''' </summary>
        Public Shared Function Instance() As ValidationData

            If Not created_ Then
                instance_ = New ValidationData()
                created_ = True
            End If

            Return instance_

        End Function

        ''' <summary>
        ''' Fills every list and map. Lists hold lower-case entries where the validators compare
        ''' lower-cased cells against them and the drop-down writers capitalise them; the country,
        ''' industry, sub-sector and collateral type lists keep their display case (the validators
        ''' lower-case them). The one-year PDs are placeholders, not criteria figures.
        ''' </summary>
        Private Sub New()
            ' Ordered from best to worst. Positions in this list drive both the one-year PD map
            ' and the scenario row index below.
            fitchratingList_ = New List(Of String)({"aaa", "aa+", "aa", "aa-", "a+", "a", "a-", "bbb+", "bbb", "bbb-", _
                                                    "bb+", "bb", "bb-", "b+", "b", "b-", "ccc", "cc", "c"})
            moodyratingList_ = New List(Of String)({"aaa", "aa1", "aa2", "aa3", "a1", "a2", "a3", "baa1", "baa2", "baa3", _
                                                    "ba1", "ba2", "ba3", "b1", "b2", "b3", "caa1", "caa2", "caa3", "ca", "c"})
            ' Both lists are copies, so changing either one leaves the Fitch list untouched.
            ocuRatingStressList_ = New List(Of String)(fitchratingList_)
            zeroRRRatingList_ = New List(Of String)(fitchratingList_)
            ' rating status: veRatingStatus, its "blank" member being the empty cell
            ratingstatusList_ = New List(Of String)
            ' GetNames returns the member names sorted by their underlying values, so the list
            ' follows the enum's value order.
            For Each s As String In [Enum].GetNames(GetType(veRatingStatus))
                ratingstatusList_.Add(If(s = veRatingStatus.blank.ToString, "", s.ToLower))
            Next
            mapRatingsToOneYearPds_ = New Dictionary(Of String, Double)
            ' Matched by position with the 19 Fitch ratings, so "bbb" at index 8 maps to 0.0022. A
            ' shorter array would throw an index error here and stop construction.
            Dim pds() As Double = {0.0001, 0.0002, 0.0003, 0.0004, 0.0006, 0.0008, 0.001, 0.0015, 0.0022, 0.0035, _
                                   0.006, 0.009, 0.014, 0.02, 0.028, 0.04, 0.12, 0.25, 0.5}
            For i As Integer = 0 To fitchratingList_.Count - 1
                mapRatingsToOneYearPds_.Add(fitchratingList_(i), pds(i))
            Next
            ' rows of the rating scenario table: AAA to CCC, then the mean (CashflowModelInputs keeps
            ' "b", "b-", "ccc" and "mean", the last four, at the base case)
            mapRatingToIndex_ = New Dictionary(Of String, Integer)
            ' IndexOf("ccc") is 16, so "aaa" to "ccc" get rows 0 to 16, and "cc" and "c" get no
            ' row.
            For i As Integer = 0 To fitchratingList_.IndexOf("ccc")
                mapRatingToIndex_.Add(fitchratingList_(i), i)
            Next
            ' Count is read before the Add, so "mean" gets row 17, one past "ccc", giving 18 rows
            ' in all.
            mapRatingToIndex_.Add("mean", mapRatingToIndex_.Count)

            yesList_ = New List(Of String)({"yes"})
            yesnoList_ = New List(Of String)({"yes", "no"})
            ' The blank entry lets an empty cell pass, which yesnoList_ does not allow.
            yesnoblankList_ = New List(Of String)({"yes", "no", ""})
            capList_ = New List(Of String)(yesnoList_)
            ocuSelectionBasisList_ = New List(Of String)({"one", "all"})
            dealModeList_ = New List(Of String)
            mapOldDealModeToNewDealMode_ = New Dictionary(Of String, String)
            ' Keys are lower-cased names and values keep the enum's own spelling. This lets a
            ' lower-cased cell value be turned back into the exact enum name.
            For Each s As String In [Enum].GetNames(GetType(DealModes))
                dealModeList_.Add(s.ToLower)
                mapOldDealModeToNewDealMode_.Add(s.ToLower, s)
            Next

            countryList_ = New List(Of String)({"Australia", "Austria", "Belgium", "Brazil", "Canada", "China", "Denmark", "Finland", _
                                                "France", "Germany", "Greece", "Ireland", "Italy", "Japan", "Luxembourg", "Mexico", _
                                                "Netherlands", "Norway", "Portugal", "Spain", "Sweden", "Switzerland", _
                                                "United Kingdom", "United States"})
            countryListSME_ = New List(Of String)({"Belgium", "France", "Germany", "Greece", "Ireland", "Italy", "Netherlands", _
                                                   "Portugal", "Spain", "United Kingdom"})
            ' Starts empty, and nothing in this constructor fills it.
            groupOneCountryList_ = New List(Of String)
            corpIndustryList_ = New List(Of String)({"Aerospace & Defence", "Automobiles", "Banking & Finance", "Broadcasting & Media", _
                                                     "Building & Materials", "Business Services", "Chemicals", "Computers & Electronics", _
                                                     "Consumer Products", "Energy", "Food & Beverage", "Healthcare", "Industrials", _
                                                     "Insurance", "Leisure & Entertainment", "Metals & Mining", "Real Estate", "Retail", _
                                                     "Telecommunications", "Transportation", "Utilities"})
            pfIndustryList_ = New List(Of String)({"Power", "Transport", "Social Infrastructure", "Water", "Telecommunications", "Oil & Gas"})
            smeNACECodeList_ = New List(Of String)
            ' Asc and Chr step through the letters A to U, giving 21 one-letter codes.
            For c As Integer = Asc("A") To Asc("U")
                smeNACECodeList_.Add(Chr(c))
            Next

            corpSeniorityList_ = New List(Of String)({"senior secured", "senior unsecured", "subordinated"})
            reitSeniorityList_ = New List(Of String)(corpSeniorityList_)
            absSeniorityList_ = New List(Of String)({"senior", "mezzanine", "junior"})
            pfSeniorityList_ = New List(Of String)({"senior", "subordinated"})
            absSubSectorList_ = New List(Of String)({"RMBS", "CMBS", "Auto ABS", "Credit Card ABS", "Consumer ABS", "Student Loan ABS", _
                                                     "Leasing ABS", "SME CLO", "CDO", "REIT"})
            absVintageList = New List(Of String)
            ' Runs from 1990 up to and including the year at construction. A later year appears
            ' only after the object is rebuilt.
            For y As Integer = 1990 To Today.Year
                absVintageList.Add(y.ToString)
            Next

            ' old names map to the current ones; a name that never changed maps to its display form
            mapOldCorpSeniorityToNewCategories_ = New Dictionary(Of String, String)
            ' Keys are the lower-case list entries. Corporate values come from CapitaliseSentance
            ' and ABS values from Capitalise, so the two maps may format their names differently.
            For Each s As String In corpSeniorityList_
                mapOldCorpSeniorityToNewCategories_.Add(s, pvUtilities.CapitaliseSentance(s))
            Next
            mapOldABSSeniorityToNewCategories_ = New Dictionary(Of String, String)
            For Each s As String In absSeniorityList_
                mapOldABSSeniorityToNewCategories_.Add(s, pvUtilities.Capitalise(s))
            Next
            mapOldCorpIndustryToNewIndustry_ = New Dictionary(Of String, String)
            For Each s As String In corpIndustryList_
                ' Lower-cased key and display-case value, so a lookup must lower-case the cell
                ' text first.
                mapOldCorpIndustryToNewIndustry_.Add(s.ToLower, s)
            Next
            ' Both start empty here, and SetPFIndustryList also clears them.
            mapOldCorpCountryIndustryToNewCountryIndustry_ = New Dictionary(Of String, String)
            mapOldCorpSectorToNewSector_ = New Dictionary(Of String, String)
            ' share of an SME loan covered by collateral, by seniority
            mapOldSMESeniorityToCollateralPct_ = New Dictionary(Of String, Double) From {{"senior secured", 1.0}, {"senior unsecured", 0.0}, {"subordinated", 0.0}}

            pfLocalRegions_ = New List(Of String)({"England", "Scotland", "Wales", "Northern Ireland", "Ontario", "Quebec", _
                                                   "New South Wales", "Victoria", "Bavaria", "Catalonia", "Madrid", "Lombardy"})
            ' Matched by position with the 12 regions, so "Catalonia" is stored under "catalonia"
            ' and maps to "Spain". The two arrays must keep the same length and order.
            Dim regionCountries() As String = {"United Kingdom", "United Kingdom", "United Kingdom", "United Kingdom", "Canada", "Canada", _
                                               "Australia", "Australia", "Germany", "Spain", "Spain", "Italy"}
            mapPfLocalRegionsToCountries_ = New Dictionary(Of String, String)
            For i As Integer = 0 To pfLocalRegions_.Count - 1
                ' Keys are lower-cased and values keep display case, so region lookups must
                ' lower-case their input.
                mapPfLocalRegionsToCountries_.Add(pfLocalRegions_(i).ToLower, regionCountries(i))
            Next

            basisRateList_ = New List(Of String)({"fixed", "floating"})
            defersList_ = New List(Of String)(yesnoList_)
            defersListY_ = New List(Of String)({"yes"})
            servDefList_ = New List(Of String)(yesnoList_)
            servDefListN_ = New List(Of String)({"no"})
            ' Payment order ranks 1 to 10, held as integers rather than text.
            paymentOrderList_ = New List(Of Integer)({1, 2, 3, 4, 5, 6, 7, 8, 9, 10})
            ' Starts empty, and nothing here adds entries.
            recDistList_ = New List(Of String)
            ' the third entry is the blank replacement, and "bullet" is what a missing method loads as
            smeLoanAmoMethod_ = New List(Of String)({"annuity", "linear", "bullet", "schedule"})
            smeLoanPayFreq_ = New List(Of String)({"monthly", "quarterly", "semi-annual", "annual"})
            smeCollateralType_ = New List(Of String)({"Residential Property", "Commercial Property", "Other"})

            ' Empty until SetAssetIDList supplies a list.
            assetIDList_ = New List(Of String)
            ' Left empty so that the first GetSMERMBSDDLocALL call loads it from XML.
            smeRMBSDDLocALL_ = New List(Of Tuple(Of String, String, String))
            resiGlobalLocation_ = ""
            resiGlobalPackageVersions_ = New Dictionary(Of String, String)
            smeMapIndustry_ = New Dictionary(Of String, String)
            smeMapCountry_ = New Dictionary(Of String, String)
            smeMapAmoMethod_ = New Dictionary(Of String, String)
            smeMapPayFrequ_ = New Dictionary(Of String, String)
            smeMapCltType_ = New Dictionary(Of String, String)
            smeMapCltLoc_ = New Dictionary(Of String, String)
            smeMapBankIR_ = New Dictionary(Of String, String)
            smeMapLoanIntBas = New Dictionary(Of String, String)

            ' One report list per asset class. Entries build up through the Add methods until the
            ' matching Clear method runs.
            corpParameterBadCoords_ = New List(Of pvUtilities.ValidationErrorReport)
            absParameterBadCoords_ = New List(Of pvUtilities.ValidationErrorReport)
            pfParameterBadCoords_ = New List(Of pvUtilities.ValidationErrorReport)
        End Sub

        ''' <summary>
        ''' Leaves the current object intact for anyone holding it. Only the next Instance call sees
        ''' the cleared flag and builds a replacement.
        ''' </summary>
        Public Sub Destruct()
            created_ = False
        End Sub

        Public Function GetSAbasisRateList() As List(Of String)
            Return basisRateList_
        End Function

        Public Function GetSaDefersList() As List(Of String)
            Return defersList_
        End Function

        Public Function GetSaDefersListY() As List(Of String)
            Return defersListY_
        End Function

        Public Function GetSaServDefList() As List(Of String)
            Return servDefList_
        End Function

        Public Function GetRecDistList() As List(Of String)
            Return recDistList_
        End Function

        Public Function GetSaServDefListN() As List(Of String)
            Return servDefListN_
        End Function
        Public Function GetPaymentOrderList() As List(Of Integer)
            Return paymentOrderList_
        End Function


        Public Function GetFitchRatingsList() As List(Of String)
            Return fitchratingList_
        End Function

        Public Function GetMoodysRatingsList() As List(Of String)
            Return moodyratingList_
        End Function

        Public Function GetRatingStatusList() As List(Of String)
            Return ratingstatusList_
        End Function

        Public Function GetABSSeniorityList() As List(Of String)
            Return absSeniorityList_
        End Function

        Public Function GetREITSeniorityList() As List(Of String)
            Return reitSeniorityList_
        End Function

        Public Function GetPFSeniorityList() As List(Of String)
            Return pfSeniorityList_
        End Function

        Public Function GetCorpSeniorityList() As List(Of String)
            Return corpSeniorityList_
        End Function

        Public Function GetCapList() As List(Of String)
            Return capList_
        End Function

        Public Function GetYesList() As List(Of String)
            Return yesList_
        End Function

        Public Function GetYesNoList() As List(Of String)
            Return yesnoList_
        End Function

        Public Function GetYesNoBlankList() As List(Of String)
            Return yesnoblankList_
        End Function

        Public Function GetABSVintageList() As List(Of String)
            Return absVintageList
        End Function

        Public Function GetABSSubSectorList() As List(Of String)
            Return absSubSectorList_
        End Function
        Public Function GetZeroRRRatingList() As List(Of String)
            Return zeroRRRatingList_
        End Function
        Public Function GetCountryListSME() As List(Of String)
            Return countryListSME_
        End Function

        Public Function GetCountryList() As List(Of String)
            Return countryList_
        End Function

        Public Function GetGroupOneCountryList() As List(Of String)
            Return groupOneCountryList_
        End Function
        Public Function GetCorpIndustryList() As List(Of String)
            Return corpIndustryList_
        End Function
        Public Function GetSMENACECode() As List(Of String)
            Return smeNACECodeList_
        End Function
        Public Function GetOCURatingList() As List(Of String)
            Return ocuRatingStressList_
        End Function
        Public Function GetOCUSelectionBasisList() As List(Of String)
            Return ocuSelectionBasisList_
        End Function


        Public Function getDealModeList() As List(Of String)
            Return dealModeList_
        End Function

        Public Function GetSMEAmoProfileList() As List(Of String)
            Return smeLoanAmoMethod_
        End Function

        Public Function GetSMEPayFreqList() As List(Of String)
            Return smeLoanPayFreq_
        End Function

        Public Function GetSMERMBSDDLocALL() As List(Of Tuple(Of String, String, String))
            ' Loads only while the cached list is empty. If the load returns an empty list, the
            ' next call tries again.
            If smeRMBSDDLocALL_.Count < 1 Then 'it should only have one entry if it was filled 
                smeRMBSDDLocALL_ = GetResiPostCodesFromXML()
            End If
            Return smeRMBSDDLocALL_
        End Function


        ''' <summary>
        ''' Replaces the cache with the caller's list. A non-empty list here means the XML load
        ''' never runs.
        ''' </summary>
        Public Sub setSMERMBSDDLocALL(l As List(Of Tuple(Of String, String, String)))
            smeRMBSDDLocALL_ = l
        End Sub

        Public Function GetResiGlobalLocation() As String
            Return resiGlobalLocation_
        End Function

        Public Function GetSMEHasResidentialCollateral() As Boolean
            Return smeHasResidentialCollateral_
        End Function

        Public Sub SetSMEHasResidentialCollateral(b As Boolean)
            smeHasResidentialCollateral_ = b
        End Sub

        Public Function GetMappingOldABSSenioritiesToNewCategories() As Dictionary(Of String, String)
            Return mapOldABSSeniorityToNewCategories_
        End Function

        Public Function GetMappingOldCorpIndustryToNewIndustry() As Dictionary(Of String, String)
            Return mapOldCorpIndustryToNewIndustry_
        End Function

        Public Function GetMappingOldCorpSectorToNewSector() As Dictionary(Of String, String)
            Return mapOldCorpSectorToNewSector_
        End Function

        Public Function GetMappingOldCorpCountryIndustryToNewCountryIndustry() As Dictionary(Of String, String)
            Return mapOldCorpCountryIndustryToNewCountryIndustry_
        End Function

        Public Function GetMappingOldCorpSenioritiesToNewCategories() As Dictionary(Of String, String)
            Return mapOldCorpSeniorityToNewCategories_
        End Function

        Public Function GetMappingOldSMESenioritiesToCollateralPct() As Dictionary(Of String, Double)
            Return mapOldSMESeniorityToCollateralPct_
        End Function

        Public Function GetMappingRatingsToOneYearPds() As Dictionary(Of String, Double)
            Return mapRatingsToOneYearPds_
        End Function

        Public Function GetPFLocalRegionList() As List(Of String)
            Return pfLocalRegions_
        End Function

        Public Function GetPFLocalRegionToCountryMap() As Dictionary(Of String, String)
            Return mapPfLocalRegionsToCountries_
        End Function

        ''' <summary>
        ''' Reads position 2 of the amortisation list, so reordering that list changes the
        ''' replacement value.
        ''' </summary>
        Public Function GetSMEAmoProfileBlankReplacement() As String
            Return smeLoanAmoMethod_(2)
        End Function

        ''' <summary>
        ''' Switches the industry tables to project finance. The corporate list object is emptied
        ''' before the field is repointed, so any list a caller got earlier from GetCorpIndustryList
        ''' is left empty. From then on GetCorpIndustryList returns the PF list object itself. The
        ''' old-to-new industry maps stay empty, so their lookups find nothing until the object is
        ''' rebuilt.
        ''' </summary>
        Public Sub SetPFIndustryList()

            mapOldCorpIndustryToNewIndustry_.Clear()
            mapOldCorpCountryIndustryToNewCountryIndustry_.Clear()
            corpIndustryList_.Clear()
            corpIndustryList_ = pfIndustryList_

        End Sub
        ''' <summary>
        ''' Stores the caller's list object, not a copy.
        ''' </summary>
        Public Sub SetAssetIDList(assetIDList As List(Of String))
            assetIDList_ = assetIDList
        End Sub
        Public Function GetAssetIDList() As List(Of String)
            Return assetIDList_
        End Function

        ''' <summary>
        ''' Each SetUMap method stores the dictionary it is given, so later changes the caller makes
        ''' to it are seen here.
        ''' </summary>
        Public Sub SetUMapIndustry(mapIn As Dictionary(Of String, String))
            smeMapIndustry_ = mapIn
        End Sub

        ''' <summary>
        ''' On the first call, indexes the workbook's named ranges by worksheet name and caches the
        ''' result. Later calls return that cache whatever workbook is passed, until the object is
        ''' rebuilt. Any name whose RefersToRange access raises a COMException is skipped.
        ''' </summary>
        Public Function GetNamedRangesALL(ByRef wkb As Microsoft.Office.Interop.Excel.Workbook) As Dictionary(Of String, List(Of String))
            If IsNothing(namedRangesALL_) Then

                namedRangesALL_ = New Dictionary(Of String, List(Of String))

                Dim lst As List(Of String) = Nothing
                Dim ws As String = ""
                Dim nr As String = ""
                For Each xlName As Microsoft.Office.Interop.Excel.Name In wkb.Names

                    Try
                        ' Both reads sit inside the Try, so a name Excel cannot resolve is skipped
                        ' by Continue For before anything is added.
                        ws = xlName.RefersToRange.Worksheet.Name
                        nr = xlName.Name
                    Catch ex As System.Runtime.InteropServices.COMException 'excel throws different Com Exceptions for different causes.  continue for all.
                        Continue For
                    End Try

                    ' TryGetValue hands back the existing list, which is extended in place. For
                    ' example, two names on one sheet end up as a single entry for that sheet
                    ' holding both names.
                    If namedRangesALL_.TryGetValue(ws, lst) Then
                        lst.Add(nr)
                    Else
                        namedRangesALL_.Add(ws, New List(Of String)({nr}))
                    End If
                Next
            End If

            Return namedRangesALL_
        End Function

        Public Function GetMapRatingToIndex() As Dictionary(Of String, Integer)
            Return mapRatingToIndex_
        End Function
        Public Function GetUMapIndustry() As Dictionary(Of String, String)
            Return smeMapIndustry_
        End Function

        Public Sub SetUMapCountry(mapIn As Dictionary(Of String, String))
            smeMapCountry_ = mapIn
        End Sub

        Function GetUMapCountry() As Dictionary(Of String, String)
            Return smeMapCountry_
        End Function

        Public Sub SetUMapAmoMethod(mapIn As Dictionary(Of String, String))
            smeMapAmoMethod_ = mapIn
        End Sub

        Function GetUMapAmoMethod() As Dictionary(Of String, String)
            Return smeMapAmoMethod_
        End Function

        Public Sub SetUMapPayFrequ(mapIn As Dictionary(Of String, String))
            smeMapPayFrequ_ = mapIn
        End Sub

        Public Sub SetUMapLoanIntBas(mapIn As Dictionary(Of String, String))
            smeMapLoanIntBas = mapIn 'vh-687
        End Sub

        Function GetUMapPayFrequ() As Dictionary(Of String, String)
            Return smeMapPayFrequ_
        End Function

        Public Sub SetUMapCltType(mapIn As Dictionary(Of String, String))
            smeMapCltType_ = mapIn
        End Sub

        Function GetUMapCltType() As Dictionary(Of String, String)
            Return smeMapCltType_
        End Function

        Sub SetResiGlobalLocation(s As String)
            resiGlobalLocation_ = s
        End Sub

        Function GetResiGlobalPackageVersions() As Dictionary(Of String, String)
            Return resiGlobalPackageVersions_
        End Function

        Sub SetResiGlobalPackageVersions(s As Dictionary(Of String, String))
            resiGlobalPackageVersions_ = s
        End Sub

        Public Sub SetUMapCltLoc(mapIn As Dictionary(Of String, String))
            smeMapCltLoc_ = mapIn
        End Sub

        Public Function GetUMapCltLoc() As Dictionary(Of String, String)
            Return smeMapCltLoc_
        End Function

        Public Sub SetUMapBankIR(mapIn As Dictionary(Of String, String))
            smeMapBankIR_ = mapIn
        End Sub

        Function GetUMapBankIR() As Dictionary(Of String, String)
            Return smeMapBankIR_
        End Function

        Function GetUMapLoanIntBas() As Dictionary(Of String, String) 'VH-687
            Return smeMapLoanIntBas
        End Function

        Public Function GetSMECollateralTypeList() As List(Of String)
            Return smeCollateralType_
        End Function

        Public Function GetMapDealMode() As Dictionary(Of String, String)
            Return mapOldDealModeToNewDealMode_
        End Function

        ''' <summary>
        ''' Each call appends, so a report added twice is kept twice.
        ''' </summary>
        Public Sub AddCorpParameterBadCoords(validationList As pvUtilities.ValidationErrorReport)
            corpParameterBadCoords_.Add(validationList)
        End Sub
        Public Sub AddAbsParameterBadCoords(validationList As pvUtilities.ValidationErrorReport)
            absParameterBadCoords_.Add(validationList)
        End Sub
        Public Sub AddPfParameterBadCoords(validationList As pvUtilities.ValidationErrorReport)
            pfParameterBadCoords_.Add(validationList)
        End Sub
        ''' <summary>
        ''' Empties the list in place, so a list obtained earlier from GetCorpParameterBadCoords
        ''' becomes empty too.
        ''' </summary>
        Public Sub ClearCorpParameterBadCoords()
            corpParameterBadCoords_.Clear()
        End Sub
        Public Sub ClearAbsParameterBadCoords()
            absParameterBadCoords_.Clear()
        End Sub
        Public Sub ClearPfParameterBadCoords()
            pfParameterBadCoords_.Clear()
        End Sub
        ''' <summary>
        ''' Returns the live list, so a caller sees reports added after the call.
        ''' </summary>
        Public Function GetCorpParameterBadCoords() As List(Of pvUtilities.ValidationErrorReport)
            Return corpParameterBadCoords_
        End Function
        Public Function GetAbsParameterBadCoords() As List(Of pvUtilities.ValidationErrorReport)
            Return absParameterBadCoords_
        End Function
        Public Function GetPfParameterBadCoords() As List(Of pvUtilities.ValidationErrorReport)
            Return pfParameterBadCoords_
        End Function
    End Class

End Module
