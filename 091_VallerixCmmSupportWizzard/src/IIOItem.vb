''' <summary>
''' Hands one polled controller value (0 or 1) to the control that shows it.
''' </summary>
Public Delegate Sub DelegateValueType(ByVal value As Short)

''' <summary>
''' A wizard control bound to one controller I/O item: the variables WizzContent polls for it, and
''' the delegates that take each polled value back.
''' </summary>
Public Interface IIOItem
    ReadOnly Property Item() As Vallerix.Cmm.Driver.Devices.IO.IItem
    Property ItemKey() As String
    ReadOnly Property ValueSwDelegate() As DelegateValueType
    ReadOnly Property ValueHwDelegate() As DelegateValueType
    ReadOnly Property InvertDelegate() As DelegateValueType
    ReadOnly Property ValueSwVariable() As String
    ReadOnly Property ValueHwVariable() As String
    ReadOnly Property InvertVariable() As String
End Interface
