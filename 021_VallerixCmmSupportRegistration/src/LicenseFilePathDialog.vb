''' <summary>
''' Lets the user choose the folder that holds the license file: browsing keeps only the directory
''' of the picked file, OK saves the text box to the LicenseFilePath setting and returns OK, and
''' Cancel returns Cancel without saving. Path presets and reads back the same text box.
''' </summary>
Public Class LicenseFilePathDialog

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ServiceSettings.Default.LicenseFilePath = tbLicFile.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnLicPath_Click(sender As Object, e As System.EventArgs) Handles btnLicPath.Click
        Dim CurFileDlg = New System.Windows.Forms.OpenFileDialog

        With CurFileDlg
            .Title = "Select License File Path"
            .InitialDirectory = ServiceSettings.Default.LicenseFilePath
            .Filter = "License files (*.lic)|*.lic|All files (*.*)|*.*"
            ' Index 2 preselects "All files", so license files without the .lic extension are also
            ' visible.
            .FilterIndex = 2
            .RestoreDirectory = True
        End With
        If CurFileDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim myFile As New System.IO.FileInfo(CurFileDlg.FileName)
            ' Only the folder is kept, because the caller appends the module's own file name plus
            ' ".lic".
            tbLicFile.Text = myFile.Directory.ToString
        End If

    End Sub

    Public Property Path As Object
        Get
            Return tbLicFile.Text
        End Get
        Set(value As Object)
            tbLicFile.Text = value
        End Set
    End Property
End Class
