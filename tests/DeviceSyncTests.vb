Imports Mono.Data.Sqlite

''' <summary>
''' Each test clears the central database, builds a device folder with MakeDevice, fills it through
''' DeviceExec, runs the Active handler through Sync and then checks both sides with DeviceColumn
''' and Query.
''' </summary>
Public Class DeviceSyncTests
    Inherits UiTest

    ''' <summary>
    ''' Path of Stocktake.sdf under the folder's My Documents; MakeDevice sets it even when no
    ''' database is made, and DeviceExec and DeviceColumn read it.
    ''' </summary>
    Private m_strDatabase As String

    ''' <summary>
    ''' Makes a device folder, names it in DEVICE_FOLDER and keeps its database path; with
    ''' blnDatabase the database is made from the device schema that stubs/ ships.
    ''' </summary>
    Private Sub MakeDevice(ByVal blnDatabase As Boolean)
        ' A GUID-named folder per call, so no test sees another test's device files.
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "device-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(strFolder, "My Documents"))
        Environment.SetEnvironmentVariable("DEVICE_FOLDER", strFolder)
        m_strDatabase = Path.Combine(strFolder, "My Documents", "Stocktake.sdf")
        ' The whole schema script goes through DeviceExec as one command text, and that first
        ' connection creates the database file.
        If blnDatabase Then DeviceExec(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DeviceSchema.sql")))
    End Sub

    Private Sub DeviceExec(ByVal strSql As String, ByVal ParamArray aobjValues As Object())
        ' Each call opens and closes its own connection, so what it writes is in the file before
        ' Sync or the next call reads it; BinaryGUID=False keeps GUIDs as text, the same form as
        ' the GUID strings the tests pass in.
        Using conn As New SqliteConnection("Data Source=" & m_strDatabase & ";BinaryGUID=False")
            conn.Open()
            Using cmd As New SqliteCommand(strSql, conn)
                For i As Integer = 0 To aobjValues.Length - 1
                    ' Values are bound as @p0, @p1 and so on in argument order, matching the names
                    ' used in the tests' SQL.
                    cmd.Parameters.AddWithValue("@p" & i, aobjValues(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Function DeviceColumn(ByVal strSql As String) As String()
        Dim dtData As New DataTable
        Using conn As New SqliteConnection("Data Source=" & m_strDatabase & ";BinaryGUID=False")
            conn.Open()
            Using da As New SqliteDataAdapter(strSql, conn)
                da.Fill(dtData)
            End Using
        End Using
        ' Only the first column is kept, as strings sorted so assertions don't depend on row
        ' order: rows "Device product", "Central product" come back as {"Central product", "Device
        ' product"}.
        Return dtData.Rows.Cast(Of DataRow).Select(Function(dr) dr(0).ToString()).OrderBy(Function(s) s).ToArray
    End Function

    ''' <summary>
    ''' Runs the program's handler of ActiveSync's Active event; True when the review window opened.
    ''' A message box fails the test, unless listMessages is given to take the messages.
    ''' </summary>
    Private Function Sync(Optional ByVal listMessages As List(Of String) = Nothing) As Boolean
        Dim blnReview As Boolean = False
        ' Without a caller's list, messages land in a private list that is asserted empty below,
        ' so a stray message box fails the test and shows its text.
        Dim listOther As List(Of String) = If(listMessages, New List(Of String))
        Try
            RunSta(Sub()
                       ' The timer also sees forms opened inside the handler's modal loops;
                       ' closing the review window or a message box lets the handler carry on.
                       Using Watch(Sub(frm)
                                       If TypeOf frm Is frmStocktakeView Then
                                           blnReview = True
                                           frm.Close()
                                       ElseIf MessageText(frm) IsNot Nothing Then
                                           listOther.Add(MessageText(frm))
                                           frm.Close()
                                       End If
                                   End Sub)
                           CallPrivate(GetType(mdlDownload), "m_activesync_Active")
                       End Using
                   End Sub)
        Finally
            ' DEVICE_FOLDER is cleared even when the handler throws, so a later sync has to name
            ' the folder again.
            Environment.SetEnvironmentVariable("DEVICE_FOLDER", Nothing)
        End Try
        If listMessages Is Nothing Then Assert.Equal("", String.Join(vbLf, listOther))
        Return blnReview
    End Function

    <Fact>
    Public Sub SyncSwapsUsersProductsAndStocktakes()
        ' Central starts with two users, of which only admin, inserted with True, is expected on
        ' the device, and one product; the device holds its own user, its own product and one
        ' stocktake with a detail line.
        ResetCentral()
        clsUsers.Insert("admin", "admin", True)
        clsUsers.Insert("old", "x", False)
        clsProducts.Insert(Guid.NewGuid, "111", "Central product", 2.5D)
        MakeDevice(True)
        Dim guidProduct As Guid = Guid.NewGuid, guidStocktake As Guid = Guid.NewGuid
        DeviceExec("INSERT INTO Users VALUES (@p0, 'handheld', 'x', 1)", Guid.NewGuid.ToString())
        DeviceExec("INSERT INTO Products VALUES (@p0, '222', 'Device product', 4.25)", guidProduct.ToString())
        DeviceExec("INSERT INTO Stocktake VALUES (@p0, '2026-12-15 10:00:00', 1, 8.5)", guidStocktake.ToString())
        DeviceExec("INSERT INTO StocktakeDetail VALUES (@p0, @p1, '2026-12-15 10:00:00', @p2, 1.25, 2, 8.5)", Guid.NewGuid.ToString(), guidStocktake.ToString(), guidProduct.ToString())
        ' Gives the lower bound a second of slack for the upload date checked below.
        Dim dtBefore As Date = Now.AddSeconds(-1)
        ' Kept to rebuild DEVICE_FOLDER later: two GetDirectoryName calls turn <folder>\My
        ' Documents\Stocktake.sdf back into <folder>.
        Dim strDatabase As String = m_strDatabase

        Assert.True(Sync())

        Assert.Equal({"admin"}, DeviceColumn("SELECT UserName FROM Users"))
        Assert.Equal({"Central product", "Device product"}, DeviceColumn("SELECT ProductDescription FROM Products"))
        Assert.Equal(4.25D, CDec(Query("SELECT [ProductCost] FROM [Products] WHERE [ProductID] = @ID", New SqlParameter("@ID", guidProduct)).Rows(0)(0)))
        ' The device's stocktake tables end up empty, while the rows now live centrally,
        ' unexported and with an upload date stamped during the sync.
        Assert.Empty(DeviceColumn("SELECT StocktakeID FROM Stocktake"))
        Assert.Empty(DeviceColumn("SELECT StocktakeID FROM StocktakeDetail"))
        Dim drStocktake As DataRow = Query("SELECT * FROM [Stocktake]").Rows.Cast(Of DataRow).Single
        Assert.Equal(guidStocktake, CType(drStocktake("StocktakeID"), Guid))
        Assert.Equal(New Date(2026, 12, 15, 10, 0, 0), CDate(drStocktake("StocktakeDate")))
        Assert.Equal(8.5D, CDec(drStocktake("StocktakeTotalCost")))
        Assert.False(drStocktake("StocktakeIsExported"))
        Dim drDetail As DataRow = Query("SELECT * FROM [StocktakeDetail]").Rows.Cast(Of DataRow).Single
        Assert.Equal(guidProduct, CType(drDetail("ProductID"), Guid))
        Assert.Equal(1.25D, CDec(drDetail("StocktakeDetailWeight")))
        Assert.InRange(CDate(drDetail("StocktakeDetailUploadDate")), dtBefore, Now)

        ' A second sync brings nothing new: no user twice on the device and no review. It runs
        ' under a culture whose decimal separator is a comma, and the costs still reach the device.
        Environment.SetEnvironmentVariable("DEVICE_FOLDER", Path.GetDirectoryName(Path.GetDirectoryName(strDatabase)))
        ' Culture belongs to a thread, so it is swapped and restored on the shared STA thread
        ' where the handler runs; restoring it keeps later tests on that thread out of de-DE.
        Dim ciOld As Globalization.CultureInfo = Nothing
        RunSta(Sub()
                   ciOld = Threading.Thread.CurrentThread.CurrentCulture
                   Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
               End Sub)
        Try
            Assert.False(Sync())
        Finally
            RunSta(Sub() Threading.Thread.CurrentThread.CurrentCulture = ciOld)
        End Try
        Assert.Equal({"admin"}, DeviceColumn("SELECT UserName FROM Users"))
        ' Had the costs been written as de-DE text, CAST AS TEXT would return "2,5" and "4,25"
        ' instead of these.
        Assert.Equal({"2.5", "4.25"}, DeviceColumn("SELECT CAST(ProductCost AS TEXT) FROM Products"))
    End Sub

    <Fact>
    Public Sub UnreachableCentralDatabaseKeepsStocktakesOnDevice()
        ResetCentral()
        MakeDevice(True)
        DeviceExec("INSERT INTO Stocktake VALUES (@p0, '2026-12-15 10:00:00', 1, 8.5)", Guid.NewGuid.ToString())
        Dim listMessages As New List(Of String)
        ' Sync runs inside WithoutCentral so the connection string comes back even if Sync throws,
        ' and the list takes the expected error box instead of failing the test.
        WithoutCentral(Sub() Sync(listMessages))

        Assert.Contains(listMessages, Function(s) s.StartsWith("loadRemoteDbInToDataset - SQL insert()"))
        Assert.Single(DeviceColumn("SELECT StocktakeID FROM Stocktake"))
    End Sub

    <Fact>
    Public Sub DeviceWithoutDatabaseChangesNothing()
        ResetCentral()
        clsUsers.Insert("admin", "admin", True)
        MakeDevice(False)

        Assert.False(Sync())

        ' The handler must not create the device database, and central keeps its one user and gets
        ' no products.
        Assert.False(File.Exists(m_strDatabase))
        Assert.Equal(1, Query("SELECT * FROM [Users]").Rows.Count)
        Assert.Equal(0, Query("SELECT * FROM [Products]").Rows.Count)
    End Sub

End Class
