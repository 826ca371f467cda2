Imports System.Xml.Serialization
Imports Vallerix.cmm
Imports Vallerix.Cmm.Driver.[Interface]

Namespace IO

	''' <summary>
	''' A collection of plugs.
	''' </summary>
    <Serializable(), XmlInclude(GetType(Plug))> Public Class Plugs
        Inherits Collections.ObservableDictionary(Of String, IPlug)
        Implements IPlugs

        ''' <summary>
        ''' Returns Nothing for an unknown key instead of throwing, so callers must check the
        ''' result.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property Plug(ByVal plug_key As String) As IPlug Implements IPlugs.Plug
            Get
                If Me.ContainsKey(plug_key) Then
                    Return Me(plug_key)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Set once the first Dispose finishes. Later calls skip the cleanup and only set it again.
        ''' </summary>
        Protected disposed As Boolean = False

        ''' <summary>
        ''' Disposes every plug and then empties the dictionary. Each value is converted to Plug in
        ''' the loop, so every stored IPlug must be a Plug instance.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Verifica: Chamado anteriormente ?
            If Not Me.disposed Then
                If disposing Then
                    ' Libera todos os recursos administrativos
                    Dim item As Plug
                    For Each item In Me.Values
                        item.Dispose()
                    Next
                    ' Cleared only after each plug has been disposed, so the collection never
                    ' keeps disposed plugs reachable.
                    Me.Clear()
                End If
                ' Libera todos os recursos não administrativos	
            End If
            Me.disposed = True
        End Sub

        ' Sujeito a Sincronização de Thread ?
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Não altere esse código
            Dispose(True)
            ' Cleanup is already done here, so the runtime is told not to finalize this object.
            GC.SuppressFinalize(Me)
        End Sub
    End Class

	''' <summary>
	''' A physical object conencted to a <see cref="Plug" /> plug.
	''' </summary>
    <Serializable(), XmlInclude(GetType(Plug))> Public Class Plug
        Implements IPlug

        '''<exclude></exclude>
        Private _name As String
        ''' <summary>
        ''' Retrieves the name.
        ''' </summary>
        ''' <value></value>
        Public Property Name() As String Implements IPlug.Name
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        '''<exclude></exclude>
        Private _key As String
        ''' <summary>
        ''' Retrieves the key.
        ''' </summary>
        ''' <value></value>
        Public Property Key() As String Implements IPlug.Key
            Get
                Return _key
            End Get
            Set(ByVal value As String)
                _key = value
            End Set
        End Property

        '''<exclude></exclude>
        Private _pins As IPins
        ''' <summary>
        ''' Retrieves the connected <see cref="Pins" />.
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property Pins() As IPins Implements IPlug.Pins
            Get
                Return _pins
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the same field as Pins, but typed as the concrete Pins class and
        ''' writable. That gives the XML serializer a member it can fill, since Pins is
        ''' interface-typed and read-only. The getter converts IPins to Pins, so the field must hold
        ''' a Pins.
        ''' </summary>
        Public Property PinsCollection() As Pins Implements IPlug.PinsCollection
            Get
                Return _pins
            End Get
            Set(ByVal value As Pins)
                _pins = value
            End Set
        End Property

        Protected disposed As Boolean = False

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Verifica: Chamado anteriormente ?
            If Not Me.disposed Then
                ' The pins are disposed before the reference is dropped, so they are released only
                ' when the plug is disposed explicitly.
                If disposing Then
                    ' Libera todos os recursos administrativos
                    If Not _pins Is Nothing Then _pins.Dispose()
                    _pins = Nothing
                End If
                ' Libera todos os recursos não administrativos	
            End If
            Me.disposed = True
        End Sub

        ' Sujeito a Sincronização de Thread ?
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Não altere esse código
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

	''' <summary>
	''' Represents a collection of <see cref="Pin" />s that contains BrileLin data items.
	''' </summary>
    <Serializable(), XmlInclude(GetType(Plug))> Public Class Pins
        Inherits Collections.ObservableDictionary(Of Integer, IPin)
        Implements IPins

        '<exclude></exclude>
        Public ReadOnly Property Pin(ByVal pin_number As Integer) As IPin Implements IPins.Pin
            Get
                ' Returns Nothing for an unknown pin number instead of throwing.
                If Me.ContainsKey(pin_number) Then
                    Return Me(pin_number)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Protected disposed As Boolean = False

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Verifica: Chamado anteriormente ?
            If Not Me.disposed Then
                If disposing Then
                    ' Libera todos os recursos administrativos
                    Dim item As Pin
                    ' Each value is converted to Pin in the loop, so every stored IPin must be a
                    ' Pin instance.
                    For Each item In Me.Values
                        item.Dispose()
                    Next
                    Me.Clear()
                End If
                ' Libera todos os recursos não administrativos	
            End If
            Me.disposed = True
        End Sub

        ' Sujeito a Sincronização de Thread ?
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Não altere esse código
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    '''<exclude></exclude>
    <Serializable(), XmlInclude(GetType(Plug))> Public Class Pin
        Implements IPin

        '<exclude></exclude>
        Private _item As IItem
        Public Property Item() As IItem Implements IPin.Item
            Get
                Return _item
            End Get
            Set(ByVal Value As IItem)
                _item = Value
            End Set
        End Property

        '<exclude></exclude>
        Private _key As String
        Public Property Key() As String Implements IPin.Key
            Get
                Return _key
            End Get
            Set(ByVal Value As String)
                _key = Value
            End Set
        End Property

        '<exclude></exclude>
        Private _number As Integer
        Public Property Number() As Integer Implements IPin.Number
            Get
                Return _number
            End Get
            Set(ByVal Value As Integer)
                _number = Value
            End Set
        End Property

        '<exclude></exclude>
        Public Shared Function GetKey(ByVal plug_key As String, ByVal pin_number As Integer) As String
            ' The plug key is upper-cased, followed by "#" and the pin number. Example: ("x1", 3)
            ' gives "X1#3". A Nothing plug key throws.
            Return plug_key.ToUpper & "#" & pin_number
        End Function

        Protected disposed As Boolean = False

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Verifica: Chamado anteriormente ?
            If Not Me.disposed Then
                If disposing Then
                    ' Libera todos os recursos administrativos
                    If Not _item Is Nothing Then _item.Dispose()
                    _item = Nothing
                End If
                ' Libera todos os recursos não administrativos	
            End If
            Me.disposed = True
        End Sub

        ' Sujeito a Sincronização de Thread ?
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Não altere esse código
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
