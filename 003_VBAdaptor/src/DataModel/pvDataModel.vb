Option Explicit On

Imports VBAdaptor.PcmTypes

Namespace DataModel

  Public Class pvDataModel

    ''' <summary>
    ''' Callers must pass a pvModels value, because declaring this constructor removes the default
    ''' parameterless one.
    ''' </summary>
    Public Sub New(_modelChoice As pvModels)
    End Sub

  End Class

End Namespace
