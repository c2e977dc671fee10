Imports System.Xml.Linq

Public Class ComIFEngineTests

    ''' <summary>
    ''' Two corporate assets with pars 1,000,000 and 3,000,000, so the expected output Notional is
    ''' their sum, 4000000. A1 carries a recovery estimate and A2 a seniority instead.
    ''' </summary>
    Private Shared ReadOnly Input As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><IOData><Ptfl>" &
        "<Asst><Ain><AType v=""corporate""/><AID v=""A1""/><ParVal v=""1000000""/><MatDate v=""2029-06-30""/><FRat v=""BB""/><RREstimate v=""0.4""/><Issuer><IID v=""I1""/><Country v=""GB""/></Issuer></Ain></Asst>" &
        "<Asst><Ain><AType v=""corporate""/><AID v=""A2""/><ParVal v=""3000000""/><MatDate v=""2027-12-31""/><FRat v=""B""/><Seniority v=""Senior Secured""/><Issuer><IID v=""I2""/><Country v=""DE""/></Issuer></Ain></Asst>" &
        "</Ptfl><Para><NumTrials v=""2000""/><EvalDateCDO v=""2024-01-01""/></Para></IOData>"

    ''' <summary>
    ''' Each test gets its own folder holding in.xml, so one run's out.xml or rewritten in.xml never
    ''' meets another test's files.
    ''' </summary>
    Private Shared Function NewInputDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "pcmtest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "in.xml"), Input)
        Return dir
    End Function

    Private Shared ReadOnly DllDir As String = Path.GetDirectoryName(GetType(ComIF.PCM).Assembly.Location)

    ' A run answers -1 and writes the output with per-asset results and risk measures by rating.
    <Fact>
    Public Sub RunUserDefWritesRiskMeasures()
        Dim dir As String = NewInputDir()
        ' The current directory is saved before the run and set back after it, so later relative
        ' paths resolve as before.
        Dim keep As String = Directory.GetCurrentDirectory()
        Using pcm As New ComIF.PCM()
            Assert.Equal(-1, pcm.RunUserDef(DllDir, dir, "in", "out"))
        End Using
        Directory.SetCurrentDirectory(keep)
        Dim root As XElement = XDocument.Load(Path.Combine(dir, "out.xml")).Root
        ' Counts assets with an Aout element, so both assets must have results.
        Assert.Equal(2, root.Element("Ptfl").Elements("Asst").Count(Function(a) a.Element("Aout") IsNot Nothing))
        Dim rm As XElement = root.Element("OutRiskMeasures")
        Assert.Equal("4000000", rm.Element("Notional").@v)
        Dim mean As XElement = rm.Elements("RatScenOut").Single(Function(r) r.@Rat = "MEAN")
        ' Parsed with the invariant culture so a dot decimal reads the same on any machine's
        ' locale.
        Assert.True(Decimal.Parse(mean.@RDR, Globalization.CultureInfo.InvariantCulture) > 0)
        ' The foreclosed measures must list as many ratings as the main ones.
        Assert.Equal(rm.Elements("RatScenOut").Count(), root.Element("ForeclosedOutRiskMeasures").Elements("RatScenOut").Count())
    End Sub

    ' The interpolation job writes the passed WARF and WARR values into InterpPara.
    <Fact>
    Public Sub RunUserDefInterpWritesPairs()
        Dim dir As String = NewInputDir()
        Dim keep As String = Directory.GetCurrentDirectory()
        Using pcm As New ComIF.PCM()
            Assert.Equal(-1, pcm.RunUserDefInterp(DllDir, dir, "in", {1500.0, 2250.5}, {0.35}, False))
        End Using
        Directory.SetCurrentDirectory(keep)
        Dim ip As XElement = XDocument.Load(Path.Combine(dir, "in.xml")).Root.Element("InterpPara")
        ' Pairs are numbered from 0 in array order, and each value is written in its shortest
        ' form, so 1500.0 shows as "1500".
        Assert.Equal({"0:1500", "1:2250.5"}, ip.Element("WARFs").Elements("Pair").Select(Function(p) p.@i & ":" & p.@v).ToArray())
        Assert.Equal({"0:0.35"}, ip.Element("WARRs").Elements("Pair").Select(Function(p) p.@i & ":" & p.@v).ToArray())
    End Sub

End Class
