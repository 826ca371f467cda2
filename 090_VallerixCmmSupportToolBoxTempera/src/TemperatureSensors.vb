' Shows the T-BUS temperature sensors as three text columns and prepares a data-gathering set so
' the same sensors can be plotted. The constructor sets up the toolbar, menu and settings-menu
' entries, and Form_Load and FormClosing restore and save the window's position and size through
' ServiceSettings. Each dispatch tick rebuilds the name, temperature and error columns from
' TalkCmc.TBus. Communication events show or hide the entry points depending on the CPU type.
' tps.StateChanging is marshalled onto the UI thread and builds the "Temperature.Sensors" set when
' its state is DEFINITION.
Imports System.ComponentModel
Imports System.IO
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Support.Toolbox
Imports Vallerix.Cmm.Support.Toolbox.Plot
Imports Vallerix.Cmm.Support.Toolbox.PropertyViewer
Imports Vallerix.Cmm.Driver.Devices

Partial Public Class TemperatureSensors
  Inherits ServiceUI

  Public Sub New()
    InitializeComponent()

    tsb.Image = My.Resources.Temperature
    tsb.ImageTransparentColor = Color.Silver
    tsb.Name = "tsbTemperatureSensors"
    tsb.Size = New System.Drawing.Size(23, 22)
    tsb.ToolTipText = Service_Name

    tsmi.Image = My.Resources.Temperature
    tsmi.ImageTransparentColor = Color.Silver
    tsmi.Name = "tsmiTemperatureSensors"
    tsmi.Size = New System.Drawing.Size(157, 22)
    tsmi.Text = Service_Name

    tsmiSettings.Name = "tsmiSettingsTemperatureSensors"
    tsmiSettings.Size = New System.Drawing.Size(150, 22)
    tsmiSettings.Text = Service_Name & " ..."

    tps.bStart.Dock = DockStyle.Fill
    ' The start button fills its cell and shows only the plot image, with no caption.
    tps.bStart.Text = ""
    tps.bStart.Image = My.Resources.Toolbox_Plot
  End Sub

  Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    Me.Location = ServiceSettings.Default.ToolBoxTemperaturSensorsLocation
    Me.Size = ServiceSettings.Default.ToolBoxTemperaturSensorsSize
    Me.Text = Service_Name
  End Sub

  Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    ' A close by the user is turned into hiding, so the window instance stays alive and can be
    ' shown again; other close reasons go ahead. Geometry is saved in both cases.
    If e.CloseReason = CloseReason.UserClosing Then
      e.Cancel = True
      Hide()
    End If
    ServiceSettings.Default.ToolBoxTemperaturSensorsLocation = Me.Location
    ServiceSettings.Default.ToolBoxTemperaturSensorsSize = Me.Size
  End Sub

  Overrides ReadOnly Property Service_Name() As String
    Get
      Return "T-BUS"
    End Get
  End Property

  Overrides ReadOnly Property Service_DispatchThreadTime() As Long
    Get
      Return ServiceSettings.Default.ToolBoxTemperaturSensorsDispatchThreadTime
    End Get
  End Property

  Public Overrides Sub Service_OnDispatchThread()
    ' Only TURBO1 and later CPU types get sensor output; lower types get a notice and empty
    ' columns.
    If TalkCmc.Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
      ' The three strings are built in step, each entry followed by a blank line, so the three
      ' labels stay aligned row by row; each starts with a header and a blank line.
      Dim valuesNumbers As String = "Number     (ID)" + vbCrLf + vbCrLf
      Dim values As String = "Temp [°C]" + vbCrLf + vbCrLf

      Dim errorCodes As String = "Error code" + vbCrLf + vbCrLf

      For Each temperatureSensor In TalkCmc.TBus.Values
        ' Sensors whose ID equals this string are left out of all three columns.
        If temperatureSensor.ID <> "00000000000000" Then
          valuesNumbers += temperatureSensor.Name + " (" + temperatureSensor.ID + "):" + vbCrLf + vbCrLf
          ' F2 gives two decimals, so 21.456 shows as 21.46.
          values += String.Format("{0:F2}", temperatureSensor.Temperature) + vbCrLf + vbCrLf
          errorCodes += String.Format("{0}", temperatureSensor.ErrorNumber) + vbCrLf + vbCrLf
        End If
      Next

      ' The last row is the bus itself: a name entry and the bus-level error number, with no
      ' temperature entry.
      valuesNumbers += "T-BUS:" + vbCrLf + vbCrLf
      errorCodes += TalkCmc.TBus.ErrorNumber & vbCrLf & vbCrLf

      lNames.Text = valuesNumbers
      lTemperatures.Text = values
      lErrors.Text = errorCodes
    Else
      lNames.Text = "This application is not compatible with the configured hardware"
      lTemperatures.Text = ""
      lErrors.Text = ""
    End If
  End Sub

  Overrides ReadOnly Property Service_Priority() As Integer
    Get
      Return 15
    End Get
  End Property

  Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
    Get
      Return ServiceSettings.Default
    End Get
  End Property

  Protected Overrides Sub Service_TsmiSettingsOnClick(ByVal sender As Object, ByVal e As EventArgs)
    ' Shows the shared property viewer, restoring it if it is minimized, and points it at these
    ' settings.
    Dim propertyViewer = CType(Service_GetRunningService(GetType(ToolBoxPropertyViewer)), ToolBoxPropertyViewer)
    propertyViewer.Show()
    If propertyViewer.WindowState = FormWindowState.Minimized Then propertyViewer.WindowState = FormWindowState.Normal
    propertyViewer.SelectedObject = ServiceSettings.Default
  End Sub

  Protected Overrides Sub Service_OnLoad()
    ' These handlers drive the visibility of the entry points on every later connect and
    ' disconnect.
    AddHandler TalkCmc.CommunicationOpened, AddressOf Controller_CommunicationOpened
    AddHandler TalkCmc.CommunicationClosed, AddressOf Controller_CommunicationClosed
  End Sub

  Private Sub Controller_CommunicationOpened(ByVal sender As Cmc, ByVal e As Vallerix.Services.CommunicationOpenedEventArgs)
    ' hide the toolbox if the DCM3 is active
    If e.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
      Hide()
      ' On older CPU types the toolbar, menu and settings entries are hidden as well as the
      ' window.
      EnableControls(False)
    Else
      EnableControls()
    End If
  End Sub

  ''' <summary>
  ''' val defaults to True, so EnableControls() with no argument shows all three entry points and
  ''' False hides them.
  ''' </summary>
  Private Sub EnableControls(Optional ByVal val As Boolean = True)
    tsb.Visible = val
    tsmi.Visible = val
    tsmiSettings.Visible = val
  End Sub

  Private Sub Controller_CommunicationClosed(ByVal sender As Cmc, ByVal e As EventArgs)
    Hide()
  End Sub

  ''' <summary>
  ''' The field is Shared, so the first lookup of the running plot service is cached for all
  ''' instances.
  ''' </summary>
  Private Shared _plot As ToolBoxPlot
  Protected ReadOnly Property Plot() As ToolBoxPlot
    Get
      If _plot Is Nothing Then
        _plot = CType(Service_GetRunningService(GetType(ToolBoxPlot)), ToolBoxPlot)
      End If
      Return _plot
    End Get
  End Property

  Dim dis_name As String = "Temperature.Sensors"

  Private Delegate Sub tps_StateChangingDelegate(ByVal sender As Object, ByVal e As Vallerix.BrileLin.Driver.StateEventArgs)
  ''' <summary>
  ''' The delegate instance is created once and reused whenever the handler re-enters itself through
  ''' Invoke.
  ''' </summary>
  Dim _tps_StateChangingDelegate As New tps_StateChangingDelegate(AddressOf tps_StateChanging)

  Private Sub tps_StateChanging(ByVal sender As Object, ByVal e As Vallerix.BrileLin.Driver.StateEventArgs) Handles tps.StateChanging
    Try
      ' Make this call thread-safe
      If InvokeRequired Then
        ' Runs this handler again on the UI thread with the same arguments, then returns so the
        ' work is not done twice.
        Invoke(_tps_StateChangingDelegate, New Object() {sender, e})
        Exit Sub
      End If

      If (e.State = Vallerix.BrileLin.Driver.DataGatheringStates.DEFINITION) Then

        ' An existing set is reused; otherwise it is created in continuous mode. Either way it
        ' becomes the selected set.
        If Vallerix.BrileLin.Driver.DataItemSet.Exists(dis_name) Then
          TalkDG.DataItemSetSelectedName = dis_name
        Else
          Vallerix.BrileLin.Driver.DataItemSet.Create(dis_name, Vallerix.BrileLin.Driver.PlotTypes.CONTINUOUS_MODE)
          TalkDG.DataItemSetSelectedName = dis_name
        End If

        Dim new_text_id As String
        Dim i As Integer
        Dim dis = TalkDG.DataItemSetSelected
        ' Sources are added only when the selected set is the one named above.
        If dis IsNot Nothing AndAlso dis.Name = dis_name Then
          Dim reload_text As Boolean = False
          Dim new_text_br As String

          For Each temperature_Sensor In TalkCmc.TBus.Values
            new_text_id = "Temperature"
            new_text_br = temperature_Sensor.Name + " "
            new_text_id = new_text_br + new_text_id

            ' Sensor i (zero-based) is read from variable P(1131+i), so the first sensor comes
            ' from P1131 and the third from P1133. It is added as item i+1.
            dis.AddDataGatheringSource(new_text_id, TalkCmc.Controller.MemoryMap.Variable_DefAddress("P" & (i + 1131)), 1, "Temperature [°C]", "Time [ms]")
            Vallerix.BrileLin.Driver.DataItemSet.AddItem(dis_name, new_text_id, i + 1, True, False, Color.Empty)
            i += 1
          Next
        End If

        ' Plot type, sample count and rate are applied again from settings on each DEFINITION
        ' pass, so changed settings take effect at the next definition.
        dis.PlotType = Vallerix.BrileLin.Driver.PlotTypes.CONTINUOUS_MODE
        dis.Samples = CInt(ServiceSettings.Default.PlotSamples)
        dis.SampleRate = ServiceSettings.Default.PlotPollingTime
      End If
    Catch exp As Exception
      Throw exp
    Finally
    End Try
  End Sub
End Class
