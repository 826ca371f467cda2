''' <summary>
''' Event argument types that each take their values once in the constructor and expose them only
''' through read-only properties. They carry, in turn, a data gathering state, a plot name with its
''' item set, a single data item with an optional plot name, and a data source.
''' </summary>
Public Class StateEventArgs
    Inherits EventArgs

    Private _state As DataGatheringStates

    Public Sub New(state As DataGatheringStates)
        _state = state
    End Sub

    Public ReadOnly Property State As DataGatheringStates
        Get
            Return _state
        End Get
    End Property
End Class

Public Class GatheredDataEventArgs
    Inherits EventArgs

    Private _plot_name As String
    Private _itemSet As DataItemSet

    ''' <summary>
    ''' The item set is kept by reference, so handlers see any later changes made to that set.
    ''' </summary>
    Public Sub New(plot_name As String, itemSet As DataItemSet)
        _plot_name = plot_name
        _itemSet = itemSet
    End Sub

    Public ReadOnly Property Plot_Name As String
        Get
            Return _plot_name
        End Get
    End Property

    Public ReadOnly Property Data As DataItemSet
        Get
            Return _itemSet
        End Get
    End Property
End Class

Public Class DataItemEventArgs
    Inherits EventArgs

    Private _item As IDataItem
    Private _plot_name As String

    ''' <summary>
    ''' With this constructor Plot_Name returns Nothing, so handlers must accept events that name no
    ''' plot.
    ''' </summary>
    Public Sub New(item As IDataItem)
        _item = item
        _plot_name = Nothing
    End Sub

    Public Sub New(item As IDataItem, plot_name As String)
        _item = item
        _plot_name = plot_name
    End Sub

    Public ReadOnly Property Item As IDataItem
        Get
            Return _item
        End Get
    End Property

    Public ReadOnly Property Plot_Name As String
        Get
            Return _plot_name
        End Get
    End Property
End Class

Public Class DataSourceEventArgs
    Inherits EventArgs

    Private _item As IDataSource

    Public Sub New(item As IDataSource)
        _item = item
    End Sub

    Public ReadOnly Property Item As IDataSource
        Get
            Return _item
        End Get
    End Property
End Class
