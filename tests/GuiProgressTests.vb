Public Class GuiProgressTests

    ' The progress callback the window hands to pvApp: a percentage below 99, then the statistics
    ' step from 99 on; once a run is cancelled it answers False and leaves the label alone, until the
    ' next run starts.
    <Fact>
    Public Sub ProgressLabelsAndCancel()
        Using form As New GUI.pvModelChoice()
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            Dim increment = Function(pct As Integer) CBool(GetType(GUI.pvModelChoice).GetMethod("IncrementProgress", flags).Invoke(form, New Object() {pct}))
            Dim label = form.Controls("progBarText")

            Assert.True(increment(40))
            Assert.Equal("Simulating [ 40% ]", label.Text)
            Assert.Equal(40, CType(form.Controls("progBar"), Windows.Forms.ProgressBar).Value)
            Assert.True(increment(99))
            Assert.Equal("Calculating statistics...", label.Text)

            GetType(GUI.pvModelChoice).GetField("runCancelled_", flags).SetValue(form, True)
            Assert.False(increment(100))
            Assert.Equal("Calculating statistics...", label.Text)
            ' The next run starts uncancelled, also when the cancel came after the last run ended.
            GetType(GUI.pvModelChoice).GetMethod("SimulationStart", flags).Invoke(form, New Object() {""})
            Assert.True(increment(10))
        End Using
    End Sub

End Class
