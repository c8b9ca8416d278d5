''' <summary>
''' Edits the ConnectionString and MobileConnectionString entries of the program's appSettings. On
''' load it reads both keys into the text boxes through clsAppconfigSettings. Save writes both back
''' and closes, so the next read or restart sees them, while Cancel closes without writing. Export
''' Users asks for a folder, then shows frmWait modally for it and disposes it.
''' </summary>
Public Class frmSetup

    Private Sub frmSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtConnectionString.Text = clsAppconfigSettings.ReadSetting("ConnectionString")
        Me.txtMobileConnectionString.Text = clsAppconfigSettings.ReadSetting("MobileConnectionString")
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        clsAppconfigSettings.WriteSetting("ConnectionString", Me.txtConnectionString.Text)
        clsAppconfigSettings.WriteSetting("MobileConnectionString", Me.txtMobileConnectionString.Text)
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes Users.csv of the active users into the chosen folder through frmWait's export mode.
    ''' </summary>
    Private Sub btnExportUsers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportUsers.Click
        Using fbdFolder As New FolderBrowserDialog
            If fbdFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Using frmExport As New frmWait(fbdFolder.SelectedPath, False)
                    frmExport.ShowDialog()
                End Using
            End If
        End Using
    End Sub

End Class
