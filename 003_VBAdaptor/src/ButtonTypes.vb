''' <summary>
''' Button identifiers with explicit values 0 to 13, so reordering members never renumbers them.
''' </summary>
Public Enum ButtonTypes
    Home = 0
    PasteValues = 1
    Portfolio = 2
    Validate = 3
    GotoSheet = 4
    AssetTypes = 5
    Properties = 6
    Run = 7
    Help = 8
    SATools = 9
    CFMTools = 10
    TraceNextError = 11
    TraceLastError = 12
    ExportCharts = 13
End Enum
