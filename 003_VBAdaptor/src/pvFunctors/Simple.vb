' Converts a string to lowercase in place by overwriting the caller's ByRef variable.
Namespace pvFunctors
Module Simple
Public Sub LowerCase(ByRef _in As String)
    _in = LCase(_in)
End Sub

End Module
End Namespace
