' Chooses and holds the transport to a PH10 probe head, serial or Ethernet, according to the
' ProbeHead settings. It re-raises the opened, closed and data events of whichever transport
' object it has built. Each assignment of CommunicationSetting runs SetCommunicationSetting. That
' method closes any open transport, creates the matching transport object once, hands it the new
' configuration and exposes it through Device. DataEventArgs carries the text that a transport
' reports with its data event.
Imports Vallerix.Collections
Imports Vallerix.Text.Encoding
Imports Vallerix.Math.Geometry
Imports Vallerix.Diagnostics

Namespace Communication
Public Class PH10Communication


    '- --- Define keyboard keys for remote control ---
    'ASCII characters are unreadable to non-teletypewriter computer users
    Public Const CHAR_ACK As String = ChrW(&H6)
    Public Const CHAR_CR As String = ChrW(&HD)
    Public Const CHAR_LF As String = ChrW(&HA)
    Public Const CHAR_BELL As String = ChrW(&H7)
    Public Const CTRL_X As String = ChrW(&H18)

    'define VBYTE constants to replace CHAR constants, because these are more handy for serial port
    Public Const BYTE_ACK As Byte = &H6
    Public Const BYTE_CR As Byte = &HD
    Public Const BYTE_LF As Byte = &HA
    Public Const BYTE_BEL As Byte = &H7
    Public Const BYTE_XON As Byte = &H11
    Public Const BYTE_XOFF As Byte = &H13
    Public Const BYTE_X As Byte = &H58


    ''' <summary>
    ''' Transport objects are kept once created; mDevice points at the one the current connection
    ''' type selects.
    ''' </summary>
    Private WithEvents mRs232 As PH10Rs232
    Private WithEvents mEthernet As PH10Ethernet
    Private mDevice As IDevice

    '- --- Declaration of EVENTs
  
    Public Event CommunicationOpened(ByVal sender As IDevice, e As SettingsEventArgs)
    Public Event CommunicationClosed(ByVal sender As IDevice, e As EventArgs)
    Public Event CommunicationEvent(ByVal sender As IDevice, e As DataEventArgs)


    ''' <summary>
    ''' Default settings object used until CommunicationSetting is assigned; as a field initializer
    ''' it already exists when the constructor calls SetCommunicationSetting.
    ''' </summary>
    Private settings As New Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead


    '- --- Constructor ---
    '- ---------------------------------------------------------------------------
    ''' <summary>
    ''' create comPort object
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      SetCommunicationSetting()
    End Sub

  
    Private Sub SetCommunicationSetting()
      ' dispose and create a new device object to ensure that at reconnect
      ' the new settings take effect in any case
      If mRs232 IsNot Nothing AndAlso mRs232.IsOpen Then
        mRs232.Close()
      End If
      If mEthernet IsNot Nothing AndAlso mEthernet.IsOpen Then
        mEthernet.Close()
      End If

      Select Case CommunicationSetting.Connection.Type
        Case Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Types.Rs232
          ' The transport is created and wired only once, so later setting changes do not attach
          ' the handlers again and raise each event twice.
          If mRs232 Is Nothing Then
            mRs232 = New PH10Rs232(CommunicationSetting.Connection.Rs232)
            AddHandler mRs232.CommunicationOpened, AddressOf device_CommunicationOpened
            AddHandler mRs232.CommunicationClosed, AddressOf device_CommunicationClosed
            AddHandler mRs232.CommunicationEvent, AddressOf device_CommunicationEvent
          End If

          mRs232.Configuration = CommunicationSetting.Connection.Rs232
          mDevice = mRs232

        Case Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Types.Ethernet

          If mEthernet Is Nothing Then
            mEthernet = New PH10Ethernet(CommunicationSetting.Connection.Ethernet)
            AddHandler mEthernet.CommunicationOpened, AddressOf device_CommunicationOpened
            AddHandler mEthernet.CommunicationClosed, AddressOf device_CommunicationClosed
            AddHandler mEthernet.CommunicationEvent, AddressOf device_CommunicationEvent
          End If

          mEthernet.Configuration = CommunicationSetting.Connection.Ethernet
          mDevice = mEthernet

        ' Any other connection type leaves mDevice unchanged, which is Nothing if no earlier call
        ' selected a transport.
        Case Else

      End Select
    End Sub

    ''' <summary>
    ''' Re-raised with the transport as sender, so listeners subscribe only to this class and not to
    ''' the transport objects.
    ''' </summary>
    Private Sub device_CommunicationOpened(sender As IDevice, e As SettingsEventArgs)
      RaiseEvent CommunicationOpened(sender, e)
    End Sub

    Private Sub device_CommunicationClosed(sender As IDevice, e As System.EventArgs)
      RaiseEvent CommunicationClosed(sender, e)
    End Sub

    Private Sub device_CommunicationEvent(sender As IDevice, e As DataEventArgs)
      RaiseEvent CommunicationEvent(sender, e)
    End Sub


    ''' <summary>
    ''' Get or set the settings for the PH10 communication. Setting new values
    '''  will change the settings on this instance immediately
    ''' </summary>
    Public Property CommunicationSetting As Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead
      Set(value As Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead)
        ' Nothing keeps the current settings, but the transport is still reapplied, which closes
        ' an open connection.
        If value IsNot Nothing Then
          settings = value
        End If
        SetCommunicationSetting()
      End Set
      Get
        Return settings
      End Get
    End Property


    Public ReadOnly Property Device As IDevice
      Get
        Return mDevice
      End Get
    End Property

  End Class


  Public Class DataEventArgs
    Inherits EventArgs

    Private _data As String

    Public Sub New(data As String)
      _data = data
    End Sub

    Public ReadOnly Property Data As String
      Get
        Return _data
      End Get
    End Property


  End Class
End Namespace
