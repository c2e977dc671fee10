' Model components numbered 0 to 5 by order; inserting members renumbers later ones.
Namespace DataModel
    Public Enum Components
        Recovery
        DefaultProbability
        SimulationParameters
        Correlation
        Portfolio
        Output
    End Enum
End Namespace
