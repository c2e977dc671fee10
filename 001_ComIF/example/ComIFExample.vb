' Example client of ComIF.PCM: runs its jobs on an input XML file and prints the results.
' Usage: ComIFExample.exe <xml folder> <input name> <output name>   (names without ".xml")
Module ComIFExample

    Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.WriteLine("Usage: ComIFExample.exe <xml folder> <input name> <output name>")
            Return 2
        End If
        ' PCM changes the current directory to the library folder during a run, so the XML folder
        ' is made absolute first.
        Dim xmlDir As String = Path.GetFullPath(args(0))
        Dim dllDir As String = Path.GetDirectoryName(GetType(ComIF.PCM).Assembly.Location)

        Using pcm As New ComIF.PCM()
            Dim result As Integer = pcm.RunUserDef(dllDir, xmlDir, args(1), args(2))
            Console.WriteLine("RunUserDef: " & result & " (-1 = run done, 0 = failed)")
            If result <> 0 Then PrintRiskMeasures(Path.Combine(xmlDir, args(2) & ".xml"))

            ' Adds the WARF/WARR values to the output file (no new run).
            result = pcm.RunUserDefInterp(dllDir, xmlDir, args(2), {1500.0, 2500.0}, {0.35, 0.45}, False)
            Console.WriteLine("RunUserDefInterp: " & result)

            ' The default folder is a Windows install folder: here the run fails (0) and the
            ' instance is disposed.
            result = pcm.RunDefault(xmlDir, args(1), args(2))
            Console.WriteLine("RunDefault: " & result)
        End Using
        Return 0
    End Function

    Sub PrintRiskMeasures(file As String)
        Dim rm As XElement = XDocument.Load(file).Root.Element("OutRiskMeasures")
        Console.WriteLine("Performing notional: " & rm.Element("Notional").@v)
        Console.WriteLine("Rating  CI        RDR       RRR       RLR")
        For Each r As XElement In rm.Elements("RatScenOut")
            Console.WriteLine(String.Format("{0,-7} {1,-9} {2,-9} {3,-9} {4}", r.@Rat, r.@CI, r.@RDR, r.@RRR, r.@RLR))
        Next
    End Sub

End Module
