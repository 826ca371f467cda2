Imports System.Xml.Serialization
Imports System.ComponentModel

Namespace IO
    <Serializable()> <XmlInclude(GetType(Plugs))> _
 Partial Public Class IOs
        Implements Vallerix.Cmm.Driver.Devices.IO.IIOs

#Region "Properties & backing fields"
        ''' <summary>Values of ValueHwLowLevel: the level at which an item is off.</summary>
        Private Const EwLow As Short = 0
        Private Const EwHigh As Short = 1

        Public Shared Items As Vallerix.Cmm.Driver.Devices.IO.IOs

        ''' <summary>
        ''' return the IO object if the given key is found in the collection, else return nothing.
        ''' </summary>
        Public ReadOnly Property IO(ByVal item_key As String) As IItem
            Get
                'IO_key is always stored in uppercase
                If ItemBase.Items.ContainsKey(item_key.ToUpper) Then
                    ' Keys are matched in uppercase, so "abc" and "ABC" find the same entry; the
                    ' lookup uses ItemBase.Items, not this instance's plugs.
                    Return ItemBase.Items.Item(item_key.ToUpper)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private _plugs As Vallerix.Cmm.Driver.Devices.IO.IPlugs

        Public ReadOnly Property Plugs() As Vallerix.Cmm.Driver.Devices.IO.IPlugs Implements Vallerix.Cmm.Driver.Devices.IO.IIOs.Plugs
            Get
                Return _plugs
            End Get
        End Property

        ''' <summary>
        ''' Same backing field as Plugs, typed as the concrete class so XmlSerializer can write and
        ''' read it; setting it replaces what Plugs returns.
        ''' </summary>
        Public Property PlugCollection() As Plugs
            Get
                Return _plugs
            End Get
            Set(value As Plugs)
                _plugs = value
            End Set
        End Property

#End Region
#Region "Methods"
        Public Sub New()
            If Not Items Is Nothing Then
                'only one instance per application domain allowed
                Items.Dispose()
            End If
            ' The newest instance always becomes Items, so after this any older reference points
            ' at a disposed object whose Plugs is Nothing.
            Items = Me
        End Sub


#End Region
#Region "IDisposable Implementation"
        'To detect redundant calls
        Protected disposed As Boolean = False

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                    ' Dispose managed resources.
                    If Not _plugs Is Nothing Then
                        _plugs.Dispose()
                    End If
                    _plugs = Nothing
                End If
                ' Set even when disposing is False, so a later Dispose(True) will not release the
                ' plugs.
                Me.disposed = True
            End If
        End Sub

#Region " IDisposable Support "
        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean).
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#End Region

    End Class

End Namespace
