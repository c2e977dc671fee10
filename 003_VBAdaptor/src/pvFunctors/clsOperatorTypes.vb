Namespace pvFunctors
''' <summary>
''' Holds a copy of the values and a cursor that starts at 0. Each Equality call checks the next
''' value in turn, and nothing stops the cursor at the end of the array.
''' </summary>
Public Class Comparison(Of T As IComparable)

    Protected arr_() As T
    Protected pos_ As Integer
    Protected Const posStart As Integer = 0

    Public Sub New(ByVal _in As T())

        ' Reset only sets pos_, so running it before arr_ is assigned is harmless.
        Reset()
        arr_ = _in

    End Sub

    ''' <summary>
    ''' To handle a value equality operator as an array
    ''' this function allows iterating over a set of values 
    ''' sequentially without having comparison values passed 
    ''' as a parameter. The iterator is a pre-incrementer.
    ''' Its range is defined as follows arr_(pos_-1)
    ''' </summary>
    ''' <param name="_val"></param>
    ''' <returns></returns>
    ''' <remarks>is arr_(pos_-1) = _val true</remarks>
    Public Function Equality(ByVal _val As T) As Boolean

        ' The cursor moves before the check, so the first call after Reset compares arr_(0). A
        ' call past the last element throws IndexOutOfRangeException.
        pos_ += 1
        Return arr_(pos_ - 1).Equals(_val)

    End Function

    Public Sub Reset(Optional _index As Integer = 0)

        ' enfore implicit constraint
        ' port checking in case of vlaue lower than 0.
        pos_ = Math.Max(_index, posStart)

    End Sub


End Class


Public Class ListComparison(Of T As {IComparable, New})
    Inherits Comparison(Of T)

    Public Sub New(ByVal _lst As List(Of T))
        ' For an empty list this builds New T(-1) {}, a zero-length array, so any Equality call
        ' throws.
        MyBase.New(New T(_lst.Count - 1) {})
        Dim lst As New List(Of T)(_lst)

        ' The array was sized to the list count, so CopyTo fills it exactly from index 0.
        lst.CopyTo(arr_)

    End Sub

End Class

Public Class KeysComparison(Of T As {IComparable, New}, S)
    Inherits Comparison(Of T)

    Public Sub New(ByVal _in As Dictionary(Of T, S))
        MyBase.New(New T(_in.Count - 1) {})

        ' The array follows the dictionary's enumeration order, so the order of comparisons is set
        ' by the dictionary.
        Dim tab As New Dictionary(Of T, S).KeyCollection(_in)

        'to truly copy the keys of a dictionary object in an array , _
        ' the key collection is copied into the array _
        ' starting at index zero
        tab.CopyTo(arr_, 0)

    End Sub

End Class

Public Class ValsComparison(Of T, S As {IComparable, New})
    Inherits Comparison(Of S)

    Public Sub New(ByVal _in As Dictionary(Of T, S))
        MyBase.New(New S(_in.Count - 1) {})

        Dim tab As New Dictionary(Of T, S).ValueCollection(_in)

        'to truly copy the values of a dictionary object in an array , _
        ' the value collection is copied into the array _
        ' starting at index zero
        tab.CopyTo(arr_, 0)

    End Sub

End Class

End Namespace
