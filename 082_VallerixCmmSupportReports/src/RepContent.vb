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
