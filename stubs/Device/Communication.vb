' A small stand-in for OpenNETCF.Desktop.Communication (RAPI and ActiveSync), used because that
' library and a Windows Mobile device can't be had here. The device is the DEVICE_FOLDER folder.
Namespace OpenNETCF.Desktop.Communication

    Public Class RAPI
        Public ReadOnly Property ActiveSync As New ActiveSync()

        Public Sub Connect()
        End Sub

        Public Sub Disconnect()
        End Sub

        Public Function DeviceFileExists(devicePath As String) As Boolean
            Dim file As String = DeviceFolder.MapPath(devicePath)
            Return file IsNot Nothing AndAlso IO.File.Exists(file)
        End Function
    End Class

    ' Polls for the device folder once a second on the UI thread that made it.
    Public Class ActiveSync
        Public Event Active()
        Public Event Disconnect()

        Private WithEvents m_timer As New System.Windows.Forms.Timer With {.Interval = 1000}
        Private m_connected As Boolean

        Friend Sub New()
            m_timer.Start()
        End Sub

        Private Sub m_timer_Tick(sender As Object, e As EventArgs) Handles m_timer.Tick
            If DeviceFolder.IsConnected() = m_connected Then Return
            m_connected = Not m_connected
            m_timer.Stop()
            Try
                If m_connected Then
                    RaiseEvent Active()
                Else
                    RaiseEvent Disconnect()
                End If
            Finally
                m_timer.Start()
            End Try
        End Sub
    End Class

End Namespace
