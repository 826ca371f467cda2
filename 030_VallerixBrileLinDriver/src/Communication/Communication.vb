Imports ControllerSettings = Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Controller
Imports ConnectionTypes = Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Types

Namespace Communication

    ''' <summary>
    ''' Wraps the controller link. It picks the serial, network or offline device from
    ''' CommunicationSetting and raises that device's events again as its own, so listeners keep one
    ''' subscription whichever device is active.
    ''' </summary>
    Public Class Communication

        ''' <summary>
        ''' Each device object is created the first time its connection type is selected and is then
        ''' kept, so switching back reuses it with its handlers already attached.
        ''' </summary>
        Private mRs232 As PmacRs232
        Private mEthernet As PmacEthernet
        Private mOffLine As PmacOffLine
        ''' <summary>
        ''' The active device, which Device returns. It stays Nothing until a known connection type
        ''' has been selected.
        ''' </summary>
        Private mDevice As DeviceBase

        ''' <summary>
        ''' Each of these is raised again unchanged from whichever device sends it. The sender is
        ''' that device, not this object.
        ''' </summary>
        Public Event CommunicationOpening(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
        Public Event CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
        Public Event CommunicationClosed(ByVal sender As IDevice, ByVal e As EventArgs)
        Public Event ControllerTypeChanged(ByVal sender As IDevice, ByVal e As EventArgs)

        ''' <summary>
        ''' Starts as a new default settings object, so the constructor can pick a device before any
        ''' settings are assigned.
        ''' </summary>
        Private settings As New ControllerSettings

        Public Sub New()
            SetCommunicationSetting()
        End Sub

        ''' <summary>
        ''' Called from the constructor and from every set of CommunicationSetting. It is the only
        ''' place where mDevice changes.
        ''' </summary>
        Private Sub SetCommunicationSetting()
            ' Close the active link so that the new settings take effect at the next open.
            If mDevice IsNot Nothing AndAlso mDevice.IsOpen Then
                ' Closing here, before the device is swapped, means a link that is open never
                ' stays open under the old settings once new ones have been applied.
                mDevice.Close()
            End If

            ' The stored connection type is cast to ConnectionTypes. A value matching no case
            ' falls to Case Else, which leaves mDevice as it was, already closed above if it was
            ' open.
            Select Case CType(settings.Connection.Type, ConnectionTypes)
                Case ConnectionTypes.Rs232
                    ' The Is Nothing test limits AddHandler to one run per device object, so each
                    ' event is forwarded once, not once per settings change.
                    If mRs232 Is Nothing Then
                        mRs232 = New PmacRs232(settings.Connection.Rs232)
                        AddHandler mRs232.CommunicationOpened, AddressOf device_CommunicationOpened
                        AddHandler mRs232.CommunicationClosed, AddressOf device_CommunicationClosed
                        AddHandler mRs232.ControllerTypeChanged, AddressOf device_ControllerTypeChanged
                    End If
                    ' Reassigned on every call, because the device may have been built from an
                    ' earlier settings object than the one now stored.
                    mRs232.Configuration = settings.Connection.Rs232
                    mDevice = mRs232

                Case ConnectionTypes.Ethernet
                    If mEthernet Is Nothing Then
                        mEthernet = New PmacEthernet(settings.Connection.Ethernet)
                        ' Only the network device has its CommunicationOpening forwarded. The
                        ' serial and offline devices wire just the other three events.
                        AddHandler mEthernet.CommunicationOpening, AddressOf device_CommunicationOpening
                        AddHandler mEthernet.CommunicationOpened, AddressOf device_CommunicationOpened
                        AddHandler mEthernet.CommunicationClosed, AddressOf device_CommunicationClosed
                        AddHandler mEthernet.ControllerTypeChanged, AddressOf device_ControllerTypeChanged
                    End If
                    mEthernet.Configuration = settings.Connection.Ethernet
                    mDevice = mEthernet

                Case ConnectionTypes.OffLine
                    If mOffLine Is Nothing Then
                        mOffLine = New PmacOffLine(settings.Connection.OffLine)
                        AddHandler mOffLine.CommunicationOpened, AddressOf device_CommunicationOpened
                        AddHandler mOffLine.CommunicationClosed, AddressOf device_CommunicationClosed
                        AddHandler mOffLine.ControllerTypeChanged, AddressOf device_ControllerTypeChanged
                    End If
                    mOffLine.Configuration = settings.Connection.OffLine
                    mDevice = mOffLine

                Case Else

            End Select
        End Sub

        Private Sub device_CommunicationOpening(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
            RaiseEvent CommunicationOpening(sender, e)
        End Sub

        Private Sub device_CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
            RaiseEvent CommunicationOpened(sender, e)
        End Sub

        Private Sub device_CommunicationClosed(ByVal sender As IDevice, ByVal e As EventArgs)
            RaiseEvent CommunicationClosed(sender, e)
        End Sub

        Private Sub device_ControllerTypeChanged(ByVal sender As IDevice, ByVal e As EventArgs)
            RaiseEvent ControllerTypeChanged(sender, e)
        End Sub

        ''' <summary>
        ''' Get or set the controller settings. Setting new values closes the open link and
        ''' selects the device of the new connection type.
        ''' </summary>
        Public Property CommunicationSetting As ControllerSettings
            Get
                Return settings
            End Get
            Set(ByVal value As ControllerSettings)
                ' A value of Nothing keeps the previous settings, yet the device is still
                ' reselected, so the open link closes and its configuration is reapplied.
                If value IsNot Nothing Then
                    settings = value
                End If
                SetCommunicationSetting()
            End Set
        End Property

        ''' <summary>
        ''' Returns the device chosen by the last selection. It may be Nothing if no known
        ''' connection type has been set.
        ''' </summary>
        Public ReadOnly Property Device As IDevice
            Get
                Return mDevice
            End Get
        End Property

    End Class
End Namespace
