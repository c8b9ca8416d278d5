''' <summary>
''' Shows a wait window in one of two modes chosen by the constructor flag: message mode puts the
''' given text in a label, while export mode shows a progress bar and starts a timer whose first
''' tick writes Users.csv into the given folder and then closes the form.
''' </summary>
Public Class frmWait
    ''' <summary>
    ''' Holds either the message text or the export folder, depending on blnMessage.
    ''' </summary>
    Dim strPath As String
    WithEvents tmr As New Timer
    Dim blnMessage As Boolean
    Public Sub New(ByVal strFilePath As String, ByVal blnMsg As Boolean)
        MyBase.New()
        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        strPath = strFilePath
        blnMessage = blnMsg
    End Sub
    Private Sub frmWait_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If blnMessage = True Then
            lblAction.Visible = False
            ProgressBar1.Visible = False
            lblMessage.Text = strPath
        Else
            lblAction.Visible = True
            ProgressBar1.Visible = True
            ' The half-second delay lets the form paint before the blocking export starts.
            tmr.Interval = 500
            tmr.Enabled = True
            tmr.Start()
        End If
        Application.DoEvents()
    End Sub
    Private Sub CreateCSV()
        Try
            lblAction.Text = "Creating Users file..."
            Application.DoEvents()
            clsApplicationFunctions.CreateCSV(strPath, clsApplicationFunctions.ExportType.Users) 'sending file path to create csv file

        Catch exp As Exception
            MessageBox.Show(exp.Message)
        End Try
        Me.Close()
    End Sub
    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmr.Tick
        ' Stopping the timer first makes the export run only once.
        tmr.Stop()
        tmr.Enabled = False
        CreateCSV()
    End Sub
End Class
