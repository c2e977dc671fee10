Partial Public Module globalData

#Region " Constants and Globals "

    ' flag to remove REITs from corporate issuer lists
    Public Const RemoveReits As Boolean = False

    ' Common Constants
    Public ReadOnly versionNumberString As String = GetVersionString()
    Public ReadOnly versionDateString As String = "December 2020"
    Public Const naStr As String = "n/a"


    ' common folder/path related strings
    Public Const resourcesFolder As String = "Resources"

    ''' <summary>
    ''' Read once, when the module is first used. A later change of working directory does not move
    ''' the paths built from it.
    ''' </summary>
    Public ReadOnly rootXlFolder As String = My.Computer.FileSystem.CurrentDirectory.ToString

    Public Const staticDataCSVFolder As String = "staticdata\CSV"
    Public Const staticDataXMLFolder As String = "staticdata\XML"

    Public Const xlFolder As String = "Excel"
    Public Const pvFolder As String = "GallemexPCM"

    Public ReadOnly staticDataFilename As String = "Data_4_0_30yr.xls"
    Public ReadOnly staticDataFilenameSME As String = "Data_4_0_30yrSME.xls"

    ' file name extensions
    Public Const xlsFile As String = ".xls"
    Public Const pcmFile As String = ".pcm"
    Public Const xmlFile As String = ".xml"
    Public Const pdfFile As String = ".pdf"
    Public Const csvFile As String = ".csv"

    ' cell utility strings "n/a and gallemex default colour"
    Public Const yes As String = " (Y) "
    Public Const no As String = " (N) "
    Public Const dot As String = "."

    ' identifiers for document menu bars
    Public Const WORKSHEET_MENU_BAR As String = "Worksheet Menu Bar"

    Public Const MENU_ITEM_TYPE As Integer = 1     ' MsoControlType.msoControlButton
    Public Const NEW_MENU As Integer = 18

    ' Help file names added to Gallemex PCM suite installer so they get into main Program Files folder
    Public ReadOnly helpPCMUserguide As String = "PCM User Guide.pdf"
    Public ReadOnly helpCorporateCriteria As String = "Global Rating Criteria for Corporate CDOs.pdf"
    Public ReadOnly helpStructuredFinanceCriteria As String = "Global Rating Criteria for Structured Finance CDOs.pdf"
    Public ReadOnly helpSMECorporateCriteria As String = "Rating Criteria for European Granular Corporate Balance Sheet Securitisations.pdf"
    Public ReadOnly helpPublicFinanceCDOCriteria As String = "Rating Criteria for Public Finance CVBs.pdf"

    ' pcm model types
    Public Const standardModelName As String = "Standard PCM"
    Public Const PFModelName As String = "Project Finance PCM"
    Public Const MuniModelName As String = "Municipal PCM"
    Public Const resiModelID_EMEA As String = "3625"
    Public Const resiModelID_UK As String = "3764"

    ' password for standard model pcm files
    Public Const passwd As String = "<password>"

    ' constants used by the large issuers' assets predefined name list
    Public Const NUM_WAM_BUCKETS As Integer = 10
    Public Const NUM_WAM_OUTPUT As Integer = 11
    Public Const NUM_LARGE_ISSUER_ASSETS_LIST_MAX As Integer = 990

    ' constants for determining tranche frequency, amortisation based on tranche type
    Public Const BankingAndFinance As String = "banking & finance"
    Public Const Sovereign As String = "sovereign"
    Public Const RECOVERY_DISTRIBUTION_POINTS As Integer = 10000
    ''' <summary>
    ''' Used both by InStr for the file tag and by Split for fields, so a change here changes how
    ''' every assumption file is parsed.
    ''' </summary>
    Public Const CSV_COL_BREAK As String = ","


#Region "Logging"

    ''' <summary>
    ''' The stamp is taken once, when the module is first used, so the whole run logs under one
    ''' name.
    ''' </summary>
    Public ReadOnly pvLogFile As String = String.Concat("log_", pvUtilities.GetDateTimeStamp)
    Public ReadOnly logOverrideEVar As String = "FPCM_GUI_LOGGING"

#End Region

    ' application name
    Public Const applicationName As String = "Gallemex PCM Suite"

    ' formating(string lengths) constants
    Public Const MAX_NUMBER_COLS As Integer = &HFF

    ' data constants
    Public Const DEFAULT_ARG_FLAG As Integer = -9999
    Public Const MAX_NUM_COUNTRIES_IN_HISTOGRAM As Integer = 40

    ' numeric constants
    Public Const EPSILON As Double = 0.0000001
    Public Const PERCENTS As Integer = 100
    ''' <summary>
    ''' One basis point is 1/10000, so 0.0125 * BASIS_POINTS = 125 bp. In the same way, 0.0125 *
    ''' PERCENTS = 1.25%.
    ''' </summary>
    Public Const BASIS_POINTS As Integer = 10000

    ' VBAdaptor specific constants
    Public Const BUTTONWIDTH As Integer = 30
    Public Const INVALID_CELL_COLOUR As Integer = 7
    Public Const WARNING_CELL_COLOUR As Integer = 35
    Public Const INVALID_CORR_TOTAL_COLOUR As Integer = 8

    ' Asset identifier constants
    ' (ITypeAll = "all";) when this id is appended to a history/fees/macros/expected ratings/ocu extract list you will get ALL

    ' I Types
    Public Const ITypeSovereign As String = "sov"
    Public Const ITypeBank As String = "bank"
    Public Const ITypeCorp As String = "corp"
    Public Const ITypeSME As String = "sme"
    Public Const ITypeABS As String = "abs"

    ' xml asset type
    Public Const PFXmlAssetType As String = "pf"
    Public Const CorporateXmlAssetType As String = "corporate"
    Public Const CorpSMEXmlAssetType As String = "corpsme"
    Public Const AbsXmlAssetType As String = "structured finance"

    ' const strings for tree outline
    Public Const plus As String = "[+] "
    Public Const minus As String = "[-] "

    ' xml-related strings
    Public Const staticDataXMLFileName As String = "StaticData.xml"
    Public Const staticDataPFXMLFileName As String = "StaticDataPF.xml"
    Public Const staticDataMUNIXMLFileName As String = "StaticDataMuni.xml"

    ' Csv-related strings
    Public Const staticDataFileName_PDs As String = "DEFAULT_PROBABILITIES_BASE.csv"
    Public Const staticDataFileName_CIs As String = "CORPORATE_CONFIDENCE_INTERVALS.csv"
    Public Const staticDataFileName_RRABSs As String = "ABS_RECOVERY_RATES.csv"

    Public Const staticDataFileName_SME_MVDS_CMCL As String = "SME_MVDS_CMCL_POST2010.csv"
    Public Const staticDataFileName_SME_MVDS_OTHER As String = "SME_MVDS_OTHER.csv"

    ' corp CDO data
    Public Const staticDataFileName_RRCorps As String = "CORPORATE_RECOVERY_RATES.csv"
    Public Const staticDataFileName_RRRating As String = "RATING_RECOVERY_RATES.csv"

    ' sme asset data
    Public Const staticDataFileName_NACE_CODE_CORP_INDUSTRY_MAP As String = "NACE_CODE_CORP_INDUSTRY_MAP.csv"
    Public Const staticDataFileName_CFM_INPUTS_DEFAULT_FRONT_TIMING_CORP As String = "CFM_INPUTS_DEFAULT_FRONT_TIMING_CORP.csv"
    Public Const staticDataFileName_CFM_INPUTS_DEFAULT_MID_TIMING_CORP As String = "CFM_INPUTS_DEFAULT_MID_TIMING_CORP.csv"
    Public Const staticDataFileName_CFM_INPUTS_DEFAULT_BACK_TIMING_CORP As String = "CFM_INPUTS_DEFAULT_BACK_TIMING_CORP.csv"
    Public Const staticDataFileName_CFM_INPUTS_RECOVERY_TIMING_CORP As String = "CFM_INPUTS_RECOVERY_TIMING_CORP.csv"

    ' date constants - note algo requires whole numbers of days
    Public Const DEFAULT_DATE_FLAG As Date = #1/1/1900#
    ''' <summary>
    ''' The default date flag, 1 January 1900, falls before MIN_DATE, so it cannot be mistaken for a
    ''' date inside the MIN_DATE to MAX_DATE range.
    ''' </summary>
    Public Const MIN_DATE As Date = #1/1/1974#
    Public Const MAX_DATE As Date = #1/1/2090#
    Public Const DAYS_IN_MONTH As Integer = 30
    Public Const DAYS_IN_YEAR As Double = 365.25
    Public Const MONTHS_PER_YEARS As Integer = 12

    ' input parameters constants
    Public Const MAX_SIMULATION_YEARS As Integer = 30
    ''' <summary>
    ''' 30 years at 12 months a year gives 360 months. It is a constant, so it follows
    ''' MAX_SIMULATION_YEARS at compile time.
    ''' </summary>
    Public Const MAX_SIMULATION_MONTHS As Integer = MAX_SIMULATION_YEARS * MONTHS_PER_YEARS
    ' preset rrasprofiles
    Public Const SIMULATION_YEARS As Integer = 30
    Public Const SIMULATION_MONTHS As Integer = SIMULATION_YEARS * MONTHS_PER_YEARS
    ''' <summary>
    ''' "/" is floating-point division and CShort rounds, so 30 / 3 = 10 years, which is 120 months.
    ''' A year count not divisible by 3 would be rounded: 32 / 3 = 10.67 becomes 11.
    ''' </summary>
    Public Const LIMITED_SIMULATION_YEARS As Integer = CShort(SIMULATION_YEARS / 3)
    Public Const LIMITED_SIMULATION_MONTHS As Integer = LIMITED_SIMULATION_YEARS * MONTHS_PER_YEARS
    Public Const NUM_SPREAD_CORRELATIONS As Integer = 16
    Public Const NUM_RATING_CATAGORIES As Integer = 22

    ' max number of cdos
    Public Const NUM_CDO_MAX As Integer = 50

    ' max number of assets
    ' ABS, Corporate Assets and Counterparty risk tranches scale linearly in memory
    ' and can therefore be increased if needed
    Public Const NUM_ASSETS_MAX_ABS As Integer = 10000
    Public Const NUM_ASSETS_MAX_CORP As Integer = 10000
    ' PF Assets currently scale non-linearly in memory and a 20000 ceiling has 
    ' been found to be optimal for normal PC desktop with 2-4GB of RAM
    Public Const NUM_ASSETS_MAX_PF As Integer = 20000
    Public Const NUM_ASSETS_MAX_SME As Integer = 50000


    ' other monte carlo variables
    Public Const NUM_DEFAULT_CORRELATION_OUTPUTS As Integer = 30
    Public Const DEFAULT_NUM_SCEN As Integer = 1000000
    Public Const NUM_AMORTISATION_SCHEDULES As Integer = 30
    Public Const NUM_VE_AMORTISATION_SCHEDULES As Integer = 10
    Public Const NUM_RR_SCENARIOS As Integer = 18
    Public Const NUM_RRASPEC_LEVELS As Integer = 18
    Public Const NUM_OUTPUT_LEVELS As Integer = 18
    Public Const NUM_DISTRIBUTION_POINTS As Integer = 15000
    Public Const NUM_AAA_LOSS_POINTS As Integer = 2000
    Public Const DEFAULT_MIG_FREQ As Integer = 4
    Public Const DEFAULT_NUM_OCU_ISSUERS As Integer = 5
    Public Const DEFAULT_OCU As Double = 0.5
    ' switched back to 75%
    Public Const DEFAULT_RR_HAIRCUT As Double = 0.75

#End Region

#Region "Generic Delegates"

    ''' <summary>
    ''' Always returns True, whatever pct is, after writing the value to the console.
    ''' </summary>
    Public Function TestCallBackMethodDelegate(ByVal pct As Integer) As Boolean
        Console.WriteLine("Callback Invoked! pct done : " & pct.ToString())
        Return True
    End Function

#End Region

#Region " Common GlobalData Helper Functions "

    Public Function GetVersionString() As String

        Dim outputString As String = ""

        With My.Application
            Dim versiontmp As Version = My.Application.Info.Version
            outputString = _
            versiontmp.Major.ToString & "." & _
            versiontmp.Minor.ToString & "." & _
            versiontmp.Build.ToString
        End With

        Return outputString

    End Function

#End Region

#Region "Assumptions Object"

    ' Inside model assumptions object. Each invariant data object is unique to the model. This
    ' object allows results to be reproduced later by caching assumption data from the use of
    ' models. One assumption object is associated with one model. Models may share.

    Public Class AssumptionsData

        Private Shared instance_ As AssumptionsData
        Private Shared created_ As Boolean

        ' Directories and paths
        Private csvDir_ As String
        Private dllPath_ As String

        ' Assumation Data
        Private namedVectors_ As Dictionary(Of String, Dictionary(Of String, List(Of Decimal)))
        Private longIndVectors_ As Dictionary(Of String, Dictionary(Of Long, List(Of Decimal)))
        Private twoDimArrays_ As Dictionary(Of String, Decimal(,))

#Region "Events"

        Public Event PassMessage(ByVal _message As String, ByVal _buttons As MessageBoxButtons)

#End Region

#Region "Constructor/Destructor/Accessor"

        Private Sub New()
            created_ = False
            dllPath_ = rootXlFolder

            ' The CSV folder is taken one level above the working directory, then staticdata\CSV.
            ' Running from another directory changes where every assumption file is looked for.
            csvDir_ = pvUtilities.CombinePaths(dllPath_, "..", staticDataCSVFolder)

            namedVectors_ = New Dictionary(Of String, Dictionary(Of String, List(Of Decimal)))
            twoDimArrays_ = New Dictionary(Of String, Decimal(,))
            longIndVectors_ = New Dictionary(Of String, Dictionary(Of Long, List(Of Decimal)))
        End Sub

        ''' <summary>
        ''' There is one shared object per run until Destruct. Its caches fill on first request and
        ''' are never refreshed while it lives.
        ''' </summary>
        Public Shared Function Instance() As AssumptionsData
            If Not created_ Then
                instance_ = New AssumptionsData()
                created_ = True
            End If
            Return instance_
        End Function

        ''' <summary>
        ''' This only clears the flag. The next Instance call builds a new object with empty caches,
        ''' so files are read again. References already handed out keep the old object and its data.
        ''' </summary>
        Public Sub Destruct()
            created_ = False
        End Sub

        ' Code access points into assumptions csv data

        Public Function GetDictStrListDec(ByVal name As String) As Dictionary(Of String, List(Of Decimal))

            ' Keys are the file name without extension, in upper case, so
            ' "corporate_recovery_rates.csv" and "CORPORATE_RECOVERY_RATES" share one cache entry
            ' and both read CORPORATE_RECOVERY_RATES.csv.
            name = System.IO.Path.GetFileNameWithoutExtension(name).ToUpper

            If namedVectors_.ContainsKey(name) Then
                Return namedVectors_(name)
            Else
                ReadCSV(pvUtilities.CombinePaths(csvDir_, name & csvFile))
                ' Most common reason, user has not set environment variables so
                ' App does not know where to look.

                Return namedVectors_(name)
            End If

        End Function

        Public Function GetDictDecListDec(ByVal name As String) As Dictionary(Of Long, List(Of Decimal))

            name = System.IO.Path.GetFileNameWithoutExtension(name).ToUpper

            If longIndVectors_.ContainsKey(name) Then
                Return longIndVectors_(name)
            Else
                ReadCSV(pvUtilities.CombinePaths(csvDir_, name & csvFile))
                Return longIndVectors_(name)
            End If

        End Function

        Public Function Get2dArray(ByVal name As String) As Decimal(,)

            name = System.IO.Path.GetFileNameWithoutExtension(name).ToUpper

            If twoDimArrays_.ContainsKey(name) Then
                Return twoDimArrays_(name)
            Else
                ReadCSV(pvUtilities.CombinePaths(csvDir_, name & csvFile))
                Return twoDimArrays_(name)
            End If

        End Function

#End Region

#Region "CSV File Reading/Processing"


        ' drip and feeds, common 
        Private Function ReadCSV(ByVal pathAndFileName As String) As Boolean

            ' A missing file loads nothing and raises no error here, so the Get function that
            ' called this fails on its own dictionary lookup straight after.
            If Not IO.File.Exists(pathAndFileName) Then

            Else

                Dim tmpstream As IO.StreamReader
                Dim metadata As String

                tmpstream = IO.File.OpenText(pathAndFileName)
                ' The first line must hold the type tag followed by a comma. InStr is 1-based, so
                ' its result minus 1 is the tag length: "@DOUBLE_2D_ARRAY,x" gives 17 - 1 = 16
                ' characters, the whole tag.
                metadata = tmpstream.ReadLine()
                tmpstream.Close()

                ' get file type

                metadata = metadata.Substring(0, CInt(InStr(metadata, CSV_COL_BREAK)) - 1)

                ' The tag in the file, not the Get function called, decides which cache is filled.
                ' Asking for a file through the wrong Get function loads it into another cache,
                ' and the lookup that follows fails.
                If metadata = "@NAME_VEC_DOUBLE_PAIRS" Then

                    LoadDictStrVecDbl(pathAndFileName)

                ElseIf metadata = "@DOUBLE_2D_ARRAY" Then

                    Load2D_Array(pathAndFileName)

                ElseIf metadata = "@INT_VEC_DOUBLE_PAIRS" Then

                    LoadDictLongVecDbl(pathAndFileName)

                Else

                    ' cant throw from here most likely called outside try catch

                End If

            End If

        End Function

        Private Sub Load2D_Array(ByVal pathAndFileName As String)

            Dim reg As String
            Dim fName As String
            fName = IO.Path.GetFileNameWithoutExtension(pathAndFileName).ToUpper

            Dim tmpVec As List(Of Decimal())
            tmpVec = New List(Of Decimal())

            Dim tmpVec2 As List(Of Decimal)
            Dim tmpstream As IO.StreamReader
            tmpstream = IO.File.OpenText(pathAndFileName)
            Using tmpstream

            reg = ""

            ' This reads the file again from the top, so the "@" tag line comes round again and
            ' ProcessLine drops it rather than parsing it as numbers.
            While Not tmpstream.EndOfStream
                If ProcessLine(tmpstream, reg) Then
                    tmpVec2 = ReadLineOfDecimals(reg, CSV_COL_BREAK, True)
                    tmpVec.Add(tmpVec2.ToArray)
                End If

            End While
            End Using

            ' Add, not assignment: a name that is already cached raises ArgumentException. The Get
            ' functions reach this only when the name is absent.
            twoDimArrays_.Add(fName, pvUtilities.Convert2dArrayToMultiDimentionalArray(tmpVec.ToArray))

        End Sub

        Private Sub LoadDictLongVecDbl(ByVal pathAndFileName As String)

            Dim reg As String
            Dim fName As String
            fName = IO.Path.GetFileNameWithoutExtension(pathAndFileName).ToUpper

            Dim tmpDict As Dictionary(Of Long, List(Of Decimal))
            tmpDict = New Dictionary(Of Long, List(Of Decimal))

            Dim longIndex As String
            Dim indecs As List(Of Decimal)
            Dim tmpstream As IO.StreamReader
            tmpstream = IO.File.OpenText(pathAndFileName)
            Using tmpstream

            reg = ""

            While Not tmpstream.EndOfStream
                If ProcessLine(tmpstream, reg) Then
                    longIndex = ReadElement(reg, CSV_COL_BREAK, 0)
                    indecs = ReadLineOfDecimals(reg, CSV_COL_BREAK, False)
                    ' The index must be whole-number text. CLng rounds to the nearest even number,
                    ' so "2.5" becomes 2 and "3.5" becomes 4. A repeated index makes Add throw.
                    tmpDict.Add(CLng(longIndex), indecs)
                End If
            End While
            End Using

            longIndVectors_.Add(fName, tmpDict)

        End Sub

        Private Sub LoadDictStrVecDbl(ByVal pathAndFileName As String)

            Dim reg As String
            Dim fName As String
            fName = IO.Path.GetFileNameWithoutExtension(pathAndFileName).ToUpper

            Dim tmpDict As Dictionary(Of String, List(Of Decimal))
            tmpDict = New Dictionary(Of String, List(Of Decimal))

            Dim indexName As String
            Dim indecs As List(Of Decimal)
            Dim tmpstream As IO.StreamReader
            tmpstream = IO.File.OpenText(pathAndFileName)
            Using tmpstream

            reg = ""

            While Not tmpstream.EndOfStream
                If ProcessLine(tmpstream, reg) Then
                    indexName = ReadElement(reg, CSV_COL_BREAK, 0)
                    indecs = ReadLineOfDecimals(reg, CSV_COL_BREAK, False)
                    ' Row names arrive in lower case from ReadElement, so callers must look up
                    ' "aaa", not "AAA". A repeated name makes Add throw.
                    tmpDict.Add(indexName, indecs)
                End If
            End While
            End Using

            namedVectors_.Add(fName, tmpDict)

        End Sub

        Private Function ReadElement(ByRef line As String, ByVal token As String, ByVal pos As Integer) As String

            ' The separator is passed where a Char is expected, so only its first character is
            ' used and CSV_COL_BREAK must stay one character long.
            Dim tmp() As String = line.Split(token)

            ' A position past the end returns the last field instead of failing: position 5 of
            ' "a,b" gives "b".
            If pos > tmp.Length - 1 Then

                Return (tmp.Last).ToLower

            Else

                Return (line.Split(token)(pos)).ToLower

            End If

        End Function

        ''' <summary>
        ''' With first False the leading index field is skipped: "aaa,0.1,0.2" gives {0.1, 0.2}.
        ''' Every other field must convert with CDec under the current culture, so an empty field
        ''' such as one left by a trailing comma throws.
        ''' </summary>
        Private Function ReadLineOfDecimals(ByRef line As String, ByVal token As String, ByVal first As Boolean) As List(Of Decimal)

            Dim tmp() As String = line.Split(token)
            Dim rVal As New List(Of Decimal)

            If first Then

                For Each element As String In tmp
                    rVal.Add(CDec(element))
                Next

            Else
                ' first entry is the index
                For j = 1 To tmp.Length - 1
                    rVal.Add(CDec(tmp(j)))
                Next

            End If

            Return rVal

        End Function

        Private Function ProcessLine(ByVal tmpstream As IO.StreamReader, ByRef line As String) As String

            ' clean up data items read from csv

            line = tmpstream.ReadLine()

            ' Each line must be non-empty, and any line not starting with "@" must have at least
            ' two characters, or Substring throws. The cleaned line goes back through the ByRef
            ' argument, and the result only says whether it is data.
            If line.Substring(0, 1) = "@" Then ' Process all of the data keys that tell you what it is.

                Return False

            ElseIf line.Substring(0, 2) = "//" Then ' Any comments. 

                Return False

            Else

                Return True

            End If

        End Function

#End Region


    End Class

#End Region

#Region "Validation Object"

    ' class to store filters for adv filter utility

    ' also holds useful dictionaries mapping old seniority/industry to new (2008-02-18) values,
    ' ratings to one year pds etc

    ' proportion of sme collateral by seniority, as of 2010-07-20
    ' holds all the stuff for the big issuers drop down list on the corp sheet

    ' This object is an object without a state. It does not rely on any configuration data closely
    ' linked to data access calls
    Partial Public Class ValidationData

        ' object stuff
        Private Shared instance_ As ValidationData
        Private Shared created_ As Boolean

        ' corporate related dictionaries, stored in columns 0 and 1 of sheet CorpSeniorityDictionary
        Private mapOldCorpSeniorityToNewCategories_ As Dictionary(Of String, String)
        Private mapOldSMESeniorityToCollateralPct_ As Dictionary(Of String, Double)
        Private mapOldABSSeniorityToNewCategories_ As Dictionary(Of String, String)
        Private mapOldCorpIndustryToNewIndustry_ As Dictionary(Of String, String)
        Private mapOldCorpCountryIndustryToNewCountryIndustry_ As Dictionary(Of String, String)
        Private mapOldDealModeToNewDealMode_ As Dictionary(Of String, String)
        Private mapOldCorpSectorToNewSector_ As Dictionary(Of String, String)

        ' grade derived mappings infact used everywhere
        Private mapRatingsToOneYearPds_ As Dictionary(Of String, Double)

        ' pf local regions dictionaries, stored in columns 5,6,7,8 of sheet CorpSeniorityDictionary
        Private mapPfLocalRegionsToCountries_ As Dictionary(Of String, String)

        ' adv filter stuff for corp/pf/abs/sme/munis
        Private assetIDList_ As List(Of String)
        Private corpIndustryList_ As List(Of String)

        Private pfIndustryList_ As List(Of String)
        Private basisRateList_ As List(Of String)
        Private defersList_ As List(Of String)
        Private defersListY_ As List(Of String)
        Private servDefList_ As List(Of String)
        Private servDefListN_ As List(Of String)
        Private paymentOrderList_ As List(Of Integer)
        Private recDistList_ As List(Of String)
        Private countryList_ As List(Of String)
        Private groupOneCountryList_ As List(Of String)
        Private countryListSME_ As List(Of String)
        Private fitchratingList_ As List(Of String)
        Private ratingstatusList_ As List(Of String)
        Private moodyratingList_ As List(Of String)
        Private corpSeniorityList_ As List(Of String)
        Private pfSeniorityList_ As List(Of String)
        Private absSeniorityList_ As List(Of String)
        Private yesList_ As List(Of String)
        Private capList_ As List(Of String)
        Private yesnoList_ As List(Of String)
        Private absVintageList As List(Of String)
        Private absSubSectorList_ As List(Of String)
        Private zeroRRRatingList_ As List(Of String)
        Private yesnoblankList_ As List(Of String)
        Private reitSeniorityList_ As List(Of String)
        Private ocuRatingStressList_ As List(Of String)
        Private ocuSelectionBasisList_ As List(Of String)
        Private dealModeList_ As List(Of String)
        Private smeNACECodeList_ As List(Of String)
        Private smeLoanAmoMethod_ As List(Of String)
        Private smeLoanPayFreq_ As List(Of String)

        Private resiGlobalLocation_ As String
        Private resiGlobalPackageVersions_ As Dictionary(Of String, String)

        Private smeHasResidentialCollateral_ As Boolean
        Private smeRMBSDDLocALL_ As List(Of Tuple(Of String, String, String))

        Private pfLocalRegions_ As List(Of String)
        Private smeCollateralType_ As List(Of String) ' full set

        ' a list of lists of error coords, one list per sheet
        Private corpParameterBadCoords_ As List(Of pvUtilities.ValidationErrorReport)
        Private absParameterBadCoords_ As List(Of pvUtilities.ValidationErrorReport)
        Private pfParameterBadCoords_ As List(Of pvUtilities.ValidationErrorReport)

        ' dictionary used by generic validator class
        Private namedRangesALL_ As Dictionary(Of String, List(Of String))

        Private mapRatingToIndex_ As Dictionary(Of String, Integer)

    End Class

#End Region


End Module
