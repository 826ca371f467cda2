''' <summary>
''' Keeps temperature sensors in a dictionary keyed by sensor number and exposes it through ITBus.
''' Add stores each sensor and keeps the highest key seen as MaxNumber. The bus-wide error number
''' and ID are not stored here; each read queries the controller passed to the constructor, using
''' M2007 and M2011.
''' </summary>
Public Class TBus
    Inherits Dictionary(Of Integer, TemperatureSensor)
    Implements ITBus

    Public Sub New(ByRef controller As BrileLin.Driver.Controller)
        _controller = controller
    End Sub
    Private _maxn As Integer
    Private _controller As Vallerix.BrileLin.Driver.Controller

    ''' <summary>
    ''' Shadows the dictionary indexer so that ITBus can expose it read-only; a missing key raises
    ''' the dictionary's KeyNotFoundException.
    ''' </summary>
    Public Shadows ReadOnly Property Item(ByVal tmpsensor As Integer) As TemperatureSensor Implements ITBus.Item
        Get
            Return MyBase.Item(tmpsensor)
        End Get
    End Property

    Public Shadows ReadOnly Property Count() As Integer Implements ITBus.Count
        Get
            Return MyBase.Count
        End Get
    End Property

    Public Shadows Sub Add(ByVal key As Integer, ByVal tmpsensor As TemperatureSensor) Implements ITBus.Add
        ' A sensor whose ID equals this literal is still stored but does not raise MaxNumber. For
        ' other sensors, the key only raises MaxNumber when it exceeds the current value, so
        ' adding keys out of order is safe. Reading tmpsensor.ID here queries the controller
        ' twice.
        If tmpsensor.ID <> "00000000000000" _
        AndAlso _maxn < key Then
            _maxn = key
        End If
        MyBase.Add(key, tmpsensor)
    End Sub

    Public ReadOnly Property MaxNumber() As Integer Implements ITBus.MaxNumber
        Get
            Return _maxn
        End Get
    End Property

    Public ReadOnly Property ErrorNumber() As Double Implements ITBus.ErrorNumber
        Get
            Return _controller.SendQuery("M2007")
        End Get
    End Property

    Public ReadOnly Property ID() As Integer Implements ITBus.ID
        Get
            Return _controller.SendQueryInt("M2011")
        End Get
    End Property

    Public Overloads ReadOnly Property Values() As System.Collections.Generic.Dictionary(Of Integer, TemperatureSensor).ValueCollection Implements ITBus.Values
        Get
            Return MyBase.Values
        End Get
    End Property
End Class

Public Class TemperatureSensor
    Inherits CmcHelper

    Public Sub New(ByRef cmc As Cmc, ByVal tmpsensor As Integer)
        MyBase.New(cmc)
        _valid = False
        n = tmpsensor
    End Sub

    Private n As Integer

    Public ReadOnly Property Temperature() As Double
        Get
            ' The variable name is built by appending 30 + n as text, so sensor 3 reads P1133.
            Return SendQuery("P11" & (30 + n))
        End Get
    End Property

    Private _valid As Boolean
    Public ReadOnly Property ID() As String
        Get
            ' Joins two controller reads as hex. For n = 3, P1423 is parsed, masked to its low 24
            ' bits and written as 6 digits, then P1403 is written as 8 digits, giving 14
            ' characters. A reply that is not an integer makes Integer.Parse throw.
            Return _
                String.Format("{0:X6}{1:X8}", _
                              (Integer.Parse(Send("P14" & (20 + n))) And &HFFFFFF), Integer.Parse(Send("P14" + n.ToString("D2"))))
        End Get
    End Property

    Private Function ToString() As String
        Return String.Concat("Sensor ", n.ToString("D2"))
    End Function

    ''' <summary>
    ''' Returns the private ToString text, for example "Sensor 03" for n = 3.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return ToString()
        End Get
    End Property

    Public ReadOnly Property Key() As Integer
        Get
            Return n
        End Get
    End Property

    Public ReadOnly Property ErrorNumber() As Double
        Get
            Return SendQuery("P14" & (40 + n))
        End Get
    End Property

End Class
