' Key strings for the Corporate SME Portfolio sheet, every value except SheetName prefixed SME.
' Unlike the ABS, Corporate and PF modules it has no Gallemex or alternative rating keys; instead
' it adds loan interest, payment and amortisation method keys, delinquency and bank IR inputs, an
' asset-specific RR cap flag, issuer group and size keys, and a block of collateral keys.
Namespace ExcelAssetKeys
    Public Module wksCorporateSME
        Public Const SheetName = "Corporate SME Portfolio"
        Public Const FirstCell = "SMEFirstCell"
        Public Const LastColumn = "SMELastColumn"

        Public Const AssetName = "SMEAssetName"
        Public Const AssetId = "SMEAssetId"
        ''' <summary>
        ''' The member and the string differ in letter case: the member ends in issuerId, the string
        ''' in IssuerID.
        ''' </summary>
        Public Const AssetissuerId = "SMEAssetIssuerID"
        Public Const MasterNotional = "SMEMasterNotional"
        Public Const Maturity = "SMEMaturity"

        Public Const BankIR = "SMEBankIR"
        Public Const SMEDeliquency = "SMEDeliquency"
        Public Const SMEOneYearPD = "SMEOneYearPD"
        Public Const DPMultiplier = "SMEDPMultiplier"

        Public Const SMELoanAmoMethod = "SMELoanAmoMethod"
        Public Const SMELoanIR = "SMELoanIR"
        ''' <summary>
        ''' The member names say LoanIRBasis and LoanIRMargin, but the strings are SMEIRBasis and
        ''' SMEIRMargin without Loan, whereas SMELoanIR keeps Loan.
        ''' </summary>
        Public Const SMELoanIRBasis = "SMEIRBasis"
        Public Const SMELoanIRMargin = "SMEIRMargin"
        Public Const SMECurrentBalDate = "SMECurrentBalDate"
        Public Const SMELoanPayFreq = "SMELoanPayFreq"

        Public Const RRMultiplier = "SMERRMultiplier"
        Public Const AssetSpecificRRCapFlag = "SMEAssetSpecificRRCapFlag"
        Public Const AssetSpecificRRStart = "SMEAssetSpecificRRStart"
        Public Const AssetSpecificRREnd = "SMEAssetSpecificRREnd"
        Public Const AmortisationStart = "SMEAmortisationStart"
        ''' <summary>
        ''' Only this schedule key carries an SME prefix in its member name; in the other asset
        ''' modules the same key is named AmortisationScheduleStart.
        ''' </summary>
        Public Const SMEAmortisationScheduleStart = "SMEAmortisationScheduleStart"
        Public Const AmortisationEnd = "SMEAmortisationEnd"
        ''' <summary>
        ''' IndustryOut and TenYearPDOut have no counterpart in the ABS, Corporate or PF asset
        ''' modules.
        ''' </summary>
        Public Const IndustryOut = "SMEIndustryOut"
        Public Const OneYearPDOut = "SMEOneYearPDOut"
        Public Const TenYearPDOut = "SMETenYearPDOut"
        Public Const WALPDOut = "SMEWALPDOut"
        Public Const AAARROut = "SMEAAARROut"
        Public Const AARROut = "SMEAARROut"
        Public Const ARROut = "SMEARROut"
        Public Const BBBRROut = "SMEBBBRROut"
        Public Const BBRROut = "SMEBBRROut"
        Public Const BRROut = "SMEBRROut"
        Public Const BaseCaseRROut = "SMEBaseCaseRROut"
        Public Const WeightedAverageMaturityOut = "SMEWeightedAverageMaturityOut"
        Public Const DPAdustmentOut = "SMEDPAdustmentOut"
        Public Const ExpectedLoss = "SMEExpectedLoss"
        Public Const OcuSelectionOut = "SMEOcuSelectionOut"

        Public Const IssuerName = "SMEIssuerName"
        Public Const IssuerId = "SMEIssuerId"
        Public Const IssuerGroupID = "SMEIssuerGroupID"
        ''' <summary>
        ''' The string spells OCU in capitals, whereas OcuSelectionOut keeps Ocu.
        ''' </summary>
        Public Const OcuSelection = "SMEOCUSelection"

        Public Const Country = "SMECountry"
        Public Const Industry = "SMEIndustry"
        ''' <summary>
        ''' The string ends in SizeGroup, which the member name leaves out.
        ''' </summary>
        Public Const IssuerSize = "SMEIssuerSizeGroup"

        ''' <summary>
        ''' The two ID strings spell Collateral in full while the rest use Collat, and
        ''' CollatValuationDate maps to SMECollatValDate.
        ''' </summary>
        Public Const CollatID = "SMECollateralID"
        Public Const CollatAssetID = "SMECollateralAssetID"
        Public Const CollatPriorCharge = "SMECollatPriorCharge"
        Public Const CollatLocation = "SMECollatLocation"
        Public Const CollatValue = "SMECollatValue"
        Public Const CollatValuationDate = "SMECollatValDate"
        Public Const CollatType = "SMECollatType"
        Public Const CollatMult = "SMECollatMult"
        Public Const CollatMrtgInscription = "SMECollatMrtgInscription"
        Public Const CollatMrtgMandate = "SMECollatMrtgMandate"

    End Module
End Namespace
