' Declares six enums with no explicit values. Visual Basic therefore numbers each enum's members
' from 0 in declaration order. Inserting or reordering members changes the numbers of the later
' ones, which matters wherever these values are stored or compared as integers.
Namespace PcmTypes
    Public Enum pvModels
        STANDARD
        PF
    End Enum

    Public Enum DealModes
        Newdeal
        Surveillance
        Review
    End Enum

    Public Enum veRatingStatus
        RWP
        RWN
        blank
    End Enum

    Public Enum Outputs
        RDR
        RLR
        CI
        Ratings
        DefaultTiming
        ExpectedLoss
        OCUSelection
    End Enum

    Public Enum pvAssumptions
        TWO_TWO
        THREE
        FOUR
        NTD
        OTHER
    End Enum

    Public Enum SelectAssetTypes
        ABS
        SMECORP
        CORP
        PF
    End Enum
End Namespace
