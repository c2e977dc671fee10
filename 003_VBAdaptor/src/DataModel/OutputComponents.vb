' Output components numbered 0 to 14 in order, so adding one mid-list shifts every later value.
Namespace DataModel
    Public Enum OutputComponents
        SimulationSummary
        DefaultNumber
        DefaultNotional
        AAALoss
        AALoss
        ALoss
        BBBLoss
        PortfolioStatistics
        DefaultTiming
        ConvergenceMean
        ConvergenceStdDev
        IndustryDistribution
        CountryDistribution
        RatingDistribution
        MaturityDistribution
    End Enum
End Namespace
