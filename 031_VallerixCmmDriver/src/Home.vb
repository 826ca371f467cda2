Namespace Vallerix.Cmm.Driver
''' <summary>
''' Exposes the homing parameters and the choice of reference mark. Each member is a direct
''' controller read or write with no caching.
''' </summary>
<Microsoft.VisualBasic.ComClass(Home.ClassId, Home.InterfaceId, Home.EventsId)> Public Class Home
    Inherits CmcHelper
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "35E13984-5ADC-4d99-8552-55180C667CFE"
    Public Const InterfaceId As String = "35C71AF4-1F79-4397-BE3C-1F756E080A60"
    Public Const EventsId As String = "CA176E80-E047-45b0-A3B0-D54B114EDECE"
#End Region

    Public Sub New(ByRef controller As BrileLin.Driver.Controller)
        MyBase.New(controller)
    End Sub

#Region "COM Interface Functions"
    <System.Runtime.InteropServices.DispId(1)> Public Property MaxSpeed() As Double
        Get
            Dim value As Double = Val(Send("P280"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P280=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(2)> Public Property MaxFastSpeed() As Double
        Get
            Dim value As Double = Val(Send("P259"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P259=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(3)> Public Property MaxAcc() As Double
        Get
            Dim value As Double = Val(Send("P284"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P284=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(4)> Public Property HomeSequence() As HomeSequences
        Get
            ' CInt rounds halves to even, so 2.5 becomes 2. The cast is not checked, so a number
            ' that is not defined in HomeSequences is returned unchanged.
            Dim value As HomeSequences = CType(CInt(Val(Send("P283"))), HomeSequences)
            Return value
        End Get
        Set(ByVal value As HomeSequences)
            Send("P283=" & value)
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(5)> Public Property XHomeDirection() As Short
        Get
            ' CShort rounds the same way and raises an OverflowException for a reply outside
            ' -32768 to 32767.
            Dim value As Short = CShort(Val(Send("P285")))
            Return value
        End Get
        Set(ByVal value As Short)
            Send("P285=" & value)
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(6)> Public Property YHomeDirection() As Short
        Get
            Dim value As Short = CShort(Val(Send("P286")))
            Return value
        End Get
        Set(ByVal value As Short)
            Send("P286=" & value)
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(7)> Public Property ZHomeDirection() As Short
        Get
            Dim value As Short = CShort(Val(Send("P287")))
            Return value
        End Get
        Set(ByVal value As Short)
            Send("P287=" & value)
        End Set
    End Property

    ''' <summary>
    ''' Three controller flags are presented as one setting. At most one of them may be 1 for the
    ''' result to be known.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(8)> Public Property HomingReferenceMarkConfiguration() As HomingReferenceMarkConfigurations
        Get
            Dim mark As Integer
            Dim limit As Boolean
            Dim i As Integer = 1
            Dim answerstring As String
            Dim answer As String
            ' All three parameters are queried in one request. The reply is split on carriage
            ' returns, and its lines are taken in the order P279, P289, P125.
            answer = Send("P279P289P125")
            Dim tmp() As String = Split(answer, vbCr)

            ' mark keeps the 1-based position of the first line equal to 1. A second line equal to
            ' 1 ends the scan as Unknown. For example, replies 0,1,0 give mark 2, replies 1,0,1
            ' give Unknown, and all zeros give mark 0.
            For Each answerstring In tmp
                If Val(answerstring) = 1 Then
                    If mark = 0 Then
                        mark = i
                    Else
                        limit = True
                        Exit For
                    End If
                End If
                i = i + 1
            Next

            Dim value As HardwareLimitConfigurations
            If limit Then
                value = HardwareLimitConfigurations.Unknown
            Else
                Select Case mark
                    Case 0
                        value = HardwareLimitConfigurations.None
                    Case 1
                        value = HardwareLimitConfigurations.Standard
                    Case 2
                        value = HardwareLimitConfigurations.Inverted
                    Case 3
                        value = HardwareLimitConfigurations.HomeFlag
                    ' Reached when the reply has more lines than expected and a later line is 1.
                    Case Else
                        value = HardwareLimitConfigurations.Unknown
                End Select
            End If
            ' The result is converted by numeric value from HardwareLimitConfigurations to
            ' HomingReferenceMarkConfigurations, so the member numbers of the two enums must stay
            ' aligned.
            Return CType(value, HomingReferenceMarkConfigurations)
        End Get
        Set(ByVal value As HomingReferenceMarkConfigurations)
            ' Each case writes all three flags in one command and leaves at most one of them at 1,
            ' which is the only state the getter maps to a known value. Any other value sends
            ' nothing and leaves the controller unchanged.
            Select Case value
                Case HomingReferenceMarkConfigurations.Mark
                    Send("P279=0P289=0P125=0")
                Case HomingReferenceMarkConfigurations.MarkLimit
                    Send("P279=1P289=0P125=0")
                Case HomingReferenceMarkConfigurations.MarkHomeFlag
                    Send("P279=0P289=1P125=0")
                Case HomingReferenceMarkConfigurations.HomeFlag
                    Send("P279=0P289=0P125=1")
            End Select
        End Set
    End Property


#End Region

End Class
End Namespace
