' Describes the I/O tree as nested contracts: IIOs gives IPlugs, which looks up an IPlug by name;
' that gives IPins, which looks up an IPin by number, and each pin holds one IItem. Every level
' inherits IDisposable. An item carries a software value, a hardware value, a low-level hardware
' value and an invert flag, each paired with a variable-name string, plus send methods and change
' events.
Namespace IO
    Public Interface IIOs
        Inherits IDisposable
        ReadOnly Property Plugs() As IPlugs
    End Interface

    Public Interface IPlugs
        Inherits IDisposable
        Default ReadOnly Property Plug(ByVal plug_name As String) As IPlug
    End Interface

    Public Interface IPlug
        Inherits IDisposable
        Property Name() As String
        Property Key() As String
        ReadOnly Property Pins() As IPins
        ''' <summary>
        ''' A plug exposes its pins both through the IPins contract and as the concrete Pins
        ''' collection.
        ''' </summary>
        Property PinsCollection() As Pins
    End Interface

    Public Interface IPins
        Inherits IDisposable
        Default ReadOnly Property Pin(ByVal pin_number As Integer) As IPin
    End Interface

    Public Interface IPin
        Inherits IDisposable
        Property Number() As Integer
        Property Key() As String
        Property Item() As IItem
    End Interface

    ''' <summary>
    ''' IInput and IOutput add no members, so code can tell the two kinds apart by type while both
    ''' are handled as IItem.
    ''' </summary>
    Public Interface IInput
        Inherits IItem
    End Interface

    Public Interface IOutput
        Inherits IItem
    End Interface

    Public Interface IItem
        Inherits IDisposable

        Property Name() As String
        Property NameAlias() As String
        ReadOnly Property NameSignal() As String
        Property Type() As String
        Property Key() As String
        Property Plug() As String
        Property Pin() As Integer

        ''' <summary>
        ''' Each value is paired with a string naming its variable. The value properties are
        ''' separate from the SendValueSw, SendValueHw and SendInvert methods below.
        ''' </summary>
        Property ValueSw() As Short
        Property ValueSwVariable() As String
        Property ValueHw() As Short
        Property ValueHwVariable() As String
        Property ValueHwLowLevel() As Short
        Property Invert() As Short
        Property InvertSwVariable() As String
        Property InvertHwVariable() As String

        Sub SendValueSw(ByVal v As Short)
        Sub SendValueHw(ByVal v As Short)
        Sub SendInvert(ByVal v As Short)

        Event ValueSw_Changed(ByVal sender As IItem, ByVal e As ValueEventArgs)
        Event ValueHw_Changed(ByVal sender As IItem, ByVal e As ValueEventArgs)
        Event Invert_Changed(ByVal sender As IItem, ByVal e As ValueEventArgs)
    End Interface
End Namespace
