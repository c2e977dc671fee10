' Region identifiers numbered 0 to 2 in order; Recoveries is the default.
Namespace DataModel.Locations
    Public Enum HidableRegions
        Recoveries
        Amortisation
        InnerCdos
    End Enum
End Namespace
