' Holds one named I/O signal that mirrors a controller's software value, hardware value and invert
' flag, and registers each keyed instance in a dictionary shared by all items. Setting Key
' upper-cases the value, rejects a key already in the dictionary, and moves the entry from the old
' key to the new one, so an item can be found through Items only after its Key is set. The
' ValueSw, ValueHw and Invert setters raise change events only when the value differs. The Send
' methods push a value to the controller through a named variable and store it without raising any
' event. Dispose removes the item from the shared dictionary and drops the controller reference.
Imports System.Xml.Serialization
Imports Vallerix.BrileLin
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Diagnostics
Imports Vallerix.Cmm.Driver.[Interface]

Namespace IO

	''' <summary>
	''' Abstract class for common stuff
	''' </summary>
	Public Class ItemBase
		Implements IDisposable, IItem

		''' <exclude></exclude>
        Private _controller As BrileLin.Driver.Controller

		''' <summary>
		''' Shared by all instances and keyed by the upper-cased Key; in this class the Key setter
		''' adds entries and the Key setter and Dispose remove them.
		''' </summary>
		Private Shared _items As New Collections.ObservableDictionary(Of String, IItem)
		''' <exclude></exclude>
		Public Shared ReadOnly Property Items() As Collections.ObservableDictionary(Of String, IItem)
			Get
				Return _items
			End Get
		End Property

        Protected ReadOnly Property Controller() As BrileLin.Driver.Controller
            Get
                Return _controller
            End Get
        End Property

		Protected _name As String
		Protected _namealias As String
		Protected _type As String
		Protected _key As String
		Protected _plug_name As String
		''' <summary>
		''' A pin number above zero makes NameSignal and NameAlias append the plug key and pin; for
		''' example, name "X" on a plug whose key is "P1" with pin 3 gives "X (P1#3)".
		''' </summary>
		Protected _pin_number As Integer

		''' <summary>
		''' Last known values; the Send methods write these fields directly, bypassing the change
		''' events raised by the property setters.
		''' </summary>
		Protected _valueSw As Short
		Protected _valueHw As Short
		Protected _invert As Short
		Protected _valueHwLowLevel As Short

		''' <summary>
		''' Controller variable names used by the Send methods; while a name is Nothing, the
		''' matching Send call does nothing.
		''' </summary>
		Protected _valueSwVariable As String
		Protected _valueHwVariable As String
		Protected _invertSwVariable As String
		Protected _invertHwVariable As String

		''' <summary>
		''' Both branches return the upper-cased item name, so plug_key and pin_number do not affect
		''' the result; a Nothing item_name fails on ToUpper.
		''' </summary>
		Public Shared Function GetKey(ByVal plug_key As String, ByVal pin_number As Integer, ByVal item_name As String) As String
            If plug_key Is Nothing Then
                Return item_name.ToUpper
            Else
                Return item_name.ToUpper
            End If
		End Function

		''' <exclude></exclude>
		Public Sub New(ByVal controller As BrileLin.Driver.Controller)
			' The controller may be Nothing; the Send methods then skip sending and leave the
			' stored values unchanged.
			_controller = controller
		End Sub

		''' <exclude></exclude>
		Public Event ValueSw_Changed As IItem.ValueSw_ChangedEventHandler Implements IItem.ValueSw_Changed
		''' <exclude></exclude>
		Public Event ValueHw_Changed As IItem.ValueHw_ChangedEventHandler Implements IItem.ValueHw_Changed
		''' <exclude></exclude>
		Public Event Invert_Changed As IItem.Invert_ChangedEventHandler Implements IItem.Invert_Changed

        ''' <summary>
        ''' Retrieves the name.
        ''' </summary>
        ''' <value></value>
        Public Property Name() As String Implements IItem.Name
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' Retrieves the collection of name aliases.
        ''' </summary>
        ''' <value></value>
        Public Property NameAlias() As String Implements IItem.NameAlias
            Get
                ' Without an alias the signal name is returned, and it already carries the plug
                ' and pin suffix when a pin is set.
                If _namealias Is Nothing Then
                    Return NameSignal
                Else
                    If _pin_number > 0 Then
                        ' Looks up the plug by the stored Plug name and shows that plug's Key, so
                        ' the plug must be found there whenever the pin number is above zero.
                        Return _namealias & " (" & IOs.Items.Plugs(Plug).Key & "#" & _pin_number & ")"
                    Else
                        Return _namealias
                    End If
                End If
            End Get
            Set(ByVal value As String)
                _namealias = value
            End Set
        End Property

        Public ReadOnly Property NameSignal() As String Implements IItem.NameSignal
            Get
                ' A pin number of zero or below means the item is not tied to a pin, so only the
                ' bare name is returned.
                If _pin_number > 0 Then
                    Return _name & " (" & IOs.Items.Plugs(Plug).Key & "#" & _pin_number & ")"
                Else
                    Return _name
                End If
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the type.
        ''' </summary>
        ''' <value></value>
        Public Property Type() As String Implements IItem.Type
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                _type = value
            End Set
        End Property

        ''' <summary>
        ''' Retrieves the key.
        ''' </summary>
        ''' <value></value>
        Public Property Key() As String Implements IItem.Key
            Get
                Return _key
            End Get
            Set(ByVal value As String)
                ' The comparison uses the upper-cased value, so setting "abc" when the key is
                ' already "ABC" changes nothing; a Nothing value fails on ToUpper.
                If Not value.ToUpper = _key Then
                    ' The duplicate check runs before the old entry is removed, so when it throws,
                    ' the item keeps its previous key and registration.
                    If _items.ContainsKey(value.ToUpper) Then
                        Trace.TraceEvent(Me.GetType.FullName, Cmc.version, TraceEventType.Error, Cmc.baseId + 60, "Can not add DataItem to Collection, name (key) already exists: " & value.ToUpper)
                        Throw New Exception("Can not add DataItem to Collection, name (key) already exists: " & value.ToUpper)
                    End If
                    ' On the first assignment _key is Nothing, so there is no old entry to remove.
                    If Not _key Is Nothing AndAlso _items.ContainsKey(_key) Then
                        _items.Remove(_key)
                    End If
                    _key = value.ToUpper

                    ' Registers the item under its new key; items whose Key was never set do not
                    ' appear in Items.
                    _items.Add(_key, Me)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Retrieves the keys of the <see cref="plug" />s to which 
        ''' this item it is connected to.
        ''' </summary>
        ''' <value></value>
        Public Property Plug() As String Implements IItem.Plug
            Get
                Return _plug_name
            End Get
            Set(ByVal plug_name As String)
                _plug_name = plug_name
            End Set
        End Property

        ''' <summary>
        ''' Retrieves the index of the <see cref="pin" /> 
        ''' to which this item is connected to.
        ''' </summary>
        ''' <value></value>
        Public Property Pin() As Integer Implements IItem.Pin
            Get
                Return _pin_number
            End Get
            Set(ByVal pin_number As Integer)
                _pin_number = pin_number
            End Set
        End Property

        ''' <exclude></exclude>
        Public Property ValueSw() As Short Implements IItem.ValueSw
            Get
                Return _valueSw
            End Get
            Set(ByVal value As Short)
                ' The event fires only on an actual change, so repeated writes of the same value
                ' raise nothing.
                If _valueSw <> value Then
                    _valueSw = value
                    RaiseEvent ValueSw_Changed(Me, New ValueEventArgs(_valueSw))
                End If
            End Set
        End Property

        ''' <exclude></exclude>
        Public Property ValueHw() As Short Implements IItem.ValueHw
            Get
                Return _valueHw
            End Get
            Set(ByVal value As Short)
                If _valueHw <> value Then
                    _valueHw = value
                    RaiseEvent ValueHw_Changed(Me, New ValueEventArgs(_valueHw))
                End If
            End Set
        End Property

        ''' <exclude></exclude>
        Public Property Invert() As Short Implements IItem.Invert
            Get
                Return _invert
            End Get
            Set(ByVal value As Short)
                If _invert <> value Then
                    _invert = value
                    RaiseEvent Invert_Changed(Me, New ValueEventArgs(_invert))
                End If
            End Set
        End Property

        ''' <exclude></exclude>
        Public Property ValueHwLowLevel() As Short Implements IItem.ValueHwLowLevel
            Get
                Return _valueHwLowLevel
            End Get
            Set(ByVal value As Short)
                ' Unlike the other value setters, this one only stores the value and raises no
                ' event.
                If _valueHwLowLevel <> value Then
                    _valueHwLowLevel = value
                End If
            End Set
        End Property

        Public Property ValueSwVariable() As String Implements IItem.ValueSwVariable
            Get
                Return _valueSwVariable
            End Get
            Set(ByVal value As String)
                ' Empty strings are ignored, so a variable name cannot be cleared through this
                ' setter once it is set; Visual Basic treats Nothing as equal to "", so Nothing is
                ' ignored too.
                If value <> "" Then
                    _valueSwVariable = value
                End If
            End Set
        End Property

        Public Property ValueHwVariable() As String Implements IItem.ValueHwVariable
            Get
                Return _valueHwVariable
            End Get
            Set(ByVal value As String)
                If value <> "" Then
                    _valueHwVariable = value
                End If
            End Set
        End Property

        Public Property InvertSwVariable() As String Implements IItem.InvertSwVariable
            Get
                Return _invertSwVariable
            End Get
            Set(ByVal value As String)
                If value <> "" Then
                    _invertSwVariable = value
                End If
            End Set
        End Property

        Public Property InvertHwVariable() As String Implements IItem.InvertHwVariable
            Get
                Return _invertHwVariable
            End Get
            Set(ByVal value As String)
                If value <> "" Then
                    _invertHwVariable = value
                End If
            End Set
        End Property

        ''' <exclude></exclude>
        Public Sub SendValueSw(ByVal v As Short) Implements IItem.SendValueSw
            ' Sends only when both a variable name and a controller exist; the field is updated
            ' after the send, without raising ValueSw_Changed.
            If Not (_valueSwVariable Is Nothing) AndAlso Not (Controller Is Nothing) Then
                Controller.SendAssignment(_valueSwVariable, v)
                _valueSw = v
            End If
        End Sub

        ''' <exclude></exclude>
        Public Sub SendValueHw(ByVal v As Short) Implements IItem.SendValueHw
            If Not (_valueHwVariable Is Nothing) AndAlso Not (Controller Is Nothing) Then
                Controller.SendAssignment(_valueHwVariable, v)
                _valueHw = v
            End If
        End Sub

        ''' <exclude></exclude>
        Public Sub SendInvert(ByVal v As Short) Implements IItem.SendInvert
            ' Sends through InvertSwVariable, the software invert variable, and then stores the
            ' value without raising Invert_Changed.
            If Not (_invertSwVariable Is Nothing) AndAlso Not (Controller Is Nothing) Then
                Controller.SendAssignment(_invertSwVariable, v)
                _invert = v
            End If
        End Sub

        Protected disposed As Boolean = False

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Verifica: Chamado anteriormente ?
            If Not Me.disposed Then
                ' Only the Dispose() path, with disposing True, removes the item from the shared
                ' Items dictionary and releases the controller.
                If disposing Then
                    ' Libera todos os recursos administrativos
                    _items.Remove(Key)
                    _controller = Nothing
                End If
                ' Libera todos os recursos não administrativos	
            End If
            ' Set on every call, so later Dispose calls skip the cleanup.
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
