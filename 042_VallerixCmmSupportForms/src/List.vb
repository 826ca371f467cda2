''' <summary>
''' Extends ArrayList so that adding, inserting, removing and clearing first change the list and
''' then raise an event with the affected items, so handlers see the updated contents. These members
''' are Overloads, not Overrides, so the events fire only for calls made through a List reference;
''' calls made through an ArrayList reference reach the base methods and raise no events.
''' </summary>
Public Class List
    Inherits System.Collections.ArrayList

    Public Event ItemsAdded(ByVal sender As Object, ByVal e As ListEventArgs)
    Public Event ItemsRemoved(ByVal sender As Object, ByVal e As ListEventArgs)
    Public Event ItemsCleared(ByVal sender As Object, ByVal e As System.EventArgs)

    Overloads Function Add(ByVal value As Object) As Integer
        Dim index As Integer = MyBase.Add(value)
        RaiseEvent ItemsAdded(Me, New ListEventArgs(value))
        Return index
    End Function

    Overloads Sub AddRange(ByVal c As System.Collections.ICollection)
        MyBase.AddRange(c)
        ' One event carries the whole collection, not one event per item.
        RaiseEvent ItemsAdded(Me, New ListEventArgs(c))
    End Sub

    Overloads Sub Insert(ByVal index As Integer, ByVal value As Object)
        MyBase.Insert(index, value)
        RaiseEvent ItemsAdded(Me, New ListEventArgs(value))
    End Sub

    Overloads Sub InsertRange(ByVal index As Integer, ByVal c As System.Collections.ICollection)
        MyBase.InsertRange(index, c)
        RaiseEvent ItemsAdded(Me, New ListEventArgs(c))
    End Sub

    Overloads Sub Remove(ByVal obj As Object)
        MyBase.Remove(obj)
        ' ItemsRemoved fires even when obj was not in the list, because ArrayList.Remove leaves
        ' the list unchanged in that case.
        RaiseEvent ItemsRemoved(Me, New ListEventArgs(obj))
    End Sub

    Overloads Sub RemoveAt(ByVal index As Integer)
        ' The item is read before removal, because afterwards the index holds the next element.
        Dim o As Object = Me.Item(index)
        MyBase.RemoveAt(index)
        RaiseEvent ItemsRemoved(Me, New ListEventArgs(o))
    End Sub

    Overloads Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
        ' GetRange returns a view over this list, so its items are copied before RemoveRange
        ' invalidates that view.
        Dim c As System.Collections.ICollection = New System.Collections.ArrayList(Me.GetRange(index, count))
        MyBase.RemoveRange(index, count)
        RaiseEvent ItemsRemoved(Me, New ListEventArgs(c))
    End Sub

    Overloads Sub Clear()
        MyBase.Clear()
        RaiseEvent ItemsCleared(Me, New System.EventArgs)
    End Sub


End Class

Public Class ListEventArgs
    Inherits System.EventArgs

    Private _items As New ArrayList

    Public Sub New(ByVal item As Object)
        ' An ICollection passed as Object, as Add and Insert do, arrives here and is stored as one
        ' item; only the ICollection overload spreads it into separate items.
        _items.Add(item)
    End Sub

    Public Sub New(ByVal items As ICollection)
        _items.AddRange(items)
    End Sub

    Public ReadOnly Property Items() As ICollection
        Get
            Return _items
        End Get
    End Property
End Class
