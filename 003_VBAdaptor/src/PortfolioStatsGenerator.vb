Imports VBAdaptor.pvXML
Public Class PortfolioStatsGenerator : Implements IDisposable

    Protected oblgListCount As Integer = 0
    ''' <summary>
    ''' to generate Traffic light and oblig class distribution chart, an oblig list needs to be generated
    ''' there is no need to include all oblgs, a first list of at most 990 is generated below
    ''' </summary>
    ''' <param name="xmlInput">CLUB data that belongs to the xmlIO class_</param>
    ''' <param name="oblgAsstIdParDic">Dictionary of asset-oblg name/pars (Market Values here)/returned by getOblgParDic</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function generateLargeOblgList(ByRef xmlInput As IOData, ByRef oblgAsstIdParDic As Dictionary(Of String, Double)) As List(Of IODataPtflAsst)


        ' Maps AID to asset, so keys of oblgAsstIdParDic can be turned back into asset objects.
        Dim oblgAssets As New Dictionary(Of String, IODataPtflAsst)
        Dim traversedOblgs As New Dictionary(Of IODataPtflAsst, Double)
        Dim l_lst As New List(Of IODataPtflAsst)

        ' first get all Defined oblgs
        ' This is to deal with the trade place holder
        For Each asst As IODataPtflAsst In xmlInput.Ptfl.Asst

            ' Only assets whose AID is a key in the par dictionary are kept. Two assets with the
            ' same AID make Add throw ArgumentException.
            If oblgAsstIdParDic.ContainsKey(asst.Ain.AID.v) Then
                oblgAssets.Add(asst.Ain.AID.v, asst)

            End If

        Next

        ' Second need to extract O/S trades
        ' that have not yet been allocated to a given real oblg
        ' but still have some residual Par left. (of type undefined or null or other)
        For Each oblg As String In oblgAsstIdParDic.Keys
            ' Output order follows the key order of oblgAsstIdParDic, not the portfolio order.
            ' Keys with no matching asset are skipped.
            If oblgAssets.ContainsKey(oblg) Then l_lst.Add(oblgAssets(oblg))
        Next

        ' we don't  need more than 990 obligs
        If l_lst.Count > 990 Then _
                l_lst.RemoveRange(990, l_lst.Count - 990)

        ' At most 990 entries come back. They are the first 990 in key order, and no ranking by
        ' par happens here, so callers wanting the largest must pass the keys already ordered.
        Return l_lst
    End Function

    ''' <summary>
    ''' Sums Val over the asset's SMECltItem entries. The result is 0 when the type differs or there
    ''' are no items. Only leading spaces are trimmed, so assetType must be lowercase with no
    ''' leading spaces. Non-numeric values make CDbl throw. With no As clause, the Double is
    ''' returned boxed as Object.
    ''' </summary>
    Function getAssClt(ByRef asst As IODataPtflAsst, ByRef assetType As String)
        Dim num As Double
        If LTrim(LCase(asst.Ain.AType.v)) = assetType AndAlso Not asst.Ain.SMECltItem Is Nothing Then
            For Each elem As SMECltItem In asst.Ain.SMECltItem
                num += CDbl(elem.Val.v)
            Next
        End If
        Return num
    End Function

    Private Sub setOblgListCount(ByRef oblgLst As List(Of IODataPtflAsst))
        oblgListCount = oblgLst.Count
    End Sub

    Function getOblgListCount()
        Return oblgListCount
    End Function

    ''' <summary>
    ''' Maps a rating label to a rank from 2 (AAA) to 27 (D), with 28 for "SUM". For example, "BBB-"
    ''' gives 11. The match is case-sensitive, and any unknown label gives 0. The value 1 is never
    ''' returned.
    ''' </summary>
    Function getRatingIdx(ByRef ratingLbl As String) As Integer
        Dim ratingIdx As Integer = 0

        Select Case ratingLbl
            Case "AAA"
                ratingIdx += 2
            Case "AA+"
                ratingIdx += 3
            Case "AA"
                ratingIdx += 4
            Case "AA-"
                ratingIdx += 5
            Case "A+"
                ratingIdx += 6
            Case "A"
                ratingIdx += 7
            Case "A-"
                ratingIdx += 8
            Case "BBB+"
                ratingIdx += 9
            Case "BBB"
                ratingIdx += 10
            Case "BBB-"
                ratingIdx += 11
            Case "BB+"
                ratingIdx += 12
            Case "BB"
                ratingIdx += 13
            Case "BB-"
                ratingIdx += 14
            Case "B+"
                ratingIdx += 15
            Case "B"
                ratingIdx += 16
            Case "B-"
                ratingIdx += 17
            Case "CCC+"
                ratingIdx += 18
            Case "CCC"
                ratingIdx += 19
            Case "CCC-"
                ratingIdx += 20
            Case "CC+"
                ratingIdx += 21
            Case "CC"
                ratingIdx += 22
            Case "CC-"
                ratingIdx += 23
            Case "C+"
                ratingIdx += 24
            Case "C"
                ratingIdx += 25
            Case "C-"
                ratingIdx += 26
            Case "D"
                ratingIdx += 27
            Case "SUM"
                ratingIdx += 28

        End Select
        Return ratingIdx
    End Function

#Region "IDisposable Support"

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Private disposedValue As Boolean = False        ' To detect redundant calls


    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            'no disposable resources needing explicit release for this Class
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
