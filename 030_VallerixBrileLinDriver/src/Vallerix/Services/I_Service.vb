Imports Vallerix.BrileLin.Driver
Imports System
Imports System.Collections.Generic
Imports Vallerix.Cmm.Driver.Interface.v400
Imports System.IO
Imports Microsoft.Win32

Namespace Global.Vallerix.Services

    'List of CMC master -> slave connection types
    Public Enum CmcTypes As Short

        'For WPC with main board including serial connection only, if no IIC, SPI or UDP possible on WPC200x board.  See CmcDriverWpc9000Rs232

        WPC2000 = 0 'None type. No UDP, IIC and SPI communicaton possible! 
        ''' <summary>
        ''' Stored as Short. For the WPC20x0 boards the value equals the tens digit of the model
        ''' number, e.g. WPC2030 = 3.
        ''' </summary>
        WPC2010 = 1 'UDP type, master -> slave correspondence 1:1, still RS232 available for CMC #0.
        WPC2020 = 2 'UDP type and IIC type
        WPC2030 = 3 'UDP type and SPI type
        WPC2040 = 4 'UDP type and parallel bus type.

        ''' <summary>
        ''' Unlike the WPC types, one master serves four slaves here.
        ''' </summary>
        CONDOR = 5 ' own UDP type, master -> slave correspondence 1:4, no RS232 connection available.

        R6 = 6 'Receiver R6 board connected directly to PC peripheral PCI board. Master -> slave correspondence 1:1, no RS232 connection available

    End Enum

    'List of application types
    Public Enum AppTypes As Short

        'No application type
        NONE = 0

        'Application type is CMM server and BrileLin
        'CmmServer export settings (xsl files implicitly)to CMM driver. 
        'No need for specific child service calculating destination values of a label. 
        CMM = 1

        'Application type is CT server and BrileLin
        'CtServer export settings (xml file explicitly) to CT driver. 
        'Need for specific child service calculating destination values of a label or other scripted functionality
        CT = 2

        'Marvin-driver for touchprobe-head service
        ' see Vallerix.BrileLin.Driver.Devices.GonioMarvinService specific service dll.
        MARVIN = 3

        'Driver for temperature compensation for measuring arm service
        FISCHER = 4

        'Experimental service settings
        ' Must be set in configs block of user settings.
        EXPERIMENTAL = 99

        'Application types of the controller software (Cmc.SoftwareApp) and its variants
        Undefined
        Smc
        Cmc
        Sfc
        Spice
        Tbd
        Main
        MasterOP
        MGI
        Laserwork
        Lathe
        Dental
        Scopas
        FiveAxis
        CmmXW32
        Circles
        LinesAndCircles
        rowaprolite_main
        prota_main

    End Enum

    ''' <summary>
    ''' Consecutive values from 0 to 5.
    ''' </summary>
    Public Enum SERVICE_PRIORITY
        VALLERIX_BRILELIN_DRIVER_CONTROLLER = 0
        VALLERIX_BRILELIN_DRIVER_DATAGATHERING = 1
        VALLERIX_BRILELIN_DRIVER_HT400 = 2
        VALLERIX_BRILELIN_DRIVER_PROBEHEAD = 3
        VALLERIX_CMM_DRIVER_CMC = 4
        VALLERIX_CMM_SERVER_DEVICES_WPCSERVER = 5
    End Enum

    ''' <summary>
    ''' Basic interface implemented by all services
    ''' </summary>
    Public Interface [IService]
        Inherits IComparable(Of IService)

#Region "static properties"

        'Service identification

        ''' <summary>
        ''' Reads servce ID
        ''' </summary>
        ReadOnly Property [Service_ID]() As Integer


        ''' <summary>
        ''' Reads service ParentID
        ''' </summary>
        ReadOnly Property [Service_ParentID]() As Integer

        ''' <summary>
        ''' Reads service name.
        ''' </summary>
        ReadOnly Property [Service_Name]() As String

        ''' <summary>
        ''' Reads service type name.
        ''' </summary>
        ReadOnly Property [Service_TypeName]() As String

        ''' <summary>
        ''' Readonly service version
        ''' </summary>
        ReadOnly Property [Service_Version]() As Version

        ''' <summary>
        ''' Service source dll
        ''' </summary>
        ReadOnly Property [Service_Source]() As String

        'Settings

        ''' <summary>
        ''' Gets service settings by reference (C#) or not
        ''' </summary>
        ReadOnly Property [Service_Settings]() As Object

#End Region

#Region "live cycle"

        ''' <summary>
        ''' Service pre-constructor
        ''' </summary>
        ReadOnly Property [Service_DispatchThreadTime]() As Long

        ''' <summary>
        ''' Service initialization after construction. Not callable for other services.
        ''' </summary>
        Sub [Service_Load](ByVal configs As Dictionary(Of String, String))

        ''' <summary>
        ''' Service Finalization before destruction. Not callable for other services.
        ''' </summary>
        Sub [Service_Unload](ByVal configs As Dictionary(Of String, String))

#End Region

#Region "internal data processing for a service"

        ''' <summary>
        ''' The brackets only escape the identifier; the member is called as Service_DispatchThread.
        ''' </summary>
        Sub [Service_DispatchThread]()

#End Region

#Region "interprocess communication between services"


        ''' <summary>
        ''' Service load notify for others
        ''' </summary>
        Sub [Service_ServiceLoaded](ByVal s As IService)

        ''' <summary>
        ''' Service unload notify to others
        ''' </summary>
        Sub [Service_ServiceUnLoaded](ByVal s As IService)

        ''' <summary>
        ''' Service priority is a number between min of 0 and maximal 
        ''' 2.1 Thread lock 
        ''' Every implementing service becomes an exclusive block
        ''' notification of all other services. Only the current service
        ''' is allowed to run within the block until release part of 
        ''' the handshake.
        ''' priority
        ''' This method can be called from any service.
        ''' </summary>
        ReadOnly Property Service_Priority As Integer

        ''' <summary>
        ''' e is ByRef, so a handler may replace the EventArgs object and the raising service sees
        ''' the replacement.
        ''' </summary>
        Event Service_ExclusiveBlockBegin(ByVal sender As IService, ByRef e As EventArgs)
        ''' <summary>
        ''' Begin and End are separate events, and the interface itself does not enforce that every
        ''' Begin is followed by an End.
        ''' </summary>
        Event Service_ExclusiveBlockEnd(ByVal sender As IService, ByRef e As EventArgs)

#End Region

#Region "operational control by the user"

        ''' <summary>
        ''' service enabled according to timer events
        ''' </summary>
        ''' <value>True | False</value>
        ''' <remarks>
        ''' This is more a behavioral status then run time configuration, that bypasses
        ''' internal processing of the service. Thus excludes one service from
        ''' the circle of services and makes it unavaliable.
        ''' </remarks>
        Property [Service_TimerEnabled]() As Boolean

        ''' <summary>
        ''' Timer status: can only be read, not set or disabled,
        ''' because this disables already the timer, thus this should only
        ''' be done by the service itself.
        ''' </summary>
        Property [Service_TimerDisabledForced]() As Boolean

        ''' <summary>
        ''' Service is enabled. Set by user or restored after exception.
        ''' This is the main on/off state, that merely allows the service to participate
        ''' in the processing loop.
        ''' </summary>
        Property [Service_Enabled]() As Boolean


        ''' <summary>
        ''' Service is visible to the user at runtime (like CmcDriverWpc9000Rs232Service)
        ''' </summary>
        ''' <remarks>Read only property declared by the service. Used to 
        ''' generate the process tree and to handle enabeling disableing etc.
        ''' at run time.
        ''' Disables access to load and to unload.</remarks>
        ReadOnly Property [Service_Visible]() As Boolean

        ''' <summary>
        ''' Service is loaded but not unloaded, thus it can be enabled.
        ''' </summary>
        ''' <remarks>
        ''' Read only flag, that allows to process restart, after a program exception,
        ''' without reloading the service.
        ''' 
        ''' List of possible states
        ''' [Service_Enabled]
        ''' [Service_TimerDisabledForced] 
        ''' [Service_TimerEnabled]
        ''' [Service_Visible]
        ''' [Service_Loaded]
        ''' [Service_UnLoaded]
        ''' </remarks>
        ReadOnly Property [Service_Loaded]() As Boolean

        ''' <summary>
        ''' Is unloaded and cannot be loaded again, if is.
        ''' </summary>
        ReadOnly Property [Service_UnLoaded]() As Boolean

#End Region

    End Interface

End Namespace
