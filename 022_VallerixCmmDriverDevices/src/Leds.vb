''' <summary>
''' Dictionary of LED channels keyed by channel number that tracks the highest key added through its
''' own Add. MaxNumber therefore starts at 0 and ignores keys of 0 or below. EnableAll reads True if
''' any LED is enabled and, when set, sets every LED's Enable. Reading a missing channel throws, as
''' the Dictionary indexer does.
''' </summary>
Public Class LEDs
    Inherits System.Collections.Generic.Dictionary(Of Integer, LED)
    Implements ILEDs

    Private _maxn As Integer

    Default Public Overloads ReadOnly Property Item(ByVal led As Integer) As LED Implements ILEDs.Item
        Get
            Return MyBase.Item(led)
        End Get
    End Property

    Public Shadows ReadOnly Property Count() As Integer Implements ILEDs.Count
        Get
            Return MyBase.Count
        End Get
    End Property

    Public Shadows Sub Add(ByVal key As Integer, ByVal led As LED)
        If _maxn < key Then
            _maxn = key
        End If
        MyBase.Add(key, led)
    End Sub

    Public ReadOnly Property MaxNumber() As Integer Implements ILEDs.MaxNumber
        Get
            Return (_maxn)
        End Get
    End Property

    Public Property EnableAll() As Boolean
        Get
            Dim ret As Boolean = False
            For Each led As LED In MyBase.Values
                If led.Enable Then ret = True
            Next
            Return ret
        End Get
        Set(ByVal value As Boolean)
            For Each led As LED In MyBase.Values
                led.Enable = value
            Next
        End Set
    End Property

End Class
