' Shared by the small device stand-ins (the real device can't be had here): the folder named by
' the DEVICE_FOLDER environment variable stands for the handheld's file system.
Friend Module DeviceFolder

    Friend Function IsConnected() As Boolean
        Dim root As String = Environment.GetEnvironmentVariable("DEVICE_FOLDER")
        Return Not String.IsNullOrEmpty(root) AndAlso Directory.Exists(root)
    End Function

    ' "\My Documents\x.sdf" becomes "<DEVICE_FOLDER>/My Documents/x.sdf"; Nothing when unset.
    Friend Function MapPath(devicePath As String) As String
        Dim root As String = Environment.GetEnvironmentVariable("DEVICE_FOLDER")
        If String.IsNullOrEmpty(root) Then Return Nothing
        Return Path.Combine(root, devicePath.Trim().Replace("\"c, "/"c).TrimStart("/"c))
    End Function

End Module
