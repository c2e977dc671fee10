' A mutable integer row and column pair for sheet cells, with offset arithmetic through
' RelativeTo, tests for orthogonally adjacent cells built on it, and value equality on row and
' column.
Namespace PcmTypes
Public Class XlCoordinate
   Private row_ As Integer
   Private col_ As Integer

    Public Sub New(_row As Integer, _col As Integer)

        row_ = _row
        col_ = _col

    End Sub

    ''' <summary>
    ''' Stores the offset from _relativeTo instead of the absolute position; for example, (5,7)
    ''' relative to (2,3) stores (3,4).
    ''' </summary>
    Public Sub New(_row As Integer, _col As Integer, _relativeTo As XlCoordinate)

        row_ = _row - _relativeTo.Row
        col_ = _col - _relativeTo.Col

    End Sub

    Public Sub New(_Coordinate As XlCoordinate)
        Me.New(_Coordinate.Row, _Coordinate.Col)
    End Sub

    Public Sub New(_Coordinate As XlCoordinate, _relativeTo As XlCoordinate)
        Me.New(_Coordinate.Row, _Coordinate.Col, _relativeTo)
    End Sub

   Public Function GetString() As String
      ' Row digits followed directly by column digits with no separator; for example, (3,12) gives
      ' "312".
      Return Me.Row.ToString + Me.Col.ToString
   End Function
   Public Property Row() As Integer
      Get
         Return row_
      End Get
      Set(ByVal _Row As Integer)
         row_ = _Row
      End Set
   End Property

   Public Property Col() As Integer
      Get
         Return col_
      End Get
      Set(ByVal _Col As Integer)
         col_ = _Col
      End Set
   End Property

   ''' <summary>
   ''' Being Default, a(b) means a.RelativeTo(b), a new coordinate that is this one minus _crd.
   ''' </summary>
   Default Public ReadOnly Property RelativeTo(_crd As XlCoordinate) As XlCoordinate
    Get
        Return New XlCoordinate(0, 0) With {
            .Row = Me.Row - _crd.Row,
            .Col = Me.Col - _crd.Col
        }
    End Get
   End Property
   ''' <summary>
   ''' True only for horizontal neighbours: same row and columns exactly one apart, so (2,3) and
   ''' (2,5) give False.
   ''' </summary>
   Public ReadOnly Property SameRowAs(_crd As XlCoordinate) As Boolean
      Get
         Dim result As Boolean = False
         Dim CoordinateRel = Me.RelativeTo(_crd)
            If Math.Abs(CoordinateRel.Col) = 1 And CoordinateRel.Row = 0 Then result = True
            Return result
        End Get
    End Property
    ''' <summary>
    ''' True only for vertical neighbours: same column and rows exactly one apart.
    ''' </summary>
    Public ReadOnly Property SameColAs(_crd As XlCoordinate) As Boolean
        Get
            Dim result As Boolean = False
            Dim CoordinateRel = Me.RelativeTo(_crd)
            If Math.Abs(CoordinateRel.Row) = 1 And CoordinateRel.Col = 0 Then result = True
            Return result
        End Get
    End Property


    Public Overrides Function Equals(ByVal other As Object) As Boolean
        ' An argument that is not an XlCoordinate becomes Nothing here, so the method returns
        ' False.
        Dim otherObj As XlCoordinate = TryCast(other, XlCoordinate)

        'if both are not nothing, then compare objects
        If Me IsNot Nothing And otherObj IsNot Nothing Then
            ' Throws, rather than returning False, when the other object is a different subclass
            ' of XlCoordinate.
            If Me.GetType() Is other.GetType() Then
                Return Equals(Row, otherObj.Row) And Equals(Col, otherObj.Col)
            Else
                Throw New Exception("intPair type mismatch")
            End If
        Else

            'if both are nothing, then they are equal
            If Me Is Nothing And otherObj Is Nothing Then
                Return True

                'one of them is nothing, then they can't be equal
            Else
                Return False
            End If
        End If

    End Function
    ''' <summary>
    ''' GetType is called on both operands, so both must be non-Nothing; a subclass mismatch throws
    ''' as in Equals.
    ''' </summary>
    Public Shared Operator =(left As XlCoordinate, right As XlCoordinate) As Boolean
        If left.GetType() Is right.GetType Then
            Return left.Row = right.Row And left.Col = right.Col
        Else
            Throw New Exception("intPair type mismatch")
        End If
    End Operator
    Public Shared Operator <>(left As XlCoordinate, right As XlCoordinate) As Boolean
        If left.GetType() Is right.GetType Then
            Return Not (left = right)
        Else
            Throw New Exception("intPair type mismatch")
        End If
    End Operator
End Class
End Namespace
