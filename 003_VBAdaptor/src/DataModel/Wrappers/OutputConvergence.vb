' Wraps the workbook block anchored at the "out_AAAExpLoss" range and registered as
' "ConvergenceTop". MakeWrapper builds the wrapper. Initialise builds its location map from
' topLeft_ and then refreshes. Clear empties, publishes and uncolours the block only when the
' wrapper is valid.
Imports VBAdaptor.DataModel.Locations
Imports VBAdaptor.PcmTypes
Imports VBAdaptor.pvXML

Namespace DataModel.Wrappers
Public Module OutputConvergence
    Function MakeWrapper(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook) As WrapperBase
        Return New pvWrapperOutputConvergence(_wkbk)
    End Function

    Public Class pvWrapperOutputConvergence
        Inherits ExcelWrapperBase

        Public Sub New(ByRef _wkbk As Microsoft.Office.Interop.Excel.Workbook)
            MyBase.New(_wkbk, "out_AAAExpLoss")
            blockName_ = "ConvergenceTop"
        End Sub

        Overrides Sub Initialise(ByRef xmlInput As IOData)
            coords_ = New LocationsOutputConvergence(topLeft_)

            Refresh()
        End Sub

        Overrides Sub Clear()
            If IsValidWrapper = True Then
                block_.ClearAllData()
                Publish()
                ClearColours()
            End If

        End Sub

    End Class
End Module
End Namespace
