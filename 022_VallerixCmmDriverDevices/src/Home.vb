Imports Vallerix.Cmm.Driver.Devices.Tables

''' <summary>
''' PMAC Homing Management
''' </summary>
''' <remarks>
''' </remarks>
Public Class Home
    Inherits CmcHelper

    ''' <summary>
    ''' Constructor for class home. Instance of class home will be managed by Cmx
    ''' </summary>
    ''' <param name="cmc">mother cmc</param>
    Public Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub

    ''' <summary>
    ''' This property gets or sets the maximum homing speed
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MaxSpeed() As Double
        Get
            ' Every read and write here goes straight to a controller P variable through
            ' SendQuery or SendAssignment. This object holds no copy of any value.
            Return SendQuery("P280")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P280", value)
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the maximum homing acceleration of fast homing speed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MaxFastSpeed() As Double
        Get
            Return SendQuery("P259")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P259", value)
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the maximum homing acceleration
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Property MaxAcc() As Double
        Get
            Return SendQuery("P284")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P284", value)
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the Home Sequence
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HomeSequence() As HomeSequences
        Get
            ' The integer read converts to HomeSequences even when no member matches it.
            Return SendQueryInt("P283")
        End Get
        Set(ByVal value As HomeSequences)
            SendAssignment("P283", CInt(value))
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the direction for homing in X direction
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Property XHomeDirection() As Short
        Get
            Return CShort(SendQueryInt("P285"))
        End Get
        Set(ByVal value As Short)
            SendAssignment("P285", CInt(value))
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the direction for homing in Y direction
    ''' </summary>
    ''' <remarks></remarks>
    Public Property YHomeDirection() As Short
        Get
            Return CShort(SendQueryInt("P286"))
        End Get
        Set(ByVal value As Short)
            SendAssignment("P286", CInt(value))
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the direction for homing in Z direction
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ZHomeDirection() As Short
        Get
            Return CShort(SendQueryInt("P287"))
        End Get
        Set(ByVal value As Short)
            SendAssignment("P287", CInt(value))
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the direction for homing in Z2 direction
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Z2HomeDirection() As Short
        Get
            ' Below CpuType 3 the variable is not read: the getter returns 0, the default of
            ' its type, and the setter does nothing.
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                Return CShort(SendQueryInt("P2012"))
            End If
        End Get
        Set(ByVal value As Short)
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                SendAssignment("P2012", CInt(value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the HomeReferenceMarkConfiguration
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Property HomingReferenceMarkConfiguration() As HomingReferenceMarkConfigurations
        Get

            ' Four flags, one per mode, in the order of the Select below: P279 MarkLimit, P289
            ' MarkHomeFlag, P125 HomeFlag, P528 HomeMapping. No flag at 1 means Mark; two or
            ' more at 1 give Unknown.
            Dim refIndex As Integer = 1
            Dim signId As Integer
            Dim invalid As Boolean
            Dim responses As Double()
            responses = SendQuery("P279", "P289", "P125", "P528")
            For Each Response As Double In responses
                ' Only an exact 1 counts as set; any other value is treated as clear.
                If Val(Response) = 1 Then
                    If signId = 0 Then
                        signId = refIndex
                    Else
                        invalid = True
                        Exit For
                    End If
                End If
                refIndex += 1
            Next
            Dim ReturnValue As HomingReferenceMarkConfigurations
            If invalid Then
                ReturnValue = HomingReferenceMarkConfigurations.Unknown
                GoTo end0
            End If
            Select Case signId
                Case 0
                    ReturnValue = HomingReferenceMarkConfigurations.Mark
                Case 1
                    ReturnValue = HomingReferenceMarkConfigurations.MarkLimit
                Case 2
                    ReturnValue = HomingReferenceMarkConfigurations.MarkHomeFlag
                Case 3
                    ReturnValue = HomingReferenceMarkConfigurations.HomeFlag
                Case 4
                    ReturnValue = HomingReferenceMarkConfigurations.HomeMapping
                Case Else
                    ReturnValue = HomingReferenceMarkConfigurations.Unknown
                    GoTo end0
            End Select
end0:           Return ReturnValue
        End Get
        Set(ByVal value As HomingReferenceMarkConfigurations)
            ' All four flags go out in one command, so exactly one is set after a write.
            ' Unknown matches no case and sends nothing.
            Select Case value
                Case HomingReferenceMarkConfigurations.Mark
                    Send("P279=0P289=0P125=0P528=0")
                Case HomingReferenceMarkConfigurations.MarkLimit
                    Send("P279=1P289=0P125=0P528=0")
                Case HomingReferenceMarkConfigurations.MarkHomeFlag
                    Send("P279=0P289=1P125=0P528=0")
                Case HomingReferenceMarkConfigurations.HomeFlag
                    Send("P279=0P289=0P125=1P528=0")
                Case HomingReferenceMarkConfigurations.HomeMapping
                    Send("P279=0P289=0P125=0P528=1")
            End Select
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the value if homing Zero-signal is activated
    '''  </summary>
    ''' <seealso cref="Channel.ReferenceMark">Channel.ReferenceMark</seealso>
    ''' <remarks></remarks>
    Public Property ReferenceMarkEnabled() As Boolean
        Get
            ' Inverted: P529 = 0 means the reference mark is in use, and any other value reads
            ' as disabled.
            Dim Response As Double
            Response = SendQuery("P529")
            If Response = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            Dim Wert As Double
            If value Then
                Wert = 0
            Else
                Wert = 1
            End If
            SendAssignment("P529", Wert)
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the position used for post homing move for X axis [mm]
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PostMoveX() As Double
        Get
            Return SendQuery("P703")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P703", value)
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the position used for post homing move for Y axis [mm]
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PostMoveY() As Double
        Get
            Return SendQuery("P704")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P704", value)
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the position used for post homing move for Z axis [mm]
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PostMoveZ() As Double
        Get
            Return SendQuery("P705")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P705", value)
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the position used for post homing move for Z2 axis [mm]
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PostMoveZ2() As Double
        Get
            ' Same CpuType 3 gate as Z2HomeDirection. Older controllers read 0 and ignore
            ' writes for the Z2 and R moves and offsets.
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                Return SendQuery("P2013")
            End If
        End Get
        Set(ByVal value As Double)
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                SendAssignment("P2013", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the position used for post homing move for R axis [mm]
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PostMoveR() As Double
        Get
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                Return SendQuery("P2001")
            End If
        End Get
        Set(ByVal value As Double)
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                SendAssignment("P2001", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the Offset position used for home for X axis [mm]
    '''  </summary>
    ''' <remarks></remarks>
    Public Property OffsetX() As Double
        Get
            Return SendQuery("P256")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P256", value)
            ' Only the X offset is also written to Q1452, and only when the software version
            ' exceeds 31. The getter still reads P256 alone.
            If TalkCmc.SoftwareVersion > 31 Then
                SendAssignment("Q1452", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the Offset position used for home for Y axis [mm]
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OffsetY() As Double
        Get
            Return SendQuery("P257")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P257", value)
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the Offset position used for home for Z axis [mm]
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OffsetZ() As Double
        Get
            Return SendQuery("P258")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P258", value)
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the Offset position used for home for Z2 axis [mm]
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OffsetZ2() As Double
        Get
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                Return SendQuery("P2011")
            End If
        End Get
        Set(ByVal value As Double)
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                SendAssignment("P2011", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property gets or sets the Offset position used for home for R axis [mm]
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OffsetR() As Double
        Get
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                Return SendQuery("P2000")
            End If
        End Get
        Set(ByVal value As Double)
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                SendAssignment("P2000", value)
            End If
        End Set
    End Property
End Class
