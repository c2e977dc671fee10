' The six editing actions get the values 0 to 5 in declaration order.
Namespace Processes
    Public Enum PortfolioEditing
        ExamplePortfolios
        ClearPortfolios
        ClearData
        ResetData
        ClearColours
        setZero
    End Enum
End Namespace
