Imports System.ComponentModel

Namespace Communication
Public Class HT400Rs232Settings
    Inherits Rs232Settings

    ''' <summary>
    ''' Synchronized wraps this single shared instance so that reads and writes from several threads
    ''' are serialized, and Default hands out this same object every time.
    ''' </summary>
    Private Shared defaultInstance As HT400Rs232Settings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New HT400Rs232Settings), HT400Rs232Settings)

#Region "Properties"
    Public Shared ReadOnly Property [Default]() As HT400Rs232Settings
        Get
            Return defaultInstance
        End Get
    End Property

    <System.ComponentModel.Description("BAUDRATE"), _
     DefaultValue(4800), _
     Browsable(False), _
    System.Configuration.UserScopedSetting(), _
    System.Diagnostics.DebuggerNonUserCodeAttribute(), _
    System.Configuration.DefaultSettingValueAttribute("4800")> _
    Public Overloads Property Baudrate() As Integer
        Get
            ' The setting is looked up by the string "Baudrate", which must match this property's
            ' name.
            Return CType(Me("Baudrate"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("Baudrate") = value
        End Set
    End Property

#End Region

#Region ".ctor"
    ''' <summary>
    ''' For example, port "COM1" at 4800 gives "COM1,4800".
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Me.Baudrate resolves to this class's own property, so an unsaved port shows 4800.
        Return Me.PortName & "," & Me.Baudrate
    End Function
#End Region

End Class
End Namespace
