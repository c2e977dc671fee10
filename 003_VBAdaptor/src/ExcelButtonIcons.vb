''' <summary>
''' Icon numbers are set explicitly and not in sequence; RightArrow is one below LeftArrow.
''' </summary>
Public Enum ExcelButtonIcons
    Excel = 142
    GreenArrow = 133
    BlueArrow = 156
    Help = 487
    LeftArrow = 1143
    RightArrow = 1142
End Enum
