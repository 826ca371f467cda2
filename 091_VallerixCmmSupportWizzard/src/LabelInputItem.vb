' A control that shows a single IO item, found by key in IO.ItemBase.Items. lInput shows the
' item's hardware and software values and cbInvert shows its invert flag, and clicks on either
' send values back to the item. Setting ItemKey detaches any previous item and then calls
' Refresh_Item. Refresh_Item binds the matching item, subscribes to its change events and
' publishes callback delegates through IIOItem, so other code can push values into the item and
' the display. Items must already be loaded when ItemKey is set, because Refresh_Item runs only
' from the constructor and the setter. Disposing the control unsubscribes it.
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Driver.Devices.IO
Imports Vallerix.Cmm.Support.Toolbox.PropertyViewer

Imports Vallerix.Cmm.Support.Forms


Public Class LabelInputItem
    Implements IIOItem


    ''' <summary>
    ''' The bound item. It stays Nothing until the key resolves, and every handler and callback
    ''' checks it before use.
    ''' </summary>
    Private _item As IO.IItem
    ''' <summary>
    ''' Stored uppercased, and Refresh_Item looks it up in Items with exactly this text.
    ''' </summary>
    Private _item_key As String
    ''' <summary>
    ''' The three delegates are set only while an item is bound, so callers reading Nothing through
    ''' IIOItem can tell the control is unbound.
    ''' </summary>
    Private _valueSw_delegate As DelegateValueType
    Private _valueHw_delegate As DelegateValueType
    Private _invert_delegate As DelegateValueType

    ''' <summary>
    ''' No key is set yet, so the Refresh_Item call here leaves the control disabled.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Refresh_Item()

    End Sub

    Public ReadOnly Property Item As IO.IItem Implements IIOItem.Item
        Get
            Return _item
        End Get
    End Property

    Public Property ItemKey As String Implements IIOItem.ItemKey
        Get
            Return _item_key
        End Get
        Set(value As String)
            ' Unbinding first stops the old item's events from updating this control and stops the
            ' published delegates from writing to that item.
            If _item Is Nothing = False Then
                RemoveHandler _item.ValueHw_Changed, AddressOf Item_ValueHwChanged
                RemoveHandler _item.ValueSw_Changed, AddressOf Item_ValueSwChanged
                RemoveHandler _item.Invert_Changed, AddressOf Item_InvertChanged
                _valueSw_delegate = Nothing
                _valueHw_delegate = Nothing
                _invert_delegate = Nothing
                _item = Nothing
            End If

            If value Is Nothing Then
                _item_key = value
            Else
                _item_key = value.ToUpper()
            End If
            ' The label shows the raw key until a successful binding replaces it with the item's
            ' NameSignal.
            lName.Text = value

            Me.Refresh_Item()

        End Set
    End Property


    ''' <summary>
    ''' Returns True only when this call binds an item. An already bound control returns False and
    ''' nothing changes. With no key, or with an empty Items collection, the control is disabled.
    ''' With a key missing from a non-empty collection, the control is hidden instead.
    ''' </summary>
    Private Function Refresh_Item() As Boolean

        If _item Is Nothing Then
            If _item_key Is Nothing Then
                Me.Enabled = False
            Else
                If IO.ItemBase.Items.Count > 0 Then
                    If IO.ItemBase.Items.ContainsKey(_item_key) Then
                        _item = IO.ItemBase.Items(_item_key)

                        AddHandler _item.ValueHw_Changed, AddressOf Item_ValueHwChanged
                        AddHandler _item.ValueSw_Changed, AddressOf Item_ValueSwChanged
                        AddHandler _item.Invert_Changed, AddressOf Item_InvertChanged

                        _valueSw_delegate = AddressOf SetValueSw_CallBack
                        _valueHw_delegate = AddressOf SetValueHw_CallBack
                        _invert_delegate = AddressOf SetInvert_CallBack

                        Me.Enabled = True
                        Me.Visible = True

                        lName.Text = _item.NameSignal
                        ' A ValueHwLowLevel of 1 makes the input indicator use inverted logic.
                        lInput.InvertedLogic = IIf(_item.ValueHwLowLevel = 1, True, False)
                        ' The invert checkbox appears only when the item has a non-empty
                        ' InvertSwVariable.
                        If _item.InvertSwVariable Is Nothing Then
                            cbInvert.Visible = False
                        ElseIf _item.InvertSwVariable = "" Then
                            cbInvert.Visible = False
                        Else
                            cbInvert.Visible = True
                            cbInvert.InvertedLogicOutput = False
                        End If

                        Return True
                    Else
                        Me.Visible = False
                    End If 'Items.ContainsKey(_item_key) Then
                Else
                    Me.Enabled = False
                End If
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Software value changes drive the output side of lInput, while hardware changes drive its
    ''' input side.
    ''' </summary>
    Private Sub Item_ValueSwChanged(item As IO.IItem, e As IO.ValueEventArgs)
        Me.lInput.ValueOutput = e.Value
    End Sub

    Private Sub Item_ValueHwChanged(item As IO.IItem, e As IO.ValueEventArgs)
        Me.lInput.Value = e.Value
    End Sub

    Private Sub Item_InvertChanged(item As IO.IItem, e As IO.ValueEventArgs)
        cbInvert.ValueOutput = e.Value
    End Sub


    Public ReadOnly Property ValueSwDelegate As DelegateValueType Implements IIOItem.ValueSwDelegate
        Get
            Return _valueSw_delegate
        End Get
    End Property

    Public ReadOnly Property ValueHwDelegate As DelegateValueType Implements IIOItem.ValueHwDelegate
        Get
            Return _valueHw_delegate
        End Get
    End Property

    Public ReadOnly Property InvertDelegate As DelegateValueType Implements IIOItem.InvertDelegate
        Get
            Return _invert_delegate
        End Get
    End Property


    Public ReadOnly Property ValueSwVariable As String Implements IIOItem.ValueSwVariable
        Get
            If _item Is Nothing Then
                Return Nothing
            Else
                Return _item.ValueSwVariable
            End If

        End Get
    End Property
    Public ReadOnly Property ValueHwVariable As String Implements IIOItem.ValueHwVariable
        Get
            If _item Is Nothing Then
                Return Nothing
            Else
                Return _item.ValueHwVariable
            End If
        End Get
    End Property
    Public ReadOnly Property InvertVariable As String Implements IIOItem.InvertVariable
        Get
            If _item Is Nothing Then
                Return Nothing
            Else
                Return _item.InvertSwVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each callback writes to the item and then reads the value back from the item for display, so
    ''' the screen shows what the item holds after the assignment.
    ''' </summary>
    Private Sub SetValueSw_CallBack(value As Short)
        If _item Is Nothing = False Then
            _item.ValueSw = value
            lInput.ValueOutput = _item.ValueSw
        End If
    End Sub

    Private Sub SetValueHw_CallBack(value As Short)
        If _item Is Nothing = False Then
            _item.ValueHw = value
            lInput.Value = _item.ValueHw
            ' With no software variable, the output side mirrors the hardware value as well.
            If _item.ValueSwVariable Is Nothing Then
                lInput.ValueOutput = _item.ValueHw
            End If
        End If
    End Sub

    Private Sub SetInvert_CallBack(value As Short)
        If _item Is Nothing = False Then
            _item.Invert = value
            cbInvert.ValueOutput = _item.Invert
        End If
    End Sub

    ''' <summary>
    ''' Clicking lInput sends its current ValueOutput as a hardware value when the item has no
    ''' software variable, and as a software value otherwise.
    ''' </summary>
    Private Sub bOutput_Click(sender As System.Object, e As System.EventArgs) Handles lInput.Click
        If _item Is Nothing = False Then
            If _item.ValueSwVariable Is Nothing Then
                _item.SendValueHw(lInput.ValueOutput)
            Else
                _item.SendValueSw(lInput.ValueOutput)
            End If
        End If
    End Sub

    Private Sub cbInvert_Click(sender As System.Object, e As System.EventArgs) Handles cbInvert.Click
        If _item Is Nothing = False Then
            _item.SendInvert(cbInvert.ValueOutput)
        End If
    End Sub

    ''' <summary>
    ''' Repeats the unbinding done in the ItemKey setter, so the item's events no longer reference
    ''' this disposed control.
    ''' </summary>
    Private Sub LabelInputItem_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        If _item Is Nothing = False Then
            RemoveHandler _item.ValueHw_Changed, AddressOf Item_ValueHwChanged
            RemoveHandler _item.ValueSw_Changed, AddressOf Item_ValueSwChanged
            RemoveHandler _item.Invert_Changed, AddressOf Item_InvertChanged
            _valueSw_delegate = Nothing
            _valueHw_delegate = Nothing
            _invert_delegate = Nothing
            _item = Nothing
        End If
    End Sub

End Class
