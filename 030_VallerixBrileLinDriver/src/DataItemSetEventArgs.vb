''' <summary>
''' Carries the DataItemSet that an ItemAdded or ItemRemoved event refers to, fixed at construction.
''' </summary>
Public Class DataItemSetEventArgs
    Inherits EventArgs

    Private _itemSet As DataItemSet
    Public Sub New(ByVal itemSet As DataItemSet)
        MyBase.New()
        _itemSet = itemSet
    End Sub

    Public ReadOnly Property ItemSet As DataItemSet
        Get
            Return _itemSet
        End Get
    End Property

End Class
