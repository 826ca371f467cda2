' A named series of Double values with units and a sort index, plus Calculate and a ValuesChanged
' event.
Namespace Vallerix.BrileLin.Driver

  Public Interface IDataItem
    ReadOnly Property Name() As String
    ReadOnly Property Units() As String
    ReadOnly Property SortIndex() As Integer
    Property Values() As System.Collections.Generic.List(Of Double)
    Sub Calculate()
    Event ValuesChanged(ByVal sender As Object, ByVal e As System.EventArgs)
  End Interface

End Namespace
