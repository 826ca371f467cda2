' Keeps per-user read and write timeouts and read and write buffer sizes, each read and written
' through the settings indexer and persisted by the inherited Save. Nothing here checks ranges, so
' zero or negative sizes and timeouts are stored exactly as set. ToString returns Nothing instead
' of text, so any summary built from this object carries no detail after its prefix.
Imports System.ComponentModel

Namespace Communication
Public Class OffLineSettings
    Inherits System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Built once on first use of the class and wrapped by Synchronized, so concurrent property
    ''' access on this shared instance is serialized.
    ''' </summary>
    Private Shared defaultInstance As OffLineSettings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New OffLineSettings), OffLineSettings)

#Region "Properties"
    Public Shared ReadOnly Property [Default]() As OffLineSettings
        Get
            Return defaultInstance
        End Get
    End Property

    <System.Configuration.UserScopedSetting(), _
     Browsable(False), _
     DefaultValue(2000), _
     System.Configuration.DefaultSettingValue("2000"), _
     System.ComponentModel.Description("READ_TIMEOUT"), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property ReadTimeout() As Integer
        Get
            Return CType(Me("ReadTimeout"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ReadTimeout") = value
        End Set
    End Property


    <System.Configuration.UserScopedSetting(), _
     Browsable(False), _
     DefaultValue(2000), _
     System.Configuration.DefaultSettingValue("2000"), _
     System.ComponentModel.Description("WRITE_TIMEOUT"), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property WriteTimeout() As Integer
        Get
            Return CType(Me("WriteTimeout"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("WriteTimeout") = value
        End Set
    End Property

    ''' <summary>
    ''' When nothing is stored, this resolves to 2048, twice the 1024 write-buffer default. The
    ''' value comes from the DefaultSettingValue string, not from the DefaultValue attribute.
    ''' </summary>
    <System.Configuration.UserScopedSetting(), _
     Description("READ_BUFFER_SIZE"), _
     DefaultValue(2048), _
     System.Configuration.DefaultSettingValue("2048"), _
     Browsable(False), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property ReadBufferSize() As Integer
        Get
            Return CType(Me("ReadBufferSize"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ReadBufferSize") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(), _
     Description("WRITE_BUFFER_SIZE"), _
     DefaultValue(1024), _
     System.Configuration.DefaultSettingValue("1024"), _
     Browsable(False), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property WriteBufferSize() As Integer
        Get
            Return CType(Me("WriteBufferSize"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("WriteBufferSize") = value
        End Set
    End Property
#End Region

#Region ".ctor"
    Public Overrides Function ToString() As String
        ' VB's & operator treats Nothing as empty text, so a caller joining this result with a
        ' prefix gets just the prefix.
        Return Nothing
    End Function
#End Region

End Class
End Namespace
