''' <summary>
''' Collects sparse numeric cells with row and column labels and exports them as a dense 2D array
''' and two label arrays. Each cell is stored under the key row * 10000 + col. The exporters assume
''' 1-based indices: output cell (r, c) reads key (r + 1) * 10000 + c + 1, and the label at index k
''' fills slot k - 1. addEntry never updates MaxRow or MaxCol, so the caller must set them before
''' calling get2DArray.
''' </summary>
Public Class pvDataTable

    Private tableName_ As String
    Private rowDimName_ As String
    Private colDimName_ As String
    Private rowLabel_ As New Dictionary(Of Integer, String)()
    Private colLabel_ As New Dictionary(Of Integer, String)()
    Private table_ As New Dictionary(Of Integer, Double)
    Private maxCol_ As Integer = 0
    Private maxRow_ As Integer = 0

    Public Property TableName As String
        Get
            Return tableName_
        End Get
        Set(value As String)
            tableName_ = value
        End Set
    End Property

    Public Property RowDimName As String
        Get
            Return rowDimName_
        End Get
        Set(value As String)
            rowDimName_ = value
        End Set
    End Property

    Public Property ColDimName As String
        Get
            Return colDimName_
        End Get
        Set(value As String)
            colDimName_ = value
        End Set
    End Property

    Public Property MaxCol As Integer
        Get
            Return maxCol_
        End Get
        Set(value As Integer)
            maxCol_ = value
        End Set
    End Property

    Public Property MaxRow As Integer
        Get
            Return maxRow_
        End Get
        Set(value As Integer)
            maxRow_ = value
        End Set
    End Property

    ''' <summary>
    ''' Ignores negative indices and keeps the first label seen for an index; adding the same cell
    ''' twice throws from Dictionary.Add. For example, row 3 and col 12 give key 30012, and keys
    ''' stay distinct only while col is below 10000.
    ''' </summary>
    Public Sub addEntry(col As Integer, row As Integer, colLabel As String, rowLabel As String, value As Double)
        If row >= 0 And col >= 0 Then
            If Not colLabel_.ContainsKey(col) Then
                colLabel_.Add(col, colLabel)
            End If
            If Not rowLabel_.ContainsKey(row) Then
                rowLabel_.Add(row, rowLabel)
            End If
            table_.Add(row * 10000 + col, value)
        End If
    End Sub

    Public Function getRowLabel1DArray() As String()

        ' Labels must use indices 1 to Count with no gaps; for example, labels at 1, 2 and 3 fill
        ' a three-slot array, and any other index falls outside it.
        Dim retval(rowLabel_.Count - 1) As String
        For Each kvp As KeyValuePair(Of Integer, String) In rowLabel_
            retval(kvp.Key - 1) = kvp.Value
        Next
        Return retval

    End Function

    Public Function getColLabel1DArray() As String()

        Dim retval(colLabel_.Count - 1) As String
        For Each kvp As KeyValuePair(Of Integer, String) In colLabel_
            retval(kvp.Key - 1) = kvp.Value
        Next
        Return retval

    End Function

    Public Function get2DArray() As Double(,)

        ' Sized from the caller-set MaxRow and MaxCol; a zero in either gives an empty dimension.
        Dim table(maxRow_ - 1, maxCol_ - 1) As Double

        For row As Integer = 0 To table.GetUpperBound(0)
            For col As Integer = 0 To table.GetUpperBound(1)

                Dim temp As Double = 0
                Dim key As Integer = (row + 1) * 10000 + col + 1
                If table_.TryGetValue(key, temp) Then
                    table(row, col) = temp
                Else
                    ' Cells never added come out as 0.
                    table(row, col) = 0
                End If

            Next
        Next

        Return table

    End Function

End Class
