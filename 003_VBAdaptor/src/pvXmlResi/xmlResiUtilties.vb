' Reads a residential model configuration XML file with XPath, in which each Config/Country
' element holds its Code, its coded Lists of items and its model assumptions. Two helpers list the
' country codes and the assumption codes. getResi2DMatrix loads one two-dimensional assumption of
' one country into a pvDataTable, resolving each cell's numeric indexes to item names through the
' lists that the assumption's dimensions refer to. Each call opens and parses the file again.
Imports System.Xml.XPath

Namespace pvXmlResi
Public Module xmlResiUtilties

    ''' <summary>
    ''' Returns the Code of each Config/Country in document order; any error, such as a missing file
    ''' or a Country without a Code, is swallowed and the codes collected so far are returned.
    ''' </summary>
    Public Function getResiCountries(ByVal _filename As String) As List(Of String)
        Dim lstOut As New List(Of String)
        Dim doc As XPathDocument
        Dim nav As XPathNavigator
        Dim ni As XPathNodeIterator
        Try
            doc = New XPathDocument(_filename)
            nav = doc.CreateNavigator()

            ni = nav.Select("Config/Country")
            For Each n As XPathNavigator In ni
                lstOut.Add(n.SelectSingleNode("Code").Value)
            Next
        Catch ex As Exception

        End Try
        Return lstOut

    End Function

    Public Function getResiAssumptionList(ByVal _filename As String) As List(Of String)
        Dim lstOut As New List(Of String)
        Dim doc As XPathDocument
        Dim nav As XPathNavigator
        Dim ni As XPathNodeIterator
        Try
            doc = New XPathDocument(_filename)
            nav = doc.CreateNavigator()

            ' Assumption codes always come from the country coded UK, whatever countries the file
            ' holds; if UK is absent, SelectSingleNode returns Nothing, the call throws, and an
            ' empty list is returned.
            ni = nav.SelectSingleNode("Config/Country[Code = 'UK']").Select("Model/Assumptions/ModelAssumptions/AssumptionGroup/Assumption")
            For Each n As XPathNavigator In ni
                lstOut.Add(n.SelectSingleNode("Code").Value)
            Next
        Catch ex As Exception

        End Try
        Return lstOut
    End Function

    Public Function getResi2DMatrix(ByVal _filename As String, _
                                    ByVal assumptionCode As String, _
                                    ByVal countryCode As String) As pvDataTable
        Dim lstRows As New List(Of String)
        Dim lstCols As New List(Of String)
        Dim doc As XPathDocument
        Dim nav As XPathNavigator
        Dim navCountry As XPathNavigator
        Dim navList As XPathNavigator
        Dim ni As XPathNodeIterator

        Dim pvOut As New pvDataTable
        Dim maxRows, maxCols As Integer
        Dim navAssumption As XPathNavigator
        Dim parentListCodeRow, parentListCodeCol As String
        Dim parentListRow, parentListCol As XPathNavigator

        Try
            doc = New XPathDocument(_filename)
            nav = doc.CreateNavigator()

            ' Country and assumption are found by code; if either is absent the navigator is
            ' Nothing, its next use throws, and the exception reaches the caller.
            navCountry = nav.SelectSingleNode("Config/Country[Code = '" & countryCode & "']")
            navList = navCountry.SelectSingleNode("Lists")
            maxRows = 0
            maxCols = 0

            navAssumption = navCountry.SelectSingleNode("Model/Assumptions/ModelAssumptions/AssumptionGroup/Assumption[Code = '" & assumptionCode & "']")
            pvOut.TableName = navAssumption.SelectSingleNode("Name").Value
            pvOut.RowDimName = navAssumption.SelectSingleNode("Matrix2D/Indexes/Dim1/Name").Value
            parentListCodeRow = navAssumption.SelectSingleNode("Matrix2D/Indexes/Dim1/ListCode").Value
            ' Each dimension names a ListCode, and the List with that code under the same country
            ' supplies the item names for that axis.
            parentListRow = navCountry.SelectSingleNode("Lists/List[Code = '" + parentListCodeRow + "' ]")
            pvOut.ColDimName = navAssumption.SelectSingleNode("Matrix2D/Indexes/Dim2/Name").Value
            parentListCodeCol = navAssumption.SelectSingleNode("Matrix2D/Indexes/Dim2/ListCode").Value
            parentListCol = navCountry.SelectSingleNode("Lists/List[Code = '" + parentListCodeCol + "' ]")


            ni = navAssumption.Select("Matrix2D/Cell")

            Dim idx1, idx2 As Integer
            Dim idx1name, idx2name As String
            Dim cellVal As Double
            For Each n As XPathNavigator In ni
                ' IDX1 is matched against Item ID in Dim1's list for the row name, and IDX2
                ' against Dim2's list for the column name; an index with no matching item makes
                ' Value throw.
                idx1 = CInt(n.SelectSingleNode("IDX1").Value)
                idx1name = parentListRow.SelectSingleNode("Items/Item[ID = '" & idx1 & "' ]/Name").Value
                idx2 = CInt(n.SelectSingleNode("IDX2").Value)
                idx2name = parentListCol.SelectSingleNode("Items/Item[ID = '" & idx2 & "' ]/Name").Value
                cellVal = CDbl(n.SelectSingleNode("Value").Value)
                ' addEntry takes the column index and name before the row ones.
                pvOut.addEntry(idx2, idx1, idx2name, idx1name, cellVal)
                If idx1 > maxRows Then maxRows = idx1
                If idx2 > maxCols Then maxCols = idx2
            Next

            ' MaxRow and MaxCol are the largest indexes seen, not counts: cells with IDX1 values
            ' 1, 2 and 5 give MaxRow 5, and with no cells both stay 0.
            pvOut.MaxCol = maxCols
            pvOut.MaxRow = maxRows

        Catch ex As Exception
            Throw ex
        End Try

        Return pvOut
    End Function
End Module
End Namespace
