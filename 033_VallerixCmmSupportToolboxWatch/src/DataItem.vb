Imports System.ComponentModel

''' <summary>
''' One watched controller variable (I, P, M or Q), shown as Name, Variable and the polled Value.
''' Macro holds the macro name it was added under; it is saved but not shown.
''' </summary>
Public Class DataItem
    Private mMacro As String
    <Browsable(False)> Public Property Macro() As String
        Get
            Return mMacro
        End Get
        Set(ByVal value As String)
            mMacro = value
        End Set
    End Property

    Public ReadOnly Property Name() As String
        Get
            If mMacro <> "" Then Return mMacro
            Return mVariable
        End Get
    End Property

    Private mVariable As String = ""
    Public Property Variable() As String
        Get
            Return mVariable
        End Get
        Set(ByVal value As String)
            mVariable = value
        End Set
    End Property

    Private mValue As String
    Public Property Value() As String
        Get
            Return mValue
        End Get
        Set(ByVal value As String)
            mValue = value
        End Set
    End Property
End Class

''' <summary>
''' The watch list; DataModified is set when items are added or removed and cleared after open/save.
''' </summary>
Public Class DataItemList
    Inherits BindingList(Of DataItem)

    Public DataModified As Boolean

    Public Sub AddRange(ByVal items As IEnumerable(Of DataItem))
        For Each item As DataItem In items
            Add(item)
        Next
    End Sub

    Public Function ToArray() As DataItem()
        Dim a(Count - 1) As DataItem
        CopyTo(a, 0)
        Return a
    End Function

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As DataItem)
        MyBase.InsertItem(index, item)
        DataModified = True
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        MyBase.RemoveItem(index)
        DataModified = True
    End Sub

    Protected Overrides Sub ClearItems()
        MyBase.ClearItems()
        DataModified = True
    End Sub
End Class
