' Wizard page for the twin-drive probe calculation. It shows a diagram and two distance inputs
' whose meaning depends on controller parameter P360: 2 selects the Y1/Y2 layout and 3 selects the
' X1/X2 layout. MotorSelected rebuilds the labels, picture and values from
' TalkCmc.Options.TwinDrive with event handlers detached, then reattaches them. Later user edits
' then flow through the change handlers back into the same options. OnIsVisible decides from the
' variable dictionary and swver whether the page is offered at all.
Imports Vallerix.Cmm.Driver.Devices.Probe
Imports Vallerix.Cmm.Server.Devices.CNC.CMM

Public Class WizzardTwinDriverProbeCalc
    Inherits WizzContent

    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_TWIN_DRIVE_PROBE

    Protected Overrides Sub MotorSelected()

        ' Handlers are detached first so that loading Checked and Value below does not run the
        ' change handlers and write the options back while they are being read.
        RemoveHandlers()

        ' Kept so the previous picture can be disposed once replaced. If P360 is neither 2 nor 3,
        ' the labels and picture stay as they were, and this same image is the one stretched.
        Dim old_image As Image = pbTwinDriveProbeCalcPicture.Image

        ' The controller is queried again for each comparison here and below, so each branch
        ' follows its reply at that moment.
        If TalkCmc.Controller.SendQuery("P360") = 2 Then
            Label1.Text = "Distance Y1 scale to X scale zero mark"
            Label4.Text = "Distance between Y1 and Y2"
            pbTwinDriveProbeCalcPicture.Image = My.Resources.TwinDriveY
        ElseIf TalkCmc.Controller.SendQuery("P360") = 3 Then
            Label1.Text = "Distance X1 scale to Y scale zero mark"
            Label4.Text = "Distance between X1 and X2"
            pbTwinDriveProbeCalcPicture.Image = My.Resources.TwinDriveX
        End If

        ' stretch image
        Dim orig_bmp As Bitmap
        Dim width, height As Integer

        width = pbTwinDriveProbeCalcPicture.Width
        height = pbTwinDriveProbeCalcPicture.Height
        ' Drawing the current picture into a bitmap the size of the PictureBox scales the diagram
        ' to the control's present size.
        orig_bmp = New Bitmap(width, height)

        ' Stretch the original bitmap into the one sized to fit the PictureBox.
        Dim src_image As Image = pbTwinDriveProbeCalcPicture.Image
        Using gr As Graphics = Graphics.FromImage(orig_bmp)
            ' The pixel at (10,10) of the result is then taken as the background colour and made
            ' transparent, which needs the box to be at least 11 pixels in each dimension.
            gr.DrawImage(pbTwinDriveProbeCalcPicture.Image, 0, 0, orig_bmp.Width, orig_bmp.Height)
        End Using

        ' set background transparent
        orig_bmp.MakeTransparent(orig_bmp.GetPixel(10, 10))
        ' Display the stretched result.
        pbTwinDriveProbeCalcPicture.Image = orig_bmp

        ' Release the images that were replaced.
        If src_image IsNot Nothing AndAlso src_image IsNot old_image Then src_image.Dispose()
        ' src_image is disposed only when it differs from old_image, so an unchanged picture is
        ' not disposed twice. old_image is then disposed because orig_bmp has replaced it in the
        ' control.
        If old_image IsNot Nothing Then old_image.Dispose()

        cbUseCalc.Checked = TalkCmc.Options.TwinDrive.YYProbePointtoP181
        If TalkCmc.Controller.SendQuery("P360") = 2 Then
            ' nudDisY1X holds the gantry-to-cross-scale distance for whichever layout is active,
            ' while nudDisY1Y2 maps to YYAxisDist for both layouts.
            nudDisY1X.Value = TalkCmc.Options.TwinDrive.XY1AxisDist
        ElseIf TalkCmc.Controller.SendQuery("P360") = 3 Then
            nudDisY1X.Value = TalkCmc.Options.TwinDrive.YX1AxisDist
        End If
        nudDisY1Y2.Value = TalkCmc.Options.TwinDrive.YYAxisDist

        ' Inputs and labels are enabled only while the calculation option is on.
        ' cbUseCalc_CheckedChanged applies the same rule when the user clicks.
        If cbUseCalc.Checked Then
            nudDisY1X.Enabled = True
            nudDisY1Y2.Enabled = True
            Label1.Enabled = True
            Label2.Enabled = True
            Label3.Enabled = True
            Label4.Enabled = True
        Else
            nudDisY1X.Enabled = False
            nudDisY1Y2.Enabled = False
            Label1.Enabled = False
            Label2.Enabled = False
            Label3.Enabled = False
            Label4.Enabled = False

        End If
        AddHandlers()
    End Sub

    Public Overrides ReadOnly Property IsMotorSelectionNeeded As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Twin Drive Probe Calculation"
        End Get
    End Property

    Public Overrides Sub OnDispatch_Thread()

    End Sub

    ''' <summary>
    ''' Example: P360 = "3" with swver 31.30 gives True, while P360 = "2" with swver 31.20, or no
    ''' P360 entry, gives False.
    ''' </summary>
    Public Overloads Overrides Function OnIsVisible(ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As Boolean
        ' item must shown if variable is containing value
        Dim shownName As String = "P360"

        Dim shownValue As String = "2"
        Dim shownValue2 As String = "3"

        If variables.ContainsKey(shownName) And swver >= 31.24 Then
            If variables(shownName) = shownValue Or variables(shownName) = shownValue2 Then
                Return (True)
            End If
        End If
        Return (False)
    End Function

    ' Load here is the page's IWizzardContent.Load, which hides the control's Load event.
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        WizzardTwinDriveProbeCalc_Load(Me, e)
    End Sub

    Private Sub WizzardTwinDriveProbeCalc_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Must stay paired with RemoveHandlers, since adding without first removing would make each
    ''' change run its handler twice.
    ''' </summary>
    Private Sub AddHandlers()

        AddHandler cbUseCalc.CheckedChanged, AddressOf cbUseCalc_CheckedChanged
        AddHandler nudDisY1X.ValueChanged, AddressOf nudDisY1X_ValueChanged
        AddHandler nudDisY1Y2.ValueChanged, AddressOf nudDisY1Y2_ValueChanged
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler cbUseCalc.CheckedChanged, AddressOf cbUseCalc_CheckedChanged
        RemoveHandler nudDisY1X.ValueChanged, AddressOf nudDisY1X_ValueChanged
        RemoveHandler nudDisY1Y2.ValueChanged, AddressOf nudDisY1Y2_ValueChanged
    End Sub

    Private Sub cbUseCalc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cbUseCalc.Checked Then
            nudDisY1X.Enabled = True
            nudDisY1Y2.Enabled = True
            Label1.Enabled = True
            Label2.Enabled = True
            Label3.Enabled = True
            Label4.Enabled = True
            ' Persists the choice as soon as it is clicked, whereas MotorSelected only reads it.
            TalkCmc.Options.TwinDrive.YYProbePointtoP181 = True
        Else
            nudDisY1X.Enabled = False
            nudDisY1Y2.Enabled = False
            Label1.Enabled = False
            Label2.Enabled = False
            Label3.Enabled = False
            Label4.Enabled = False
            TalkCmc.Options.TwinDrive.YYProbePointtoP181 = False
        End If
    End Sub

    ''' <summary>
    ''' Writes to the same field MotorSelected loaded for the current P360 layout; if P360 is
    ''' neither 2 nor 3, the edit is not stored.
    ''' </summary>
    Private Sub nudDisY1X_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If TalkCmc.Controller.SendQuery("P360") = 2 Then
            TalkCmc.Options.TwinDrive.XY1AxisDist = nudDisY1X.Value
        ElseIf TalkCmc.Controller.SendQuery("P360") = 3 Then
            TalkCmc.Options.TwinDrive.YX1AxisDist = nudDisY1X.Value
        End If
    End Sub

    Private Sub nudDisY1Y2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TalkCmc.Options.TwinDrive.YYAxisDist = nudDisY1Y2.Value
    End Sub
End Class
