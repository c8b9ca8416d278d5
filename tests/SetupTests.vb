''' <summary>
''' Drives the setup and export dialogs and checks what they leave on disk: the saved connection
''' string and a Users.csv of active users. Each dialog runs inside RunSta, while a Watch callback
''' acts on the open form, either saving the setup form or capturing and closing an error message so
''' that ShowDialog returns. The connection string is shared with later tests, so it is written back
''' in Finally even when an assert fails.
''' </summary>
Public Class SetupTests
    Inherits UiTest

    <Fact>
    Public Sub SetupSavesSettingForNextStart()
        Dim strOld As String = clsAppconfigSettings.ReadSetting("ConnectionString")
        ' Appending to the old value gives a string that differs from it, so the asserts below can
        ' tell a saved value from an unchanged one.
        Dim strNew As String = strOld & ";Application Name=Setup"
        Try
            RunSta(Sub()
                       Using Watch(Sub(frm)
                                       Dim frmOpen As frmSetup = TryCast(frm, frmSetup)
                                       If frmOpen Is Nothing Then Return
                                       Assert.Equal(strOld, frmOpen.txtConnectionString.Text)
                                       frmOpen.txtConnectionString.Text = strNew
                                       frmOpen.btnSave.PerformClick()
                                   End Sub)
                           Using frmDialog As New frmSetup
                               frmDialog.ShowDialog()
                           End Using
                       End Using
                   End Sub)
            Assert.Equal(strNew, clsAppconfigSettings.ReadSetting("ConnectionString"))
            ' Reading the config file itself, not only ReadSetting, shows that the value reached
            ' disk and so survives a restart.
            Assert.Contains(strNew, File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile))
        Finally
            clsAppconfigSettings.WriteSetting("ConnectionString", strOld)
        End Try
    End Sub

    <Fact>
    Public Sub ExportWritesActiveUsersToCsv()
        ResetCentral()
        Dim guidAdmin As Guid = clsUsers.Insert("admin", "admin", True)
        Dim guidBob As Guid = clsUsers.Insert("bob", "pw", True)
        Dim guidSmith As Guid = clsUsers.Insert("Smith, J", "pa""ss", True)
        ' This inactive user must not appear in the export.
        clsUsers.Insert("old", "x", False)
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strFolder)
        RunSta(Sub()
                   Using frmExport As New frmWait(strFolder, False)
                       frmExport.ShowDialog()
                   End Using
               End Sub)
        Dim astrLines As String() = File.ReadAllLines(Path.Combine(strFolder, "Users.csv"))
        Assert.Equal("UserID, UserName, UserPassword, UserIsActive", astrLines(0))
        ' Substring(37) skips the 36-character GUID and its comma, so rows sort by name; ordinally
        ' the opening quote of "Smith, J" comes before a and b. The name with a comma is quoted,
        ' and the quote in pa"ss is doubled.
        Assert.Equal({guidSmith.ToString() & ",""Smith, J"",""pa""""ss"",True", guidAdmin.ToString() & ",admin,admin,True", guidBob.ToString() & ",bob,pw,True"},
                     astrLines.Skip(1).OrderBy(Function(s) s.Substring(37), StringComparer.Ordinal))

        ' A write that fails, here on a full disk, shows its error.
        Dim strFull As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strFull)
        ' The symlink makes Users.csv point at /dev/full, where every write fails for lack of
        ' space.
        Process.Start("ln", "-s /dev/full " & Path.Combine(strFull, "Users.csv")).WaitForExit()
        Dim strShown As String = Nothing
        RunSta(Sub()
                   Using tmrWatch As Timer = Watch(Sub(frm)
                                   If MessageText(frm) Is Nothing Then Return
                                   strShown = MessageText(frm)
                                   frm.Close()
                               End Sub),
                         frmExport As New frmWait(strFull, False)
                       frmExport.ShowDialog()
                   End Using
               End Sub)
        Assert.NotNull(strShown)
    End Sub

End Class
