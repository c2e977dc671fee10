Namespace ExcelPortfolioGenerator
    ''' <summary>
    ''' FirstCell is pgStart and pairs with pgEnd. Each pg table spans its own Start/End names.
    ''' </summary>
    Public Module SME
        ''' <summary>
        ''' The sheet name is the only value here that contains spaces and belongs to no Start/End
        ''' pair.
        ''' </summary>
        Public Const SheetName = "SME Portfolio Generator"
        Public Const FirstCell = "pgStart"

        ''' <summary>
        ''' pgEnd is the only End key with no table name between pg and End.
        ''' </summary>
        Public Const pgEnd = "pgEnd"

        ''' <summary>
        ''' Each table pair puts its table name between pg and Start or End, and each constant's
        ''' name equals its value.
        ''' </summary>
        Public Const pgLOblgStart = "pgLOblgStart"
        Public Const pgLOblgEnd = "pgLOblgEnd"

        Public Const pgSizeStart = "pgSizeStart"
        Public Const pgSizeEnd = "pgSizeEnd"

        Public Const pgDelStart = "pgDelStart"
        Public Const pgDelEnd = "pgDelEnd"

        Public Const pgRatingStart = "pgRatingStart"
        Public Const pgRatingEnd = "pgRatingEnd"

        Public Const pgWALifeStart = "pgWALifeStart"
        Public Const pgWALifeEnd = "pgWALifeEnd"

        Public Const pgIndustryStart = "pgIndustryStart"
        Public Const pgIndustryEnd = "pgIndustryEnd"

        Public Const pgCountryStart = "pgCountryStart"
        Public Const pgCountryEnd = "pgCountryEnd"

        ''' <summary>
        ''' Seniority is the last table pair in the module.
        ''' </summary>
        Public Const pgSeniorityStart = "pgSeniorityStart"
        Public Const pgSeniorityEnd = "pgSeniorityEnd"

    End Module
End Namespace
