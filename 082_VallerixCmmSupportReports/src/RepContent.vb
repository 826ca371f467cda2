Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Support.Wizzard

''' <summary>
''' Base of the report pages: a wizard page that adds its report data to the shared DataCollection,
''' and that runs its job (OnDoJob) by itself while Automatic is set, for every selectable motor
''' when it needs one, and then asks for the next page.
''' </summary>
Public Class RepContent
    Inherits WizzContent
    Implements IReportContent

    ''' <summary>
    ''' Automatic report generation: set by ReportStart, cleared by ReportFinish and by the menu.
    ''' </summary>
    Public Shared Automatic As Boolean

    Protected pDataCollection As List(Of Object)

    Protected Shared source As String = Report.source

    ''' <summary>
    ''' Names of the gathered items of the last CreateDataItemSetMoves/CreateDataItemSetTunning:
    ''' commanded and actual position, commanded and actual velocity, and M84 (move-phase marks).
    ''' </summary>
    Protected dicp, diap, dicv, diav, dim84 As String

    Public Event NextContent(ByVal sender As IReportContent, ByRef e As EventArgs) Implements IReportContent.NextContent
    Public Event NextMotor(ByVal sender As IReportContent, ByRef e As EventArgs) Implements IReportContent.NextMotor
    Public Event BackMotor(ByVal sender As IReportContent, ByRef e As EventArgs) Implements IReportContent.BackMotor

    Public Property DataCollection() As List(Of Object) Implements IReportContent.DataCollection
        Get
            Return pDataCollection
        End Get
        Set(ByVal value As List(Of Object))
            pDataCollection = value
            OnDataCollectionChanged()
        End Set
    End Property

    ''' <summary>
    ''' A page adds its data object to pDataCollection here.
    ''' </summary>
    Protected Overridable Sub OnDataCollectionChanged()
    End Sub

    ''' <summary>
    ''' The page's job in automatic mode (usually its Start button).
    ''' </summary>
    Public Overridable Sub OnDoJob()
    End Sub

    ''' <summary>
    ''' The control's Load event under its own name: WizzContent's Sub Load (IWizzardContent.Load) hides
    ''' it from the pages, which handle Me.Load.
    ''' </summary>
    Public Shadows Event Load As EventHandler

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        RaiseEvent Load(Me, e)
    End Sub

    Private Sub LoadContent() Implements IWizzardContent.Load
        MyBase.Load()
        If Automatic Then
            ' After the page is shown, so that its buttons can be clicked.
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf DoJobs)) Else DoJobs()
        End If
    End Sub

    ''' <summary>
    ''' Makes the data item set setName the gathered one: the selected axis's commanded and actual
    ''' position and velocity and M84, named after prefix. Position registers count 1/(Ix08*32) and
    ''' velocity registers 1/(Ix09*32) of a count; scale is the length of a count in unit.
    ''' </summary>
    Protected Sub CreateDataItemSetMoves(ByVal setName As String, ByVal prefix As String, ByVal unit As String, ByVal scale As Double, ByVal ip08 As Integer, ByVal iv08 As Integer)
        Dim regs As BrileLin.Driver.IMotorRegisters = TalkCmc.Controller.MemoryMap.MotorRegisters
        Dim m As Short = CShort(pAxis)
        Dim pf As Double = scale / (System.Math.Max(ip08, 1) * 32)
        Dim vf As Double = scale / (System.Math.Max(iv08, 1) * 32)
        dicp = prefix & " cmd pos"
        diap = prefix & " act pos"
        dicv = prefix & " cmd vel"
        diav = prefix & " act vel"
        dim84 = prefix & " M84"
        Dim items As BrileLin.Driver.DataItemSet = BrileLin.Driver.DataItemSet.Create(setName)
        items.Add(dicp, regs.Present_desired_position(m), 0, pf, unit, "ms", 0, True, False, Color.Blue)
        items.Add(diap, regs.Present_actual_position(m), 0, pf, unit, "ms", 1, True, False, Color.Red)
        items.Add(dicv, regs.Present_desired_velocity(m), 0, vf, unit, "ms", 2, True, False, Color.Green)
        items.Add(diav, regs.Present_actual_velocity(m), 0, vf, unit, "ms", 3, True, False, Color.Orange)
        items.Add(dim84, TalkCmc.Controller.MemoryMap("M84"), 0, 1, "", "ms", 4, True, False, Color.Gray)
        TalkDG.DataItemSetSelected = items
    End Sub

    ''' <summary>
    ''' The set of a tuning run: as CreateDataItemSetMoves, velocities scaled like positions (the
    ''' caller gives Ix08 only).
    ''' </summary>
    Protected Sub CreateDataItemSetTunning(ByVal setName As String, ByVal prefix As String, ByVal unit As String, ByVal scale As Double, ByVal ip08 As Integer)
        CreateDataItemSetMoves(setName, prefix, unit, scale, ip08, ip08)
    End Sub

    Private Sub DoJobs()
        Dim e As EventArgs = EventArgs.Empty
        If IsMotorSelectionNeeded Then
            RaiseEvent BackMotor(Me, e)
            Dim last As Driver.Devices.CmcMotors
            Do
                last = motor
                OnDoJob()
                RaiseEvent NextMotor(Me, e)
            Loop While Automatic AndAlso motor <> last
        Else
            OnDoJob()
        End If
        If Automatic Then RaiseEvent NextContent(Me, e)
    End Sub
End Class

''' <summary>
''' Measured data in CSV form (the chart's GetStringCsv); ReportFinish writes Data to a .csv file.
''' </summary>
Public Class CsvData
    Private ReadOnly pData As String

    Public Sub New(ByVal data As String)
        pData = data
    End Sub

    Public ReadOnly Property Data() As String
        Get
            Return pData
        End Get
    End Property
End Class
