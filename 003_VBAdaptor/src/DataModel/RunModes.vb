Namespace DataModel

''' <summary>
''' Orders strings ignoring surrounding spaces and letter case. Used as a dictionary comparer, "Abc"
''' and " abc " are the same key, so adding both to a SortedDictionary throws ArgumentException.
''' </summary>
Public Class LowerCaseComparer
  Implements IComparer(Of String)

  Public Overridable Function Compare(ByVal x As String, ByVal y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare
    ' Trim turns Nothing into an empty string, so Nothing compares equal to "" and to all-space
    ' strings.
    x = LCase(Trim(x))
    y = LCase(Trim(y))

    ' The < and > operators follow the project's Option Compare setting.
    If x < y Then Return -1
    If x > y Then Return 1
    Return 0
  End Function 'Compare

End Class  'LowerCaseComparer


Public Class LowerCaseComparerDescend
  Inherits LowerCaseComparer
  ''' <summary>
  ''' MyBase.Compare only returns -1, 0 or 1, so negating it cannot overflow.
  ''' </summary>
  Public Overrides Function Compare(ByVal x As String, ByVal y As String) As Integer
    Return MyBase.Compare(x, y) * -1
  End Function 'Compare
End Class  'LowerCaseComparerDescend

Public Class NumericComparerInt
  Implements IComparer(Of Int32)

  ''' <summary>
  ''' This returns -1/0/1 instead of x - y, which would overflow for inputs like Int32.MinValue and
  ''' 1.
  ''' </summary>
  Public Overridable Function Compare(ByVal x As Int32, ByVal y As Int32) As Integer Implements System.Collections.Generic.IComparer(Of Int32).Compare
    If x < y Then Return -1
    If x > y Then Return 1
    Return 0
  End Function 'Compare

End Class  'NumericComparerInt


Public Class NumericComparerIntDescend
  Inherits NumericComparerInt
  ''' <summary>
  ''' Compare is Overridable and bound to the interface in the base class, so calls through
  ''' IComparer(Of Int32) reach this override.
  ''' </summary>
  Public Overrides Function Compare(ByVal x As Int32, ByVal y As Int32) As Integer
    Return MyBase.Compare(x, y) * -1
  End Function 'Compare
End Class  'NumericComparerIntDescend


''' <summary>
''' An object that represents a mapping from a string (AutoEnvironmentVariable) to an arbitrary type V (that may be an enum)
''' This mapping is type safe
''' </summary>
''' <typeparam name="V"></typeparam>
''' <remarks></remarks>
Public Class Lookup(Of V)

  Private mapping_ As SortedDictionary(Of String, V)
  Private cmp_ As LowerCaseComparer

  Public Property Map() As SortedDictionary(Of String, V)
    Get
      Return mapping_
    End Get
    Set(ByVal value As SortedDictionary(Of String, V))
      mapping_ = value
    End Set
  End Property  'Map


  Sub New()
    cmp_ = New LowerCaseComparer()
    ' The lower-case comparer makes key lookups ignore case and surrounding spaces.
    mapping_ = New SortedDictionary(Of String, V)(cmp_)
  End Sub  ' new

  Sub New(ByVal value As SortedDictionary(Of String, V))
    cmp_ = New LowerCaseComparer()
    ' Entries are copied into a new dictionary, so later changes to value do not reach this
    ' Lookup.
    mapping_ = New SortedDictionary(Of String, V)(value, cmp_)
  End Sub  ' new

  ''' <summary>
  ''' Return the mapping of this object as a dimensionless array
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Array() As V()
    Get
      '### NOTE THAT THIS RELIES ON THE ORDER DEFINED IN THE DICTIONARY BEING STABLE
      ' BETWEEN CALLS TO ITS PROPERTIES. (IE THE ORDER OF KEY AND VALUE PROPERTIES IS UNDEFINED)
      Dim arr(Me.Map.Count - 1) As V
      ' An empty map gives arr(-1), a zero-length array.
      Me.Map.Values.CopyTo(arr, 0)
      Return arr
    End Get
  End Property  'Array

  Public Shared Widening Operator CType(ByVal value As SortedDictionary(Of String, V)) As Lookup(Of V)
    ' This builds a separate Lookup holding copies of the entries.
    Return New Lookup(Of V)(value)
  End Operator

  Public Shared Widening Operator CType(ByVal value As Lookup(Of V)) As SortedDictionary(Of String, V)
    ' This returns the live dictionary, so changes made through it alter this Lookup.
    Return value.Map
  End Operator

End Class  ' Lookup

''' <summary>
''' An object that holds a collection of (Id,Lookup) pairs, i.e. Ids (as keys) and Lookups (as values)
''' where Id is an enum
''' This container allows for member access using notation MyLook(Enum.Member)
''' which is huge compared to the clumsy lookups of old (Hashtable("Argh")
''' </summary>
''' <remarks></remarks>
Public Class Lookups(Of Id, V)

  Private Mappings_ As New SortedDictionary(Of Id, Lookup(Of V))

  ''' <summary>
  ''' Constructor no params
  ''' </summary>
  ''' <remarks></remarks>
  Sub New()
  End Sub  ' new

  ''' <summary>
  ''' Constructor with given key pair
  ''' </summary>
  ''' <param name="_id"></param>
  ''' <param name="_lookup"></param>
  ''' <remarks></remarks>
  Sub New(ByVal _id As Id, ByVal _lookup As Lookup(Of V))
    Me.Mappings_.Add(_id, _lookup)
  End Sub  ' new

  ''' <summary>
  ''' Accessor for mapping pairs
  ''' </summary>
  ''' <param name="_Id"></param>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Default Public Property Mapping(ByVal _Id As Id) As Lookup(Of V)
    Get
      ' An Id value outside the enum returns this fresh empty Lookup. A defined Id that was never
      ' set returns Nothing, because TryGetValue overwrites l.
      Dim l As Lookup(Of V) = New Lookup(Of V)

      ' IsDefined throws ArgumentException unless Id is an enum type. Combined flag values count
      ' as undefined.
      If [Enum].IsDefined(GetType(Id), _Id) Then
        Mappings_.TryGetValue(_Id, l)
      End If
      Return l
    End Get
    Set(ByVal value As Lookup(Of V))
      ' Values outside the enum are ignored silently, not stored.
      If [Enum].IsDefined(GetType(Id), _Id) Then
        If Not Mappings_.ContainsKey(_Id) Then
          Mappings_.Add(_Id, value)
        Else
          Mappings_.Item(_Id) = value
        End If
      End If
    End Set
  End Property  'Mapping

  Public ReadOnly Property AllValid() As Boolean
    Get
      ' Run this thing as a sanity check on startup
      ' Works like ReportAdaptors, find documentation there
      Dim ret As Boolean = True
      Dim el As Boolean
      ' The loop stops at the first enum member with no stored Lookup.
      For Each en As Id In [Enum].GetValues(GetType(Id))
        el = Me.IsValid(en)
        If Not el Then
          ret = el
          Exit For
        End If
      Next
      Return ret
    End Get
  End Property  'AllValid

  Public ReadOnly Property IsValid(ByVal en As Id) As Boolean
    Get
      Dim m As Lookup(Of V) = Me.Mapping(en)
      ' This is false only for a defined Id that has no entry. See the Mapping getter.
      Return (m IsNot Nothing)
    End Get
  End Property

End Class  ' Lookups

Public Class RunModes
  ' Flags that are turned on/off once on initialisation by the ribbon buttons
  ' that set whether we want to run in verbose or silent mode,
  ' or in normal vs development mode

  Protected verbose_ As Boolean
  Protected batch_ As Boolean
  Protected internal_ As Boolean

  Public Sub New()
    ' A new instance starts with all three flags False.
    NormalMode()
  End Sub

  Public Property Verbose() As Boolean
    Get
      Return verbose_
    End Get
    Set(ByVal value As Boolean)
      verbose_ = value
    End Set
  End Property

  Public Property BatchRun() As Boolean
    Get
      Return batch_
    End Get
    Set(ByVal value As Boolean)
      batch_ = value
    End Set
  End Property

  Public Property Internal() As Boolean
    Get
      Return internal_
    End Get
    Set(ByVal value As Boolean)
      internal_ = value
    End Set
  End Property

  Public Sub NormalMode()
    Verbose = False
    BatchRun = False
    Internal = False
  End Sub

End Class
End Namespace
