Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

' pvUtilities.CheckModelVersion against the model version service stand-in (stubs/VersionService),
' started on a free 127.0.0.1 port with a versions file of the test's own.
Public Class VersionCheckTests
    Implements IDisposable

    Private ReadOnly table As String = Path.GetTempFileName()
    Private ReadOnly service As Process

    Public Sub New()
        service = StartService(table)
    End Sub

    ' Starts the stand-in on a free 127.0.0.1 port with the given versions file and points the
    ' program at it.
    Public Shared Function StartService(table As String) As Process
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VersionService.exe")
        Dim started As Process = Process.Start(New ProcessStartInfo(exe, port & " """ & table & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        started.StandardOutput.ReadLine() ' the stand-in prints a line once it listens
        Environment.SetEnvironmentVariable("FPCM_VERSION_SERVICE", "http://127.0.0.1:" & port)
        Return started
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not service.HasExited Then service.Kill()
        service.WaitForExit()
        Environment.SetEnvironmentVariable("FPCM_VERSION_SERVICE", Nothing)
        File.Delete(table)
    End Sub

    ' Rows are "|"-separated columns, ";"-separated lines; the first line is the header. True warns.
    <Theory>
    <InlineData("MODEL_ID|VERSION|NAME;1662|7.1.0|PCM;1662|7.2.0|PCM;3625|7.3.0|ResiEMEA", "7.2.0", False)>
    <InlineData("MODEL_ID|VERSION|NAME;1662|7.1.0|PCM;1662|7.2.0|PCM;3625|7.3.0|ResiEMEA", "7.3.0", True)>
    <InlineData("MODEL_ID|VERSION|NAME;1662|7.1.0;1662|7.2.0|PCM", "7.1.0", False)>
    <InlineData("MODEL_ID|RELEASE|NAME;1662|7.1.0|PCM", "7.2.0", False)>
    <InlineData("MODEL_ID|VERSION|NAME;3625|7.3.0|ResiEMEA", "7.2.0", False)>
    Public Sub WarnsOnlyWhenTheServiceListsOtherVersions(rows As String, version As String, warns As Boolean)
        File.WriteAllText(table, rows.Replace("|", vbTab).Replace(";", vbLf))
        Assert.Equal(warns, VBAdaptor.pvUtilities.CheckModelVersion(version, "1662"))
    End Sub

    ' With the service down the check answers False: no warning.
    <Fact>
    Public Sub ServiceDownWarnsOfNothing()
        File.WriteAllText(table, "MODEL_ID" & vbTab & "VERSION" & vbTab & "NAME" & vbLf & "1662" & vbTab & "7.1.0" & vbTab & "PCM")
        service.Kill()
        service.WaitForExit()
        Assert.False(VBAdaptor.pvUtilities.CheckModelVersion("7.2.0", "1662"))
    End Sub

End Class
