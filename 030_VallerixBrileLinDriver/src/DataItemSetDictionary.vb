''' <summary>
''' Holds DataItemSet objects by name and raises ItemAdded, ItemRemoved or Cleared after each add,
''' successful remove or clear. The events come only through these Overloads members, so calls made
''' through a base Dictionary reference skip them. Remove returns False, with no event, for an
''' absent name.
''' </summary>
Public Class DataItemSetDictionary
    Inherits Dictionary(Of String, DataItemSet)

#Region "Events"
    Public Event ItemAdded(ByVal sender As Object, ByVal e As DataItemSetEventArgs)
    Public Event ItemRemoved(ByVal sender As Object, ByVal e As DataItemSetEventArgs)
    Public Event Cleared(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region
    Public Overloads Sub Add(ByVal name As String, ByRef item As DataItemSet)
        MyBase.Add(name, item)
        RaiseEvent ItemAdded(Me, New DataItemSetEventArgs(item))
    End Sub

    Public Overloads Function Remove(ByVal name As String) As Boolean
        If Me.ContainsKey(name) Then
            Dim pt As DataItemSet = Me.Item(name)
            If MyBase.Remove(name) Then
                RaiseEvent ItemRemoved(Me, New DataItemSetEventArgs(pt))
                Return True
            End If
        End If
        Return False
    End Function
    Public Overloads Sub Clear()
        MyBase.Clear()
        RaiseEvent Cleared(Me, New System.EventArgs)
    End Sub
End Class
