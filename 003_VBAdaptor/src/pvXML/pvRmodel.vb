' Supports XML persistence of the IOData input model and text exchange of Aout asset results.
' DecPair holds two Decimal values ready for XmlSerializer. SerialiseMe and UnserialiseMe
' round-trip an IOData object through a file with XmlSerializer. GetSTRfromAssetOutput and
' GetAssetOutputfromString convert an Aout to and from a single '#'-delimited line, so the field
' order in the two must stay matched. RemoveSubstrings is a standalone string helper whose result
' is trimmed and lowercased.
Imports System.Windows.Forms.Application
Imports System.Xml.Serialization
Imports System.Xml
Imports System.util

Namespace pvXML
''' <summary>
''' Two Decimal values that XmlSerializer writes as the attributes d and dd of a root element with
''' no namespace and no content.
''' </summary>
<Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class DecPair

    Private dField As Decimal

    Private ddField As Decimal

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property d() As Decimal
        Get
            Return Me.dField
        End Get
        Set(ByVal value As Decimal)
            Me.dField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property dd() As Decimal
        Get
            Return Me.ddField
        End Get
        Set(ByVal value As Decimal)
            Me.ddField = value
        End Set
    End Property
End Class
Public Module xmlUtils
    ''' <summary>
    ''' RemoveSubstrings finds any occurances of "substrings" in the "mainstring"
    ''' Then gets rid of them
    ''' The case of the strings does NOT make a difference - any occurance of characters will be removed
    ''' </summary>

    Public Function RemoveSubstrings(ByVal _in As String, _
                                     ByVal _substr() As String) As String

        ' The input and each substring are trimmed and lowercased, so matching ignores case and
        ' the result is lowercase; for example "Foo Bar Foo" with {"foo"} becomes "bar foo".
        Dim strRet As String = Trim(LCase(_in))

        For Each s As String In _substr
            s = Trim(LCase(s))
            ' Entries that are empty after trimming are skipped.
            If s.Length > 0 Then
                If strRet.Contains(s) Then
                    ' Only the first occurrence of each entry is removed, so text that appears
                    ' twice must be listed twice to be removed twice.
                    strRet = strRet.Remove(strRet.IndexOf(s), s.Length)
                End If
            End If
        Next


        ' Trimmed again because a removal can leave a leading or trailing space next to the
        ' removed text.
        Return Trim(strRet)

    End Function
    '''<summary>Serializes the myPVtype object to the specifed filename</summary>
    '''<param name="_xmlType">The object to serializeEV</param>
    '''<param name="_filename">The name of the file to be used for serialization</param>
    Public Sub SerialiseMe(ByVal _xmlType As pvXML.IOData, ByVal _filename As String)
        Dim objStreamWriter As IO.StreamWriter = Nothing
        Dim namespaces As XmlSerializerNamespaces
        Try
            Dim x As New System.Xml.Serialization.XmlSerializer(GetType(IOData))

            ' A StreamWriter opened on a path creates the file, or overwrites an existing one, and
            ' writes UTF-8.
            objStreamWriter = New IO.StreamWriter(_filename)

            namespaces = New XmlSerializerNamespaces
            ' Declares an xmlns prefix noNamespaceSchemaLocation bound to PCMInput.xsd on the root
            ' element.
            namespaces.Add("noNamespaceSchemaLocation", "PCMInput.xsd")

            x.Serialize(objStreamWriter, _xmlType, namespaces)
            objStreamWriter.Close()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the writer when serialization throws; on success it was already closed above,
            ' and closing it again has no effect.
            If objStreamWriter IsNot Nothing Then
                objStreamWriter.Close()
            End If
        End Try
    End Sub ' SerialiseMe
    ''' <summary>
    ''' Load the data from the specified file into the specified object
    ''' </summary>
    ''' <param name="_xmlType">The object to be populated</param>
    ''' <param name="_filename">The file from which the data is to be loaded</param>
    Public Sub UnserialiseMe(ByRef _xmlType As pvXML.IOData, ByVal _filename As String)
        Dim objStreamReader As IO.StreamReader = Nothing
        Try
            Dim x As New System.Xml.Serialization.XmlSerializer(GetType(IOData))

            'use the readerstream again to read the file
            objStreamReader = New IO.StreamReader(_filename)
            'reload the data
            _xmlType = DirectCast(x.Deserialize(objStreamReader), IOData)
        Catch ex As Exception
            ' The caller's variable is passed ByRef and is only replaced on success, so it is set
            ' to Nothing here so that it cannot keep its previous object after a failure.
            _xmlType = Nothing
            Throw ex
        Finally
            If objStreamReader IsNot Nothing Then
                objStreamReader.Close()
            End If
        End Try
    End Sub ' UnserialiseMe
    ''' <summary>
    ''' Rebuilds an Aout from a '#'-separated line, and the number of parts picks the layout. A line
    ''' from GetSTRfromAssetOutput holds 19 values plus an empty part after the final '#', so Split
    ''' gives 20 parts and the long layout is used. Lines with 15 or fewer parts use a short layout
    ''' that has no rr2a, rr1a, rr3b, rr2b or rr1b, where parts 12 and 13 are rrbs and wal.
    ''' </summary>
    Public Function GetAssetOutputfromString(ByVal strInput As String) As Aout
        Dim l As New Aout
        Dim strSep() As String = Nothing
        strSep = strInput.Split(CChar("#"))

        Select Case strSep.Count
            Case Is > 15
                If strSep.Count >= 1 Then l.AID = strSep(0)
                If strSep.Count >= 3 Then l.AType = strSep(1)
                ' Double.TryParse parses with the current culture, the same culture ToString used
                ' to write the line, and sets the field to 0 when the text is not a number.
                If strSep.Count >= 4 Then Double.TryParse(strSep(2), l.el)
                If strSep.Count >= 5 Then l.ind = strSep(3)
                If strSep.Count >= 6 Then l.ocs = strSep(4)
                If strSep.Count >= 7 Then Double.TryParse(strSep(5), l.pd10y)
                If strSep.Count >= 8 Then Double.TryParse(strSep(6), l.pd1y)
                If strSep.Count >= 9 Then Double.TryParse(strSep(7), l.pdm)
                If strSep.Count >= 10 Then Double.TryParse(strSep(8), l.pdwal)
                If strSep.Count >= 11 Then l.ra = strSep(9)
                If strSep.Count >= 12 Then Double.TryParse(strSep(10), l.rr3a)
                If strSep.Count >= 13 Then Double.TryParse(strSep(11), l.rr2a)
                If strSep.Count >= 14 Then Double.TryParse(strSep(12), l.rr1a)
                If strSep.Count >= 15 Then Double.TryParse(strSep(13), l.rr3b)
                If strSep.Count >= 16 Then Double.TryParse(strSep(14), l.rr2b)
                If strSep.Count >= 16 Then Double.TryParse(strSep(15), l.rr1b)
                If strSep.Count >= 17 Then Double.TryParse(strSep(16), l.rrbs)
                If strSep.Count >= 18 Then Double.TryParse(strSep(17), l.wal)
                If strSep.Count >= 19 Then l.ze = strSep(18)
            Case Else
                If strSep.Count >= 1 Then l.AID = strSep(0)
                If strSep.Count >= 2 Then l.AType = strSep(1)
                If strSep.Count >= 3 Then Double.TryParse(strSep(2), l.el)
                If strSep.Count >= 4 Then l.ind = strSep(3)
                If strSep.Count >= 5 Then l.ocs = strSep(4)
                If strSep.Count >= 6 Then Double.TryParse(strSep(5), l.pd10y)
                If strSep.Count >= 7 Then Double.TryParse(strSep(6), l.pd1y)
                If strSep.Count >= 8 Then Double.TryParse(strSep(7), l.pdm)
                If strSep.Count >= 9 Then Double.TryParse(strSep(8), l.pdwal)
                If strSep.Count >= 10 Then l.ra = strSep(9)
                If strSep.Count >= 11 Then Double.TryParse(strSep(10), l.rr3a)
                If strSep.Count >= 12 Then Double.TryParse(strSep(11), l.rrbs)
                If strSep.Count >= 13 Then Double.TryParse(strSep(12), l.wal)
                If strSep.Count >= 14 Then l.ze = strSep(13)

        End Select

        Return l
    End Function ' GetAssetOutputfromString

    ''' <summary>
    ''' Writes all 19 fields in the order the long layout of GetAssetOutputfromString reads them,
    ''' each followed by '#', so the result ends with a trailing '#'.
    ''' </summary>
    Public Function GetSTRfromAssetOutput(ByVal aOutInput As Aout) As String
        Dim outString As String = ""

        With aOutInput
            outString = outString + .AID.ToString + "#"
            outString = outString + .AType.ToString + "#"
            outString = outString + .el.ToString + "#"
            outString = outString + .ind.ToString + "#"
            outString = outString + .ocs.ToString + "#"
            outString = outString + .pd10y.ToString + "#"
            outString = outString + .pd1y.ToString + "#"
            outString = outString + .pdm.ToString + "#"
            outString = outString + .pdwal.ToString + "#"
            outString = outString + .ra.ToString + "#"
            outString = outString + .rr3a.ToString + "#"
            outString = outString + .rr2a.ToString + "#"
            outString = outString + .rr1a.ToString + "#"
            outString = outString + .rr3b.ToString + "#"
            outString = outString + .rr2b.ToString + "#"
            outString = outString + .rr1b.ToString + "#"
            outString = outString + .rrbs.ToString + "#"
            outString = outString + .wal.ToString + "#"
            outString = outString + .ze.ToString + "#"
        End With
        Return outString
    End Function 'GetSTRfromAssetOutput
End Module
End Namespace
