' Stand-in for Office: the Excel enumerations the project uses, with Excel's values.
Namespace Microsoft.Office.Interop.Excel
  Public Enum XlColorIndex
    xlColorIndexNone = -4142
  End Enum
  Public Enum XlDirection
    xlDown = -4121
    xlToRight = -4161
  End Enum
  ''' <summary>
  ''' Excel's XlSheetVisibility also has xlSheetVeryHidden (2), which this stub lacks; only visible
  ''' and hidden exist here.
  ''' </summary>
  Public Enum XlSheetVisibility
    xlSheetVisible = -1
    xlSheetHidden = 0
  End Enum
  Public Enum XlPictureAppearance
    xlScreen = 1
    xlPrinter = 2
  End Enum
  Public Enum XlCopyPictureFormat
    xlPicture = -4147
  End Enum
  Public Enum XlCalculation
    xlCalculationAutomatic = -4105
    xlCalculationManual = -4135
  End Enum
  Public Enum XlDVType
    xlValidateInputOnly = 0
    xlValidateList = 3
  End Enum
  Public Enum XlDVAlertStyle
    xlValidAlertStop = 1
  End Enum
  Public Enum XlFormatConditionOperator
    xlBetween = 1
  End Enum
  Public Enum XlPattern
    xlPatternSolid = 1
  End Enum
  Public Enum XlPasteType
    xlPasteAll = -4104
    xlPasteValues = -4163
  End Enum
  Public Enum XlPasteSpecialOperation
    xlPasteSpecialOperationNone = -4142
  End Enum
  Public Enum XlAxisType
    xlCategory = 1
  End Enum
  Public Enum XlAxisGroup
    xlPrimary = 1
  End Enum
  Public Enum XlReferenceStyle
    xlA1 = 1
  End Enum
End Namespace
