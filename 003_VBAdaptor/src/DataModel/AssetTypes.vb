' Asset kinds numbered 0 to 4 in order; zero, the default, is SharedByAll.
Namespace DataModel
    Public Enum AssetTypes
        SharedByAll
        PF
        Corporate
        Abs
        SME
    End Enum
End Namespace
