' A wizard page for setting up the scan probe keeps on-screen editors in step with the shared
' TalkCmc options and scan mode. When dispatched, it queries the controller for deflection, shows
' the probe home offsets, and loads the calibration matrix and the Na, Nb and Nc values through
' ReadValues. Every edit calls WriteValues, which pushes all twelve values back. The buttons set
' TalkCmc.Mode.
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Services

Public Class ScanProbe
    Inherits Vallerix.Cmm.Support.Wizzard.WizzContent

    ''' <summary>
    ''' The Key property reports this shared value to identify the page.
    ''' </summary>
    Public Shared ClassKey As Scan.ScanKeys = Scan.ScanKeys.SCANKEY_PROBE

    Public Sub New()

        InitializeComponent()

        ' Anchored bottom, left and right, so the deflection display stretches with the page
        ' width.
        uDeflection.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        uDeflection.Location = New Drawing.Point(6, 445)
        uDeflection.Margin = New Padding(0)
        uDeflection.Size = New Drawing.Size(538, 54)
    End Sub
    Public Overrides ReadOnly Property Key As Integer
        Get
            Return ClassKey
        End Get
    End Property
    Public Overrides ReadOnly Property Title As String
        Get
            Return "Setup Probe"
        End Get
    End Property

    Public Overrides Sub OnDispatch_Thread()
        Dim res As Double()
        ' The result needs at least two elements: index 0 becomes the maximum deflection and index
        ' 1 the current deflection.
        res = TalkCmc.Controller.SendQuery("P833", "Q608")
        uDeflection.DeflectionMax = res(0)
        uDeflection.Deflection = res(1)

        ' F0 rounds to a whole number, so an offset of 12.6 shows as "13".
        tox.Text = String.Format("{0:F0}", TalkCmc.Options.Probe.HomeOffsetX)
        toy.Text = String.Format("{0:F0}", TalkCmc.Options.Probe.HomeOffsetY)
        toz.Text = String.Format("{0:F0}", TalkCmc.Options.Probe.HomeOffsetZ)
        ReadValues()
    End Sub

    Private Sub ReadValues()
        ' Rows 0 to 2 feed the a, b and g controls, and columns 0 to 2 feed suffixes 1 to 3.
        Dim cm(,) As Double = TalkCmc.Options.Probe.CalibrationMatrix

        ta1.Value = cm(0, 0)
        ta2.Value = cm(0, 1)
        ta3.Value = cm(0, 2)
        tb1.Value = cm(1, 0)
        tb2.Value = cm(1, 1)
        tb3.Value = cm(1, 2)
        tg1.Value = cm(2, 0)
        tg2.Value = cm(2, 1)
        tg3.Value = cm(2, 2)

        tRotX.Value = TalkCmc.Modes.Scan.Na
        tRotY.Value = TalkCmc.Modes.Scan.Nb
        tRotZ.Value = TalkCmc.Modes.Scan.Nc

    End Sub

    Private Sub WriteValues()

        ' Upper bounds of 2 give a 3 by 3 array, matching the indexing in ReadValues.
        Dim cm(2, 2) As Double
        cm(0, 0) = ta1.Value
        cm(0, 1) = ta2.Value
        cm(0, 2) = ta3.Value
        cm(1, 0) = tb1.Value
        cm(1, 1) = tb2.Value
        cm(1, 2) = tb3.Value
        cm(2, 0) = tg1.Value
        cm(2, 1) = tg2.Value
        cm(2, 2) = tg3.Value

        TalkCmc.Options.Probe.CalibrationMatrix = cm

        TalkCmc.Modes.Scan.Na = tRotX.Value
        TalkCmc.Modes.Scan.Nb = tRotY.Value
        TalkCmc.Modes.Scan.Nc = tRotZ.Value

    End Sub

    Private Sub Control_ParentChanged(sender As Object, e As EventArgs) Handles Me.ParentChanged
        ' The controls reload only once the page is attached to a parent.
        If Me.Parent Is Nothing Then Return
        ReadValues()
    End Sub


    Private Sub bHomeProbe_Click(sender As Object, e As EventArgs) Handles bHomeProbe.Click
        TalkCmc.Mode = CmcModes.HomeProbe '18
    End Sub

    Private Sub bLoadCalibrationMatrix_Click(sender As Object, e As EventArgs) Handles bLoadCalibrationMatrix.Click
        ' The edited values are stored before the mode change, and the controls reload from the
        ' options afterwards.
        WriteValues()
        TalkCmc.Mode = CmcModes.CalibrationMatrix '=59
        ReadValues()
    End Sub

    Private Sub tCalibrationMatrix_ValueChanged(sender As Object, e As EventArgs) Handles ta1.ValueChanged, ta2.ValueChanged, ta3.ValueChanged, tb1.ValueChanged, tb2.ValueChanged, tb3.ValueChanged, tg1.ValueChanged, tg2.ValueChanged, tg3.ValueChanged
        ' Any single edit rewrites all nine matrix entries and all three rotation values.
        WriteValues()
    End Sub


    Private Sub tRot_ValueChanged(sender As Object, e As EventArgs) Handles tRotX.ValueChanged, tRotY.ValueChanged, tRotZ.ValueChanged
        WriteValues()
    End Sub


End Class
