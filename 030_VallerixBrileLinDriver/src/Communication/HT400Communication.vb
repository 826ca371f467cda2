Imports Vallerix.Cmm.Driver.Interface.Events

Namespace Communication
    ''' <summary>
    ''' Communication with device by serial or ethernet, abstraction layer communication
    ''' </summary>
    ''' <remarks></remarks>
    Public Class HT400Communication
        ' --- Private data  ---------------------------------------------------------

        ' Object fields
        Private WithEvents mRs232 As HT400Rs232             ' Serial controled
        Private WithEvents mEthernet As HT400Ethernet      ' Ethernet controled
        ''' <summary>
        ''' Stays Nothing if the connection type was neither 0 nor 1 when the settings were applied.
        ''' </summary>
        Private mDevice As IDevice                         ' Active device

        ' --- Events public ---------------------------------------------------------
#Region "Events public"
        ''' <summary>
        ''' These are raised again from whichever device fired them, with that device as sender, so
        ''' listeners need not know whether serial or Ethernet is in use.
        ''' </summary>
        Public Event CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
        Public Event CommunicationClosed(ByVal sender As IDevice, ByVal e As System.EventArgs)
        Public Event CommunicationEvent(ByVal sender As IDevice, ByVal e As DataEventArgs)

#End Region
        ' --- Properties private ----------------------------------------------------
        ' --- Methods private -------------------------------------------------------
#Region "Constructors private"
        ''' <summary>
        ''' Constructor of class
        ''' </summary>
        ''' <remarks></remarks>
        ''' <seealso cref="Connection" />
        Public Sub New()
            ' The settings field is set up before this runs, so the default configuration is
            ' applied and a device is chosen during construction.
            Me.SetCommunicationSetting()

        End Sub

        ''' <summary>
        ''' Initial configuration HT400
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetCommunicationSetting()
            ' Close communication if is opened
            If Not mRs232 Is Nothing AndAlso mRs232.IsOpen Then mRs232.Close()
            ' Both links are closed before anything else. Switching the type never leaves the old
            ' link open, and applying settings again also closes a link of the same type.
            If Not mEthernet Is Nothing AndAlso mEthernet.IsOpen Then mEthernet.Close()

            ' Type 0 selects serial and 1 selects Ethernet. Any other value changes nothing, and
            ' Device keeps its previous value.
            Select Case CommunicationSetting.Connection.Type
                ' Configure communication with serial
                Case 0 'rs232
                    ' Set communication configuration
                    If (mRs232 Is Nothing) Then
                        ' Each device is built only once and then reused, so its handlers are
                        ' added once and events are not raised twice after the settings are
                        ' applied again.
                        mRs232 = New HT400Rs232(CommunicationSetting.Connection.Rs232)
                        ' Add hand for CommunicationOpened and CommunicationClosed events
                        AddHandler mRs232.CommunicationOpened, AddressOf device_CommunicationOpened
                        AddHandler mRs232.CommunicationClosed, AddressOf device_CommunicationClosed
                        ' Add hand for CommEvent event
                        AddHandler mRs232.CommunicationEvent, AddressOf device_CommunicationEvent
                    End If
                    ' Assigned on every call, because a reused device still holds the
                    ' configuration it was built with.
                    mRs232.Configuration = CommunicationSetting.Connection.Rs232

                    mDevice = mRs232

                Case 1 ' Tcp
                    If (mEthernet Is Nothing) Then
                        mEthernet = New HT400Ethernet(CommunicationSetting.Connection.Ethernet)
                        AddHandler mEthernet.CommunicationOpened, AddressOf device_CommunicationOpened
                        AddHandler mEthernet.CommunicationClosed, AddressOf device_CommunicationClosed
                        ' Add hand for CommEvent event
                        AddHandler mEthernet.CommunicationEvent, AddressOf device_CommunicationEvent
                    End If
                    mEthernet.Configuration = CommunicationSetting.Connection.Ethernet

                    mDevice = mEthernet
            End Select
        End Sub
#End Region

#Region "Events handles private"
        ''' <summary>
        ''' Event handler device_CommunicationOpened
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub device_CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
            RaiseEvent CommunicationOpened(sender, e)
        End Sub

        ''' <summary>
        ''' Event handler device_CommunicationClosed
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub device_CommunicationClosed(ByVal sender As IDevice, ByVal e As EventArgs)
            RaiseEvent CommunicationClosed(sender, e)
        End Sub

        ''' <summary>
        ''' Event handler device_CommunicationEvent
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub device_CommunicationEvent(ByVal sender As IDevice, ByVal e As DataEventArgs)
            RaiseEvent CommunicationEvent(sender, e)
        End Sub
#End Region

        ' --- Properties public -----------------------------------------------------
#Region "Properties Public"

        ' Property used to configure HT400, set the all properties and call: SetCommunicationSetting()
        Public Property CommunicationSetting() As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal
            Get
                Return Me.settings
            End Get
            Set(ByVal value As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal)
                Me.settings = value
                ' Settings are applied only when a new object is assigned here. Changing members
                ' of the returned object has no effect until it is assigned back.
                Me.SetCommunicationSetting()
            End Set
        End Property
        Dim settings As Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal = New Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal()

        Public ReadOnly Property Device As IDevice
            Get
                Return mDevice
            End Get
        End Property


#End Region

    End Class 'HT400Communication
End Namespace
