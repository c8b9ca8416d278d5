Imports System.Configuration

''' <summary>
''' Reads and writes the appSettings of the program's own .config file. Both open the file anew,
''' so a value written is what the next ReadSetting and the next start of the program read.
''' </summary>
Friend NotInheritable Class clsAppconfigSettings

    Private Shared Function OpenConfig() As Configuration
        Dim fileMap As New ExeConfigurationFileMap
        fileMap.ExeConfigFilename = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
        Return ConfigurationManager.OpenMappedExeConfiguration(fileMap, ConfigurationUserLevel.None)
    End Function

    Friend Shared Function ReadSetting(ByVal strKey As String) As String
        Dim kvSetting As KeyValueConfigurationElement = OpenConfig().AppSettings.Settings(strKey)
        Return If(kvSetting Is Nothing, Nothing, kvSetting.Value)
    End Function

    Friend Shared Sub WriteSetting(ByVal strKey As String, ByVal strValue As String)
        Dim config As Configuration = OpenConfig()
        If config.AppSettings.Settings(strKey) Is Nothing Then
            config.AppSettings.Settings.Add(strKey, strValue)
        Else
            config.AppSettings.Settings(strKey).Value = strValue
        End If
        config.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")
    End Sub

End Class
