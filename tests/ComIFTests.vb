''' <summary>
''' Uses one PCM instance for three RunUserDef calls on an empty temp folder. With the assembly's
''' folder, then a missing folder, as the engine location, each call answers 0. With the temp folder
''' itself, the call throws ObjectDisposedException. The current directory is restored in Finally.
''' </summary>
Public Class ComIFTests

    ' A missing input answers 0; a call that throws (no such engine folder) disposes the instance.
    <Fact>
    Public Sub FailedRunsAnswerZeroAndAnExceptionDisposes()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "pcmtest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim pcm As New ComIF.PCM()
        Dim keep As String = Directory.GetCurrentDirectory()
        Try
            Assert.Equal(0, pcm.RunUserDef(Path.GetDirectoryName(GetType(ComIF.PCM).Assembly.Location), dir, "missing", "missingOut"))
            Assert.Equal(0, pcm.RunUserDef(Path.Combine(dir, "noEngine"), dir, "missing", "missingOut"))
            Assert.Throws(Of ObjectDisposedException)(Function() pcm.RunUserDef(dir, dir, "missing", "missingOut"))
        Finally
            Directory.SetCurrentDirectory(keep)
        End Try
    End Sub

End Class
