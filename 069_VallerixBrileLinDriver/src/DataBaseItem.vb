' Base class for a named data series with units, a sort position and a list of Double values,
' keeping its Controller for derived classes. Replacing the whole Values list raises
' ValuesChanged, and items order themselves by SortIndex when sorted.
Option Explicit On
Option Strict On
Imports Vallerix.Diagnostics

Namespace Vallerix.BrileLin.Driver
Friend Class DataBaseItem
    Implements IDataItem, IComparable(Of IDataItem)

#Region "Decls"
    Protected mName As String
    Protected mUnits As String
    Protected mValues As New List(Of Double)
    Protected mSortIndex As Integer
    Protected _controller As Controller

#End Region

#Region "Constructors"
    Public Sub New(ByRef controller As Controller, ByVal name As String, ByVal units As String, ByVal sortIndex As Integer)
        MyBase.New()
        Me._controller = controller
        Me.mName = name
        Me.mUnits = units
        Me.mSortIndex = sortIndex
    End Sub
#End Region

#Region "Interface"
    Public ReadOnly Property Name() As String Implements IDataItem.Name
        Get
            Return Me.mName
        End Get
    End Property
    Public ReadOnly Property Units() As String Implements IDataItem.Units
        Get
            Return Me.mUnits
        End Get
    End Property
    Public ReadOnly Property SortIndex() As Integer Implements IDataItem.SortIndex
        Get
            Return Me.mSortIndex
        End Get
    End Property
    Public Property Values() As List(Of Double) Implements IDataItem.Values
        Get
            Return Me.mValues
        End Get
        Set(ByVal value As List(Of Double))
            ' Only assigning a new list raises the event; adding to the list returned by the
            ' getter changes it without notice.
            Me.mValues = value
            RaiseEvent ValuesChanged(Me, New System.EventArgs)
        End Set
    End Property
    Public Event ValuesChanged As IDataItem.ValuesChangedEventHandler Implements IDataItem.ValuesChanged
#End Region

#Region "Implementations"

#End Region

#Region "Functions"
    ''' <summary>
    ''' Does nothing here; overriding classes supply the computation.
    ''' </summary>
    Public Overridable Sub Calculate() Implements IDataItem.Calculate

    End Sub
    Public Overloads Function CompareTo(ByVal other As IDataItem) As Integer Implements IComparable(Of IDataItem).CompareTo
        ' Orders by SortIndex alone, so items with equal indices compare as 0 whatever their
        ' names. A Nothing argument throws a NullReferenceException.
        Return Me.mSortIndex.CompareTo(other.SortIndex)
    End Function
#End Region

End Class
End Namespace
