' A dictionary whose Sort reorders its entries by comparing their values, used to order registered
' services. Sort copies each pair into a KeyValuePairComparable, sorts that list, then clears the
' dictionary and adds the pairs back in sorted order.
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Collections

Namespace Global.Vallerix.Services
  Public Class SortedDictionaryByValue(Of TKey, TValue)
    Inherits ObservableDictionary(Of TKey, TValue)

    Public Sub New()
      MyBase.New()
    End Sub

    Public Overloads Sub Sort()
      Dim l As New List(Of KeyValuePairComparable(Of TKey, TValue))
      Dim kvp As KeyValuePairComparable(Of TKey, TValue)
      For Each vkp As KeyValuePair(Of TKey, TValue) In Me
        ' The value is passed where IComparable(Of TValue) is expected, so every value must
        ' implement it or the conversion fails.
        kvp = New KeyValuePairComparable(Of TKey, TValue)(vkp.Key, vkp.Value)
        l.Add(kvp)
      Next
      l.Sort()

      ' Rebuilding the contents is how the new order takes effect; the keys and values themselves
      ' are unchanged.
      Me.Clear()

      For Each kvp In l
        Me.Add(kvp.Key, kvp.Value)
      Next

    End Sub
  End Class

  Public Structure KeyValuePairComparable(Of TKey, TValue)
    Implements IComparable(Of KeyValuePairComparable(Of TKey, TValue))

    Private pKey As Object
    Private pValue As IComparable(Of TValue)

    Public Sub New(key As Object, value As IComparable(Of TValue))
      pKey = key
      pValue = value
    End Sub

    Public ReadOnly Property Key As Object
      Get
        Return pKey
      End Get
    End Property

    Public ReadOnly Property Value As IComparable(Of TValue)
      Get
        Return pValue
      End Get
    End Property

    Public Function CompareTo(ByVal other As KeyValuePairComparable(Of TKey, TValue)) As Integer Implements IComparable(Of KeyValuePairComparable(Of TKey, TValue)).CompareTo
      ' Only the values are compared and keys play no part; List.Sort does not keep the earlier
      ' order of equal values.
      Return pValue.CompareTo(other.Value)
    End Function

  End Structure


End Namespace
