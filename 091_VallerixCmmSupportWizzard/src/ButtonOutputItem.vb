Imports Vallerix.Cmm.Driver.Devices.IO
Imports Vallerix.Cmm.Driver.Interface.IO
Public Class ButtonOutputItem
    Implements IIOItem

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Call Refresh_Item()
    End Sub


    'Device with address
    Private _item As Vallerix.Cmm.Driver.Devices.IO.IItem
    Public ReadOnly Property Item As Vallerix.Cmm.Driver.Devices.IO.IItem Implements IIOItem.Item
        Get
            Return _item
        End Get
    End Property

    'Itemname
    Private _item_key As String
    ''' <summary>
    ''' The old item is detached before the new key is stored, so handlers never stay attached to
    ''' two items. The key is stored upper-cased, so "out1" looks up "OUT1". lName shows the raw
    ''' value until a successful bind replaces it with NameSignal.
    ''' </summary>
    Public Property ItemKey As String Implements IIOItem.ItemKey
        Set(value As String)
            'Trennen
            If _item IsNot Nothing Then
                RemoveHandler _item.ValueHw_Changed, AddressOf Item_ValueHwChanged
                RemoveHandler _item.ValueSw_Changed, AddressOf Item_ValueSwChanged
                RemoveHandler _item.Invert_Changed, AddressOf Item_InvertChanged

                _valueSw_delegate = Nothing
                _valueHw_delegate = Nothing
                _invert_delegate = Nothing

                _item = Nothing
            End If
            'Setzen
            If value Is Nothing Then
                _item_key = value
            Else
                _item_key = value.ToUpper
            End If
            lName.Text = value
            Call Refresh_Item()
        End Set
        Get
            Return _item_key
        End Get
    End Property

    ''' <summary>
    ''' Binds only when no item is bound yet, and returns True only after a successful bind; every
    ''' other path returns the default False. With no key, or with an empty dictionary, the control
    ''' is disabled. With a key that is not in the dictionary, the control is hidden and Enabled is
    ''' left as it was. The constructor calls this with no key, so a new control starts disabled.
    ''' </summary>
    Private Function Refresh_Item() As Boolean
        If _item Is Nothing Then
            If _item_key Is Nothing Then
                Me.Enabled = False
            Else
                If Vallerix.Cmm.Driver.Devices.IO.ItemBase.Items.Count > 0 Then
                    If Vallerix.Cmm.Driver.Devices.IO.ItemBase.Items.ContainsKey(_item_key) Then
                        _item = Vallerix.Cmm.Driver.Devices.IO.ItemBase.Items(_item_key)
                        AddHandler _item.ValueHw_Changed, AddressOf Item_ValueHwChanged
                        AddHandler _item.ValueSw_Changed, AddressOf Item_ValueSwChanged
                        AddHandler _item.Invert_Changed, AddressOf Item_InvertChanged

                        ' These delegates exist only while an item is bound, so the IIOItem
                        ' delegate properties return Nothing before binding and after unbinding.
                        _valueSw_delegate = New DelegateValueType(AddressOf SetValueSw_CallBack)
                        _valueHw_delegate = New DelegateValueType(AddressOf SetValueHw_CallBack)
                        _invert_delegate = New DelegateValueType(AddressOf SetInvert_CallBack)
                        Me.Enabled = True
                        Me.Visible = True
                        lName.Text = _item.NameSignal

                        'Kontrollieren
                        bOutput.InvertedLogicOutput = IIf(_item.ValueHwLowLevel = 1, True, False)
                        bOutput.InvertedLogicInput = IIf(_item.ValueHwLowLevel = 1, True, False)
                        ' The invert control is shown only when the item has a non-empty
                        ' InvertSwVariable.
                        If _item.InvertSwVariable Is Nothing Then
                            cbInvert.Visible = False
                        Else
                            If _item.InvertSwVariable = "" Then
                                cbInvert.Visible = False
                            Else
                                cbInvert.Visible = True
                                cbInvert.InvertedLogicOutput = False
                            End If
                        End If
                        Return True

                    Else
                        Me.Visible = False
                    End If
                Else
                    Me.Enabled = False
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Item events only update the display; they do not send anything back, so no event loop forms.
    ''' </summary>
    Private Sub Item_ValueSwChanged(item As Vallerix.Cmm.Driver.Devices.IO.IItem, e As Vallerix.Cmm.Driver.Devices.IO.ValueEventArgs)
        bOutput.ValueOutput = e.Value
    End Sub

    Private Sub Item_ValueHwChanged(item As Vallerix.Cmm.Driver.Devices.IO.IItem, e As Vallerix.Cmm.Driver.Devices.IO.ValueEventArgs)
        bOutput.ValueInput = e.Value
    End Sub

    Private Sub Item_InvertChanged(item As Vallerix.Cmm.Driver.Devices.IO.IItem, e As Vallerix.Cmm.Driver.Devices.IO.ValueEventArgs)
        cbInvert.ValueOutput = e.Value
    End Sub

    ''' <summary>
    ''' Mirrors the unbinding in the ItemKey setter so the shared item stops calling into a disposed
    ''' control.
    ''' </summary>
    Private Sub ButtonOutputItem_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If _item IsNot Nothing Then
            RemoveHandler _item.ValueHw_Changed, AddressOf Item_ValueHwChanged
            RemoveHandler _item.ValueSw_Changed, AddressOf Item_ValueSwChanged
            RemoveHandler _item.Invert_Changed, AddressOf Item_InvertChanged
            _valueSw_delegate = Nothing
            _valueHw_delegate = Nothing
            _invert_delegate = Nothing
            _item = Nothing
        End If
    End Sub
#Region "General Delegates"
    Private _valueSw_delegate As DelegateValueType
    Private _valueHw_delegate As DelegateValueType
    Private _invert_delegate As DelegateValueType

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

    ''' <summary>
    ''' Each variable property returns Nothing when no item is bound.
    ''' </summary>
    Public ReadOnly Property ValueSwVariable As String Implements IIOItem.ValueSwVariable
        Get
            If _item Is Nothing Then
                Return Nothing
            End If
            Return _item.ValueSwVariable
        End Get
    End Property

    Public ReadOnly Property ValueHwVariable As String Implements IIOItem.ValueHwVariable
        Get
            If _item Is Nothing Then
                Return Nothing
            End If
            Return _item.ValueHwVariable
        End Get
    End Property


    Public ReadOnly Property InvertVariable As String Implements IIOItem.InvertVariable
        Get
            If _item Is Nothing Then
                Return Nothing
            End If
            Return _item.InvertSwVariable
        End Get
    End Property

    ''' <summary>
    ''' The value is written to the item first and then read back from it, so the display shows
    ''' whatever the item actually kept.
    ''' </summary>
    Private Sub SetValueSw_CallBack(ByVal value As Int16)
        If _item IsNot Nothing Then
            _item.ValueSw = value
            bOutput.ValueOutput = _item.ValueSw
        End If
    End Sub

    Private Sub SetValueHw_CallBack(ByVal value As Int16)
        If _item IsNot Nothing Then
            _item.ValueHw = value
            bOutput.ValueInput = _item.ValueHw

            ' With no software variable, the hardware value also drives the output side, which
            ' matches bOutput_Click sending to hardware in that case.
            If _item.ValueSwVariable Is Nothing Then
                bOutput.ValueOutput = _item.ValueHw
            End If
        End If
    End Sub
    Private Sub SetInvert_CallBack(ByVal value As Int16)
        If _item IsNot Nothing Then
            _item.Invert = value
            cbInvert.ValueOutput = _item.Invert
        End If
    End Sub
#End Region

    Private Sub bOutput_Click(sender As Object, e As EventArgs) Handles bOutput.Click
        If _item IsNot Nothing Then
            ' The button's current output value is sent. If ValueSwVariable is Nothing it goes
            ' through SendValueHw, otherwise through SendValueSw.
            If _item.ValueSwVariable Is Nothing Then
                _item.SendValueHw(bOutput.ValueOutput)
            Else
                _item.SendValueSw(bOutput.ValueOutput)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sends cbInvert's current output value to the bound item; the click does nothing while no
    ''' item is bound.
    ''' </summary>
    Private Sub cbInvert_Click(sender As Object, e As EventArgs) Handles cbInvert.Click
        If _item IsNot Nothing Then
            _item.SendInvert(cbInvert.ValueOutput)
        End If
    End Sub

End Class
