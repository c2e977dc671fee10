Imports VBAdaptor.pvXmlResi
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.XPath


''' <summary>
''' Construction opens a visible Excel instance with a new workbook and loads the config file.
''' Dispose closes the workbook and quits Excel.
''' </summary>
Public Class ResiViewer
    Implements IDisposable
#Region "Propertiess"
    Private _filePathandNameResiConfig As String

    Private _docXml As XmlDocument
    Private _nav As XPathNavigator


#End Region

#Region "Constructors"
    Public Sub New(ByVal filePathResiEMEA As String)

        ' The argument is a folder. The config file name is fixed.
        _filePathandNameResiConfig = filePathResiEMEA + "\ResiEMEA_Config.xml"

        'initialize the excel object
        _xlApp = New Microsoft.Office.Interop.Excel.Application
        ' Excel starts before the XML is loaded. If Load throws, construction fails and no object
        ' exists to dispose that Excel instance.
        _xlwkb = _xlApp.Workbooks.Add
        _xlApp.Visible = True

        _docXml = New XmlDocument
        _docXml.Load(_filePathandNameResiConfig)
        _nav = _docXml.CreateNavigator

    End Sub

#End Region

#Region "Methods"
    Public Sub PrintCountries()
        Dim l As List(Of String) = xmlResiUtilties.getResiCountries(_filePathandNameResiConfig)
        ' Countries are written from C2, below the C1 cell. Worksheets(1) is whichever sheet is
        ' first at call time, so after PrintTables this is the last table sheet added.
        Dim oRng As Microsoft.Office.Interop.Excel.Range = CType(_xlwkb.Worksheets(1), Microsoft.Office.Interop.Excel.Worksheet).Range("C1").Offset(1, 0)

        pvUtilities.ArrayToRange(Of String)(oRng, l.ToArray, True)

    End Sub

    Public Sub PrintCSVCountries()
        ' Any existing file of this name in the current directory is overwritten, then deleted
        ' once Notepad exits.
        Dim filePathResult = System.IO.Directory.GetCurrentDirectory & "\aResults.csv"

        Using sw As New IO.StreamWriter(filePathResult, False)
            'make lines shorter
            Dim lst = xmlResiUtilties.getResiCountries(_filePathandNameResiConfig)


            'concatenating strings eats up performance as it creates a new output string object at each iteration
            'in comparison the stream builder is mutable and more eficient in storage and performance
            'in this sub as well fro this reason the use of the streambuilder is more appropriate
            Dim s As New Text.StringBuilder
            For Each di As String In lst
                s.Append(di)
                s.Append(vbCrLf)

            Next

            sw.Write(s.ToString)

            ' The writer is closed before Notepad opens so the text is flushed. The Using block's
            ' later dispose of the closed writer does no further harm.
            sw.Close()

            ' Open the file in notepad.
            Dim myproc As New Process()
            myproc.StartInfo.FileName = "notepad.exe"
            myproc.StartInfo.Arguments = ControlChars.Quote & filePathResult & ControlChars.Quote

            myproc.Start()
            ' The caller is blocked until the user closes Notepad. The delete only runs after
            ' that.
            myproc.WaitForExit()
            myproc.Close()
            myproc.Dispose()


            Dim fi As System.IO.FileInfo
            fi = New IO.FileInfo(filePathResult)
            fi.Delete()

        End Using
    End Sub
    Public Sub PrintAssumptionsList()
        Dim l As List(Of String) = xmlResiUtilties.getResiAssumptionList(_filePathandNameResiConfig)
        ' Assumptions are written from A2 on whichever sheet is first at call time.
        Dim oRng As Microsoft.Office.Interop.Excel.Range = CType(_xlwkb.Worksheets(1), Microsoft.Office.Interop.Excel.Worksheet).Range("A1").Offset(1, 0)

        pvUtilities.ArrayToRange(Of String)(oRng, l.ToArray, True)

    End Sub

    Private Sub PrintTable(ByVal assumptionCode As String, ByVal countryCode As String)
        Dim dt As New pvDataTable

        dt = xmlResiUtilties.getResi2DMatrix(_filePathandNameResiConfig, assumptionCode, countryCode)

        'organize the country and assumption worksheet producing template
        _xlwkb.Worksheets.Add()
        'worfklow mode is from 1 to maxCount
        Dim oSh As Microsoft.Office.Interop.Excel.Worksheet = CType(_xlwkb.Worksheets(1), Microsoft.Office.Interop.Excel.Worksheet)
        ' Worksheets.Add inserts before the active sheet and activates the new one, which keeps it
        ' at index 1. The name, for example "UK_aMVDTable", must be unique in the workbook, so
        ' printing the same pair twice fails here.
        oSh.Name = countryCode + "_" + assumptionCode

        ' The layout is column labels across row 1 from B1, row labels down column A from A2, and
        ' values from B2.
        Dim oRng As Microsoft.Office.Interop.Excel.Range = oSh.Range("A1").Offset(0, 1)
        pvUtilities.ArrayToRange(Of String)(oRng, dt.getColLabel1DArray, False)

        oRng = oSh.Range("A1").Offset(1, 0)
        pvUtilities.ArrayToRange(Of String)(oRng, dt.getRowLabel1DArray, True)

        oRng = oSh.Range("A1").Offset(1, 1)
        pvUtilities.ArrayToRange(Of Double)(oRng, dt.get2DArray)

    End Sub

    ''' <summary>
    ''' print out all tables but unpivot the rating header of the MVD file
    ''' and the Country Mapping header of the index Correlation table
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PrintTables()
        ' Each call adds a new first sheet. The tables therefore end up in reverse order, with
        ' POR_aIndexTable leftmost.
        PrintTable("aMVDTable", "UK")
        PrintTable("aIndexTable", "UK")
        PrintTable("aMVDTable", "NED")
        PrintTable("aIndexTable", "NED")
        PrintTable("aMVDTable", "ESP")
        PrintTable("aIndexTable", "ESP")
        PrintTable("aMVDTable", "ITA")
        PrintTable("aIndexTable", "ITA")
        PrintTable("aMVDTable", "IRL")
        PrintTable("aIndexTable", "IRL")
        PrintTable("aMVDTable", "POR")
        PrintTable("aIndexTable", "POR")

    End Sub

#Region "Excel Objetc"
    Private WithEvents _xlApp As Microsoft.Office.Interop.Excel.Application
    Private WithEvents _xlwkb As Microsoft.Office.Interop.Excel.Workbook

#End Region


#End Region

#Region "IDisposable Support"

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then

            If Not _xlwkb Is Nothing Then
                ' Alerts are turned off so Close does not stop on a save prompt.
                _xlApp.DisplayAlerts = False
                _xlwkb.Close()
                ' Resume alerts, so other actions can trigger them.
                _xlApp.DisplayAlerts = True
            End If

            If Not _xlApp Is Nothing Then _
                                _xlApp.Quit()

            ' Final release runs after Quit, so Excel has already been told to exit before its
            ' references are dropped.
            pvUtilities.FinalReleaseAnyComObject(_xlwkb)
            pvUtilities.FinalReleaseAnyComObject(_xlApp)
            pvUtilities.FinalReleaseAnyComObject(_nav)
        End If
        Me.disposedValue = True
    End Sub


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
