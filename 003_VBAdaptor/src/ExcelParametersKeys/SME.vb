Namespace ExcelParametersKeys
    ''' <summary>
    ''' Each IN name pairs with a mapped counterpart. BankIRIN pairs with BankIRPD, not with a
    ''' Gallemex name.
    ''' </summary>
    Public Module SME
        Public Const SheetName = "SME Ptfl Mapping"
        Public Const FirstCell = "MapFirstCell"
        Public Const LastColumn = "MapLastColumn"

        Public Const IndustryIN = "MapIndustryIN"
        Public Const IndustryGallemex = "MapIndustryGallemex"
        Public Const CltTypeIN = "MapCltTypeIN"
        Public Const CltTypeGallemex = "MapCltTypeGallemex"
        Public Const BankIRIN = "MapBankIRIN"
        Public Const BankIRPD = "MapBankIRPD"

        Public Const AmoMethodIN = "MapAmoMethodIN"
        Public Const AmoMethodGallemex = "MapAmoMethodGallemex"
        Public Const PayFrequIN = "MapPayFrequIN"
        Public Const PayFrequGallemex = "MapPayFrequGallemex"
        Public Const SMEIRBasisIN = "MapSMEIRBasisIN"
        Public Const SMEIRBasisGallemex = "MapSMEIRBasisGallemex"
    End Module
End Namespace
