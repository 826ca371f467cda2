' Contract for one page of a wizard. Its read-only flags tell the host which motor, axis, brake
' and mode controls to show, and how often to call Dispatch_Thread. Events carry chart data,
' download requests and exclusive-block boundaries back to the host. The visibility members let
' the host pass variable values to IsVisible. Pages are comparable, so a list of them can be
' sorted.
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Driver.Devices

Public Interface IWizzardContent
    Inherits IComparable(Of IWizzardContent)

    ReadOnly Property Key() As Integer
    ReadOnly Property Title() As String
    ReadOnly Property IsMotorSelectionNeeded() As Boolean
    ReadOnly Property IsMotorStatusNeeded() As Boolean
    ReadOnly Property IsMotorControlsNeeded() As Boolean
    ReadOnly Property IsTwinDriveNeeded() As Boolean
    ReadOnly Property IsBrakeSelectionNeeded() As Boolean
    ReadOnly Property IsMoveCommonSettingsNeeded() As Boolean
    ReadOnly Property VisibleAxisType() As CmcAxisType
    ReadOnly Property CombMainAxisNeeded() As Boolean
    ReadOnly Property Dispatch_Thread_Time() As Integer
    ReadOnly Property MotorStatusError() As Boolean
    ReadOnly Property IsModeControlsNeeded() As ModeControls


    Sub Load()
    Sub Unload(ByVal closing As Boolean)

    Sub MotorSelecting()
    Sub MotorSelected(ByVal motor As CmcMotors)

    Sub Service_AdvancedUser(ByVal flag As Boolean)

    Event DataGenerated(ByVal sender As Object, ByVal category As String, ByVal subCategory As String, ByVal serieslist As List(Of LineChartSeries), ByVal plot_name As String)
    Event DownloadFile(ByVal sender As Object, ByRef e As DownloadFileEventArgs)
    Event ExclusiveBlockBegin(ByVal sender As Object, ByRef e As EventArgs)
    Event ExclusiveBlockEnd(ByVal sender As Object, ByRef e As EventArgs)

    Sub Dispatch_Thread()

    Function GetVisibleConditionVariableNames() As String()
    Function IsVisible(ByVal variables As Dictionary(Of String, String)) As Boolean
    Event VisibleConditionVariableValueChanged(ByVal sender As Object, ByVal variable As String, ByVal value As String)
    Sub RefreshIOItems()

End Interface

''' <summary>
''' The values are distinct bits, so they combine: Joystick Or Home is 5, and None means no mode
''' controls.
''' </summary>
Public Enum ModeControls
    None = 0
    Joystick = 1
    Override = 2
    Home = 4
End Enum
