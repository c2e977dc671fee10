' Holds two XlCoordinate corners, top-left and bottom-right, and measures between them: the
' straight-line distance, and the signed row and column offsets of the second corner from the
' first.
Namespace PcmTypes
''' <summary>Pair of pair coordinate
'''
''' Pair of pair coordinates.
'''
''' </summary>
Public Class CoordinatePair

   Private crd1_ As XlCoordinate
   Private crd2_ As XlCoordinate

    Public Sub New(_TopLeft As XlCoordinate, _BottomRight As XlCoordinate)

        crd1_ = _TopLeft
        crd2_ = _BottomRight

    End Sub

   ''' <summary>
   ''' Euclidean distance counted in cells; for example, (1,1) to (4,5) gives Sqrt(9 + 16) = 5.
   ''' </summary>
   Function Distance() As Double
      Return Math.Sqrt((crd1_.Row - crd2_.Row) ^ 2 + (crd1_.Col - crd2_.Col) ^ 2)
   End Function
   ''' <summary>
   ''' Signed row offset, BottomRight minus TopLeft, taken through RelativeTo; for example, (2,1) to
   ''' (6,3) gives 4.
   ''' </summary>
   Function DistanceX() As Double
      Return crd2_.RelativeTo(crd1_).Row
   End Function
   Function DistanceY() As Double
      Return crd2_.RelativeTo(crd1_).Col
   End Function

   Public Property TopLeft() As XlCoordinate
      Get
         Return crd1_
      End Get
      Set(ByVal crd As XlCoordinate)
         crd1_ = crd
      End Set
   End Property

   Public Property BottomRight() As XlCoordinate
      Get
         Return crd2_
      End Get
      Set(ByVal crd As XlCoordinate)
         crd2_ = crd
      End Set
   End Property

End Class ' Coordinate Pair
End Namespace
