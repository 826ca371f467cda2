''' <summary>
''' Holds one brake signal as it is shown in the brake list: a display name plus hardware, software
''' and invert variable names. All four are set once in the constructor and are only exposed
''' read-only. ToString returns the name, so a list control shows it as the entry text.
''' </summary>
Public Class BrakeItem
    Private _name As String
    Private _hwVariable As String
    Private _swVariable As String
    Private _invert As String
    Public Sub New(ByVal name As String, ByVal hwVar As String, ByVal swVar As String, ByVal invert As String)
        _name = name
        _hwVariable = hwVar
        _swVariable = swVar
        _invert = invert
    End Sub
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property HwVariable() As String
        Get
            Return _hwVariable
        End Get
    End Property
    Public ReadOnly Property SwVariable() As String
        Get
            Return _swVariable
        End Get
    End Property
    Public ReadOnly Property Invert() As String
        Get
            Return _invert
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return _name
    End Function
End Class
