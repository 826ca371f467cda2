Namespace Communication

    ''' <summary>
    ''' Values of IDevice.Type for the controller links.
    ''' </summary>
    Public Enum DeviceTypes
        SerialPort = 0
        Ethernet = 1
        OffLine = 2
    End Enum

End Namespace
