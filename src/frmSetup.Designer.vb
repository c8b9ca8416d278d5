<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblConnectionString = New System.Windows.Forms.Label
        Me.txtConnectionString = New System.Windows.Forms.TextBox
        Me.lblMobileConnectionString = New System.Windows.Forms.Label
        Me.txtMobileConnectionString = New System.Windows.Forms.TextBox
        Me.btnExportUsers = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblConnectionString
        '
        Me.lblConnectionString.AutoSize = True
        Me.lblConnectionString.Location = New System.Drawing.Point(12, 15)
        Me.lblConnectionString.Name = "lblConnectionString"
        Me.lblConnectionString.Text = "Database connection string :"
        '
        'txtConnectionString
        '
        Me.txtConnectionString.Location = New System.Drawing.Point(12, 34)
        Me.txtConnectionString.Name = "txtConnectionString"
        Me.txtConnectionString.Size = New System.Drawing.Size(460, 20)
        Me.txtConnectionString.TabIndex = 0
        '
        'lblMobileConnectionString
        '
        Me.lblMobileConnectionString.AutoSize = True
        Me.lblMobileConnectionString.Location = New System.Drawing.Point(12, 67)
        Me.lblMobileConnectionString.Name = "lblMobileConnectionString"
        Me.lblMobileConnectionString.Text = "Mobile database connection string :"
        '
        'txtMobileConnectionString
        '
        Me.txtMobileConnectionString.Location = New System.Drawing.Point(12, 86)
        Me.txtMobileConnectionString.Name = "txtMobileConnectionString"
        Me.txtMobileConnectionString.Size = New System.Drawing.Size(460, 20)
        Me.txtMobileConnectionString.TabIndex = 1
        '
        'btnExportUsers
        '
        Me.btnExportUsers.Location = New System.Drawing.Point(12, 122)
        Me.btnExportUsers.Name = "btnExportUsers"
        Me.btnExportUsers.Size = New System.Drawing.Size(130, 31)
        Me.btnExportUsers.TabIndex = 2
        Me.btnExportUsers.Text = "Export Users..."
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(256, 122)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(105, 31)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "&Save"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(367, 122)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(105, 31)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "&Cancel"
        '
        'frmSetup
        '
        Me.AcceptButton = Me.btnSave
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(484, 165)
        Me.Controls.Add(Me.lblConnectionString)
        Me.Controls.Add(Me.txtConnectionString)
        Me.Controls.Add(Me.lblMobileConnectionString)
        Me.Controls.Add(Me.txtMobileConnectionString)
        Me.Controls.Add(Me.btnExportUsers)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblConnectionString As System.Windows.Forms.Label
    Friend WithEvents txtConnectionString As System.Windows.Forms.TextBox
    Friend WithEvents lblMobileConnectionString As System.Windows.Forms.Label
    Friend WithEvents txtMobileConnectionString As System.Windows.Forms.TextBox
    Friend WithEvents btnExportUsers As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
