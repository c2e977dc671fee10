Namespace DataModel.Wrappers
    Partial Public Module PFParameters

        Partial Public Class pvWrapperParametersPF

            ''' <summary>
            ''' Checks the PF OCU cells.
            ''' </summary>
            Private Sub ValidateOCUFields(ByRef _badCoords As Collection)
                pvUtilities.ValidateOCUGroup(block_.AllData, InnerBlocksPresentHelper(coords_), "PF", _badCoords)
            End Sub

            ''' <summary>
            ''' Marks the PF OCU cells that differ from the static PF parameters.
            ''' </summary>
            Private Sub CheckOCUFieldsEqualStaticXML(ByRef _badCoords As Collection, ByRef _staticData As pvXML.IOData)
                If _staticData.ParaICS Is Nothing Then Exit Sub
                pvUtilities.CheckOCUGroupEqualStatic(block_.AllData, InnerBlocksPresentHelper(coords_), "PF", _staticData.ParaICS.PFICSPara, _badCoords)
            End Sub

        End Class

    End Module
End Namespace
