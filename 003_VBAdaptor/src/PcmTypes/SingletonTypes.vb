' Small shared-state and flag types: a generic holder that lazily creates one T and can replace it
' on request, pairs of Boolean flags for a run and for one piece of data, a string-keyed set of
' those data flags that can be forced back to invalid and out of date, and a string switch that
' flips between two values.
Namespace PcmTypes
''' <summary>Singleton wrapper</summary>
Public Class Singleton(Of T As New)

   'singleton
   Private Shared objWrapper_ As Singleton(Of T)

   'singleton (!!!!!!!NO LOGIC ALLOWED!!!!!!!!!!)
   Private Shared obj_ As T
   ''' <summary>
   ''' Set only by Instance; while False, the next Instance call builds a fresh wrapper and a fresh
   ''' T.
   ''' </summary>
   Private Shared created_ As Boolean

   'nope!
   Private Sub New()
      ' Shared fields belong to each closed type, so Singleton(Of A) and Singleton(Of B) keep
      ' separate objects.
      obj_ = New T()
      created_ = False
   End Sub

   ''' <summary>
   ''' Passing True discards the current T and creates a new one; wrappers handed out earlier also
   ''' see the new T, because Obj reads the shared field.
   ''' </summary>
   Public Shared Function Instance(Optional _reset As Boolean = False) As Singleton(Of T)
      If _reset Then created_ = False
      If Not created_ Then
         objWrapper_ = New Singleton(Of T)()
         created_ = True
      End If
      Return objWrapper_
   End Function

   Public ReadOnly Property Obj() As T
      Get
         Return obj_
      End Get
   End Property

End Class

Public Class RunMode

   Private batch_ As Boolean = False
   Private loadCorr_ As Boolean = False

   Public Sub New()
   End Sub

    Public Sub New(_batch As Boolean, _loadcorr As Boolean)
        batch_ = _batch
        loadCorr_ = _loadcorr
    End Sub

   Public Property Batch() As Boolean
      Get
         Return batch_
      End Get
      Set(ByVal _batch As Boolean)
         batch_ = _batch
      End Set
   End Property

   Public Property LoadCorr() As Boolean
      Get
         Return loadCorr_
      End Get
      Set(ByVal _loadcorr As Boolean)
         loadCorr_ = _loadcorr
      End Set
   End Property

End Class

Public Class Status
   ''' <summary>
   ''' A new Status starts as both invalid and out of date until a caller clears the flags.
   ''' </summary>
   Private invalid_ As Boolean = True
   Private outofDate_ As Boolean = True

   Public Sub New()
   End Sub

    Public Sub New(_invalid As Boolean, _outofdate As Boolean)
        invalid_ = _invalid
        outofDate_ = _outofdate
    End Sub

   Public Property IsInvalid() As Boolean
      Get
         Return invalid_
      End Get
      Set(ByVal prop As Boolean)
         invalid_ = prop
      End Set
   End Property

   Public Property IsOutOfDate() As Boolean
      Get
         Return outofDate_
      End Get
      Set(ByVal prop As Boolean)
         outofDate_ = prop
      End Set
   End Property

End Class

Public Class DataStatus
   ''' <summary>
   ''' Entries can only be added through the dictionary returned by AllData, since the class has no
   ''' add method of its own.
   ''' </summary>
   Private dataStatus_ As New Dictionary(Of String, Status)

   Public ReadOnly Property AllData() As Dictionary(Of String, Status)
      Get
         Return dataStatus_
      End Get
   End Property

   ''' <summary>
   ''' Throws ArgumentException for a key that was never added; otherwise it sets both flags on the
   ''' stored Status, because the lookup returns the stored object and not a copy.
   ''' </summary>
   Public Sub Reset(ByVal _key As String)
      If Not dataStatus_.ContainsKey(_key) Then
         Throw New ArgumentException("unknown key " + _key)
      Else
         Dim obj As Status = dataStatus_.Item(_key)
         obj.IsInvalid = True
         obj.IsOutOfDate = True
      End If
   End Sub

   ''' <summary>
   ''' Does nothing on an empty dictionary.
   ''' </summary>
   Public Sub ResetAll()
        For Each obj As Status In dataStatus_.Values
            obj.IsOutOfDate = True
            obj.IsInvalid = True
        Next
   End Sub

End Class

Public Class Toggler

   Private pmString_ As String
   Private ReadOnly state1_ As String
   Private ReadOnly state2_ As String

    Public Sub New(_state1 As String, _state2 As String)
        state1_ = _state1
        state2_ = _state2
        ' Always starts in the first state.
        pmString_ = state1_
    End Sub

   Public ReadOnly Property State() As String
      Get
         Return pmString_
      End Get
   End Property

   ''' <summary>
   ''' The first state is checked first, so if both state strings are equal this is always True.
   ''' </summary>
   Public ReadOnly Property State1() As Boolean
      Get
         Dim result As Boolean = False
            If pmString_ = state1_ Then
                result = True
            ElseIf pmString_ = state2_ Then
                result = False
            Else
                Throw New Exception("Unknown state string")
            End If
            Return result
        End Get
   End Property

   ''' <summary>
   ''' Reading this property changes the state: each read flips to the other string and returns it,
   ''' so merely evaluating it, for example in a debugger watch, also toggles.
   ''' </summary>
   Public ReadOnly Property Toggle() As String
        Get
            If pmString_ = state1_ Then
                pmString_ = state2_
            ElseIf pmString_ = state2_ Then
                pmString_ = state1_
            Else
                Throw New Exception("Unknown state string")
            End If
            Return pmString_
        End Get
   End Property

End Class ' end toggler
End Namespace
