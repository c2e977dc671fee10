' Wraps a native simulation library for COM clients. Each run method logs its start, points the
' process working directory at the library folder, escapes the XML folder path, calls a native
' export with a progress callback, restores the directory and returns the outcome as an integer.
' All methods share one log writer that is opened in the constructor and closed by Dispose. A run
' that throws disposes the instance, so every later call raises ObjectDisposedException and the
' client must create a new object.
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Registers the class with COM under these class, interface and event identifiers, which the
''' constants below repeat.
''' </summary>
<ComClass("4332acf2-f44f-4dd3-afd5-b7a677ee60d7", "8e9940f1-40f4-44bb-b5a5-96f031d4be88", "4ed7ff74-71bb-4426-bf8c-2cf1affe7d1f")>
Public Class PCM
    Implements IDisposable

    Public Const ClassId As String = "4332acf2-f44f-4dd3-afd5-b7a677ee60d7"
    Public Const InterfaceId As String = "8e9940f1-40f4-44bb-b5a5-96f031d4be88"
    Public Const EventsId As String = "4ed7ff74-71bb-4426-bf8c-2cf1affe7d1f"
    'delegate type for the calllback
    Protected Delegate Function ProgressReportingCallBack(ByVal _pct As Integer) As Boolean
    ''' <summary>
    ''' Strings go across as ANSI C strings, and the arguments are folder, input file name and
    ''' output file name, in that order.
    ''' </summary>
    Protected Declare Function FPCM Lib "GallemexPCM.dll" Alias "FPCM_RunSimulation" (
                      <MarshalAs(UnmanagedType.LPStr)> ByRef xmlFilePath As String,
                      <MarshalAs(UnmanagedType.LPStr)> ByRef xmlFileNameInput As String,
                      <MarshalAs(UnmanagedType.LPStr)> ByRef xmlFileNameOutput As String,
                                    pct As ProgressReportingCallBack) As Boolean
    ''' <summary>
    ''' SizeParamIndex 5 and 7 are the zero-based positions of warfNum and warrNum, so the
    ''' marshaller copies each array using its count; callers pass each array's Length.
    ''' </summary>
    Protected Declare Function FPCMI Lib "GallemexPCM.dll" Alias "FPCM_InterpolateResults" (
                      <MarshalAs(UnmanagedType.LPStr)> ByRef xmlFilePath As String,
                      <MarshalAs(UnmanagedType.LPStr)> ByRef xmlFileNameInput As String,
                      <MarshalAs(UnmanagedType.LPStr)> ByRef xmlFileNameOutput As String,
                      runModelFlag As Boolean,
                      <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=5)> warfs() As Double, warfNum As Integer,
                      <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=7)> warrs() As Double, warrNum As Integer,
                                    pct As ProgressReportingCallBack) As Boolean
    ''' <summary>
    ''' Every run writes its start, completion and any exception message here, and the writer stays
    ''' open until Dispose.
    ''' </summary>
    Dim logOut_ As System.IO.StreamWriter


    Public Sub New()
        Dim logDir As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        ' A StreamWriter opened on a path replaces any existing file, so each new instance starts
        ' an empty log in the local application data folder.
        logOut_ = New StreamWriter(logDir + "\logFile.txt")
    End Sub


    Public Function RunDefault(xmlFilePath As String, xmlInputFileName As String, xmlOutputFileName As String) As Integer

        If disposedValue Then
            Throw New ObjectDisposedException(Me.GetType().ToString(), " object has been disposed.")
        End If

        ' The default directoru for the DLL
        Dim fitchDir As String = "C:\Program Files\Fitch Ratings Ltd\FitchPCM\Release"
        ' Delegates to RunUserDef with a fixed install folder as the library location, and
        ' RunUserDef repeats the disposed check.
        Return RunUserDef(fitchDir, xmlFilePath, xmlInputFileName, xmlOutputFileName)

    End Function

    Public Function RunUserDef(dllFilePath As String, xmlFilePath As String, xmlInputFileName As String, xmlOutputFileName As String) As Integer

        If disposedValue Then
            Throw New ObjectDisposedException(Me.GetType().ToString(), " object has been disposed.")
        End If

        Dim fitchWasRun As Boolean
        Dim currDir As String = Nothing
        Try

            logOut_.WriteLine(vbNewLine + "Input file: " + xmlInputFileName)
            logOut_.WriteLine(xmlInputFileName)
            logOut_.WriteLine("Run started: " + Now.TimeOfDay.ToString())

            ' The working directory is process-wide, so it is saved before switching and restored
            ' both after the call and in the handler.
            currDir = Directory.GetCurrentDirectory()
            ' Switching here lets the Declare lookup find the library in this folder when it is
            ' first loaded.
            Directory.SetCurrentDirectory(dllFilePath)

            ' Each backslash is doubled and a trailing pair is appended, so for example C:\data
            ' becomes C:\\data\\.
            Dim xmlFilePathEsc As String = Replace(xmlFilePath, "\", "\\")
            xmlFilePathEsc = xmlFilePathEsc & "\\"

            ' The call returns only when the native run ends, and progress percentages arrive
            ' through the callback in the meantime.
            fitchWasRun = FPCM(xmlFilePathEsc, xmlInputFileName, xmlOutputFileName, AddressOf TestCallBackMethodDelegate)
            Directory.SetCurrentDirectory(currDir)
            logOut_.WriteLine("Run completed: " + Now.TimeOfDay.ToString())

            ' Return -1 for OK, 0 for error (Convert VB.NET Boolean to COM Boolean)
            Return CInt(fitchWasRun)
        Catch ex As Exception
            logOut_.WriteLine("EXCEPTION run: " + ex.Message)
            logOut_.WriteLine(vbNewLine + "Disposing: " + Now.TimeOfDay.ToString())
            If currDir IsNot Nothing Then
                Directory.SetCurrentDirectory(currDir)
            End If
            ' Closing the log here makes the instance unusable, and the caller receives 0 because
            ' False converts to that value.
            Dispose(True)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Follows the same sequence as RunUserDef but calls the interpolation export, passing the
    ''' input name as both the input and output name and runSim as the flag. A null warfs or warrs
    ''' throws inside the Try, which disposes the instance and returns 0.
    ''' </summary>
    Public Function RunUserDefInterp(dllFilePath As String, xmlFilePath As String, xmlInputFileName As String, warfs As Double(), warrs As Double(), runSim As Boolean) As Integer

        If disposedValue Then
            Throw New ObjectDisposedException(Me.GetType().ToString(), " object has been disposed.")
        End If

        Dim fitchWasRun As Boolean
        Dim currDir As String = Nothing
        Try

            logOut_.WriteLine(vbNewLine + "Input file: " + xmlInputFileName)
            logOut_.WriteLine(xmlInputFileName)
            logOut_.WriteLine("Run started: " + Now.TimeOfDay.ToString())

            currDir = Directory.GetCurrentDirectory()

            Directory.SetCurrentDirectory(dllFilePath)

            Dim xmlFilePathEsc As String = Replace(xmlFilePath, "\", "\\")
            xmlFilePathEsc = xmlFilePathEsc & "\\"

            fitchWasRun = FPCMI(xmlFilePathEsc, xmlInputFileName, xmlInputFileName, runSim, warfs, warfs.Length, warrs, warrs.Length, AddressOf TestCallBackMethodDelegate)

            Directory.SetCurrentDirectory(currDir)

            logOut_.WriteLine("Run completed: " + Now.TimeOfDay.ToString())

            ' Return -1 for OK, 0 for error (Convert VB.NET Boolean to COM Boolean)
            Return CInt(fitchWasRun)
        Catch ex As Exception
            logOut_.WriteLine("EXCEPTION run: " + ex.Message)
            logOut_.WriteLine(vbNewLine + "Disposing: " + Now.TimeOfDay.ToString())
            If currDir IsNot Nothing Then
                Directory.SetCurrentDirectory(currDir)
            End If
            Dispose(True)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Set by Dispose(Boolean) and checked at the top of each run method.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the first call closes the writer, and closing also flushes buffered log lines to
        ' the file.
        If Not Me.disposedValue Then
            If disposing Then
                logOut_.WriteLine(vbNewLine + "Disposing: " + Now.TimeOfDay.ToString())
                If Not (logOut_ Is Nothing) Then
                    logOut_.Close()
                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' Test function for callback
    Protected Function TestCallBackMethodDelegate(pct As Integer) As Boolean
        ' Write to console and return false if we should cancel the run
        Console.WriteLine("Callback Invoked! pct done : " + pct.ToString())
        Return True
    End Function

End Class
