' Runs a tray application that, whenever ActiveSync reports a connected mobile device, pushes
' active users and the product list from the central SQL Server database to the device's SQL CE
' database, then pulls stocktake records back. Main allows only one instance, builds the tray icon
' and menu, seeds a default user and then runs a message loop with no form. The m_activesync
' Active handler drives each sync: it connects RAPI, shows a wait form, calls Load_RecordsToMobile
' and then Load_RecordsToDatabase, disconnects, and offers the stocktake view. Both load methods
' share the module-level device connection, adapter and database fields, and each call opens and
' disposes that connection itself. Settings are read once when the module initialises, so the
' setup menu restarts the application to apply changes and leaves a one-shot startup message for
' the next run.
Imports System.XML
Imports OpenNETCF.Desktop.Communication
Imports Primeworks.DesktopSqlCe
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail
Imports System.Configuration
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Threading


Module mdlDownload
    ''' <summary>
    ''' Column kinds that SQLAddFieldToTable maps to SQL Server column types when it adds a missing
    ''' column.
    ''' </summary>
    Private Enum DataType
        _Bit
        _String
        _DateTime
        _Currency
        _Integer
        _Guid
        _Numeric
    End Enum
    ''' <summary>
    ''' Read once when the module initialises, so a changed setting takes effect only after a
    ''' restart; this is why setupMenu_Click calls Application.Restart.
    ''' </summary>
    Public gstrConnectionString As String = clsAppconfigSettings.ReadSetting("ConnectionString")
    Public gWorkSheetName As String = clsAppconfigSettings.ReadSetting("WorkSheetName")

    ''' <summary>
    ''' RAPI link to the device; its ActiveSync object is wired to m_activesync in Main, which is
    ''' what makes the Active event fire.
    ''' </summary>
    Private WithEvents m_rapi As New RAPI
    Private WithEvents m_activesync As ActiveSync
    Private WithEvents NotifyIcon As New NotifyIcon

    Private WithEvents openMenu As ToolStripItem
    Private WithEvents setupMenu As ToolStripItem
    Private WithEvents exitMenu As ToolStripItem

    Public strRemotePath As String = "\My Documents\"
    ''' <summary>
    ''' Device connection shared by ClearTable, Load_RecordsToMobile and Load_RecordsToDatabase;
    ''' each of them creates a new one and closes and disposes it in its own Finally block, so it is
    ''' never held open between calls.
    ''' </summary>
    Private slqCEconnection As SqlCeConnection
    Private slqCEconnectionString As String = clsAppconfigSettings.ReadSetting("MobileConnectionString")
    Private adapter As SqlCeDataAdapter
    Private db As SqlCeDatabase
    ''' <summary>
    ''' Timestamp taken once per pull, so every detail row from one sync gets the same upload date.
    ''' </summary>
    Private m_dtDownload As Date

    ''' <summary>
    ''' One-shot timer started by the Active handler; its Tick only disables it again.
    ''' </summary>
    Private WithEvents m_tmr As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Wait form shown while a sync runs; the Active handler creates it and disposes it.
    ''' </summary>
    Private m_frm As Form

    Private Sub openMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles openMenu.Click
        ' False means the stocktake view opens unconditionally, unlike the check after a sync.
        OpenForm(False)
    End Sub

    Private Sub setupMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles setupMenu.Click

        Dim frmSetup As New frmSetup

        ' Modal, so the restart below happens only after the setup dialog has closed.
        frmSetup.ShowDialog()


        frmSetup.Dispose()

        ' Main shows this text in the balloon on the next start and then blanks it, so the message
        ' appears once.
        clsAppconfigSettings.WriteSetting("StartUpMessage", "Saving Settings... Program Restarted")

        ' Restarting is what re-reads the connection strings, because the module fields read them
        ' only at start-up.
        Application.Restart()
    End Sub

    Private Sub exitMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles exitMenu.Click
        ' Ends the message loop started by Application.Run in Main, after which Main's Finally
        ' hides the tray icon.
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Reports whether a connection can be opened with the given string. The Finally block still
    ''' closes the connection when the Catch returns False.
    ''' </summary>
    Private Function ConnectToDatabase(ByVal strConnectionString As String) As Boolean
        Dim oConnection As SqlConnection = Nothing
        Try
            oConnection = New SqlConnection(strConnectionString)
            oConnection.Open()
        Catch ex As Exception
            Return False
        Finally
            If oConnection IsNot Nothing Then oConnection.Close()
        End Try
        Return True
    End Function

    Private Sub SQLCreateTable(ByVal strTableName As String)

        Dim strSql As String

        Try
            ' Mid with start 1 returns the whole name, so the key column is the table name plus
            ' "ID"; for "Products" that is "ProductsID". Its default NewSequentialID() fills the
            ' key on insert.
            strSql = "CREATE TABLE " & strTableName & " ( " & Mid(strTableName, 1) & "ID uniqueidentifier NOT NULL PRIMARY KEY DEFAULT NewSequentialID() )"
            SQLHelper.ExecuteNonQuery(gstrConnectionString, CommandType.Text, strSql)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Probes for the column by selecting it; only when that query throws does it run ALTER TABLE
    ''' to add the column with a type chosen from dtType. Failures of the ALTER itself reach the
    ''' outer Catch, which shows a message.
    ''' </summary>
    Private Function SQLAddFieldToTable(ByVal strTableName As String, ByVal strFieldName As String, ByVal dtType As DataType, Optional ByVal intSize As Integer = 18, Optional ByVal intDecimal As Integer = 2) As Boolean
        SQLAddFieldToTable = False
        Try
            'Check if the Primary table exists and is up to date. 
            Dim dsData As DataSet
            Dim strSql As String

            Try
                strSql = "SELECT " & strFieldName & " from " & strTableName
                dsData = SQLHelper.ExecuteDataSet(gstrConnectionString, CommandType.Text, strSql, Nothing)
            Catch ex As Exception

                'Database is not up to date. Create new Database
                Select Case dtType
                    Case DataType._Bit
                        strSql = "ALTER TABLE " & strTableName & " ADD " & strFieldName & " bit"
                    Case DataType._Currency
                        ' Currency always becomes numeric(18, 4); intSize and intDecimal are used
                        ' only by _Numeric.
                        strSql = "ALTER TABLE " & strTableName & " ADD " & strFieldName & " numeric(18, 4)"
                    Case DataType._DateTime
                        strSql = "ALTER TABLE " & strTableName & " ADD " & strFieldName & " datetime"
                    Case DataType._Integer
                        strSql = "ALTER TABLE " & strTableName & " ADD " & strFieldName & " int"
                    Case DataType._String
                        strSql = "ALTER TABLE " & strTableName & " ADD " & strFieldName & " varchar(50)"
                    Case DataType._Guid
                        strSql = "ALTER TABLE " & strTableName & " ADD " & strFieldName & " uniqueidentifier"
                    Case DataType._Numeric
                        ' With the defaults this gives numeric(18, 2); intSize 10 and intDecimal 3
                        ' give numeric(10, 3).
                        strSql = "ALTER TABLE " & strTableName & " ADD " & strFieldName & " numeric(" & intSize & ", " & intDecimal & ")"
                End Select

                'Update database
                SQLHelper.ExecuteNonQuery(gstrConnectionString, CommandType.Text, strSql)

            End Try

        Catch ex As Exception
            SQLAddFieldToTable = False
            MessageBox.Show("mdlGeneralMethods - " & ex.Message, "SQLAddFieldToTable")

        End Try

    End Function


    <STAThread()>
    Public Sub Main()

        Try

            ' Another process with the same name but a different Id means an instance is already
            ' running, so this one leaves before creating any UI or hooking ActiveSync.
            For Each prgProcess As Process In Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName)
                If prgProcess.ProcessName = Process.GetCurrentProcess().ProcessName And prgProcess.Id <> Process.GetCurrentProcess().Id Then
                    Exit Sub
                End If
            Next

            ' Hooking the ActiveSync object here is what lets m_activesync_Active run each time a
            ' device connects.
            m_activesync = m_rapi.ActiveSync

            Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            ' The icon is loaded from a resource embedded in this assembly under that manifest
            ' name; if the name does not match, the stream is Nothing and building the Icon throws
            ' into the Catch below.
            Dim stmIcon As System.IO.Stream = asm.GetManifestResourceStream("Download_Utility.ic1.ico")
            NotifyIcon.Icon = New System.Drawing.Icon(stmIcon)
            NotifyIcon.Text = "Download Utitility - Waiting for Connection"
            NotifyIcon.Visible = True

            Dim menu As New ContextMenuStrip

            openMenu = menu.Items.Add("&Data")
            setupMenu = menu.Items.Add("&Setup")
            exitMenu = menu.Items.Add("&Exit")

            NotifyIcon.BalloonTipTitle = "Download Utility"
            Dim strStartUpMessage As String = clsAppconfigSettings.ReadSetting("StartUpMessage")
            ' An empty setting means a normal start. Otherwise the text left by setupMenu_Click is
            ' shown and then cleared, so only the first start after a restart shows it.
            If String.IsNullOrEmpty(strStartUpMessage) Then
                NotifyIcon.BalloonTipText = "Please connect mobile device via USB to download database"
            Else
                NotifyIcon.BalloonTipText = strStartUpMessage
                clsAppconfigSettings.WriteSetting("StartUpMessage", "")
            End If

            NotifyIcon.BalloonTipIcon = ToolTipIcon.Info
            NotifyIcon.ContextMenuStrip = menu
            NotifyIcon.Visible = True
            NotifyIcon.ShowBalloonTip(10)

            ' The admin user must exist before any device connects, because Load_RecordsToMobile
            ' copies active users to the device.
            LoadDefaults()

            ' Runs a message loop with no main form; the tray icon and ActiveSync events keep the
            ' program alive until Application.Exit is called.
            Application.Run()

        Catch ex As Exception
            ' When the Debug setting equals 1, the error is shown on screen; with any other value
            ' it is emailed through the Exception overload of Email.
            If ConfigurationManager.AppSettings("Debug") = 1 Then
                MsgBox(String.Format("Exception " & vbNewLine & "{0}" & vbNewLine & "Inner Execption " & vbNewLine & "{1}" & " - " & Date.Now, ex.Message, ex.ToString()), MsgBoxStyle.Exclamation, "Error")
            Else
                Email(ex)
            End If

        Finally
            ' Hides the icon on every exit path, so it does not stay in the notification area
            ' after the process ends.
            NotifyIcon.Visible = False
        End Try
    End Sub

    Public Sub LoadDefaults()
        Try
            ' Creates the admin user only when CheckUser returns Nothing, so repeated starts add
            ' no duplicate.
            If clsUsers.CheckUser("admin") = Nothing Then
                clsUsers.Insert("admin", "admin", True)
            End If

        Catch ex As Exception
            MessageBox.Show("LoadDefaults " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Keeps only the characters IsNumeric accepts one at a time, building the result in order;
    ''' "A12 34" becomes "1234". If anything throws, for example when strBarcode is Nothing, the
    ''' input is returned unchanged.
    ''' </summary>
    Private Function CleanBarcode(ByVal strBarcode As String) As String
        CleanBarcode = ""
        Try

            For z As Integer = 1 To strBarcode.Length
                If IsNumeric(Mid(strBarcode, z, 1)) Then
                    CleanBarcode &= Mid(strBarcode, z, 1)
                End If
            Next
        Catch ex As Exception
            CleanBarcode = strBarcode
        End Try

    End Function

    Private Sub WriteToDispatchTable(ByVal ds As DataSet)

    End Sub

    Private Sub WriteToLabelsTable(ByVal ds As DataSet)

    End Sub

    ''' <summary>
    ''' With blnCheck True (after a sync) the view opens only when clsStocktake.CheckIsViewed is
    ''' True; with False (from the menu) it always opens. When the view returns Abort, the whole
    ''' application exits. Exceptions are ignored.
    ''' </summary>
    Private Sub OpenForm(ByVal blnCheck As Boolean)

        Try
            Dim frmStocktakeView As frmStocktakeView

            If blnCheck Then
                If clsStocktake.CheckIsViewed Then
                    frmStocktakeView = New frmStocktakeView
                    If frmStocktakeView.ShowDialog() = DialogResult.Abort Then
                        Application.Exit()
                    End If
                End If
            Else
                frmStocktakeView = New frmStocktakeView
                If frmStocktakeView.ShowDialog() = DialogResult.Abort Then
                    Application.Exit()
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub m_activesync_Active() Handles m_activesync.Active

        Try

            ' RAPI must be connected before the two load methods run, because checkDatabaseExists
            ' asks the device whether its database file exists.
            m_rapi.Connect()

            m_frm = New frmWait("Uploading Files to mobile device please wait...", True)
            m_frm.TopMost = True
            m_frm.Show()

            ' Pumps pending messages so the wait form paints before the long synchronous work
            ' below blocks the UI thread.
            For i As Integer = 0 To 20
                Application.DoEvents()
            Next

            ' Tick fires about 100 ms later and only switches the timer off again.
            m_tmr.Interval = 100
            m_tmr.Enabled = True

            Application.DoEvents()


            Application.DoEvents()

            ' Load all records to mobile device
            Load_RecordsToMobile()

            'Update database
            Load_RecordsToDatabase()

            m_rapi.Disconnect()


            Application.DoEvents()

            ' The wait form is removed before the stocktake view opens, so the dialog is not
            ' covered by the topmost form.
            m_frm.Close()
            m_frm.Dispose()

            'Form after download

            Application.DoEvents()

            OpenForm(True)

        Catch ex As Exception
            MessageBox.Show("m_activesync_Active - " & ex.Message)
        End Try


    End Sub

    Private Sub m_activesync_Disconnect() Handles m_activesync.Disconnect

    End Sub


    ''' <summary>
    ''' Takes the device file path as the text after the first "=" of MobileConnectionString; "Data
    ''' Source=\My Documents\a.sdf" gives "\My Documents\a.sdf". The setting must hold a single
    ''' key=value pair: a string with no "=" throws, and further pairs would end up inside the path.
    ''' </summary>
    Private Function checkDatabaseExists() As Boolean
        checkDatabaseExists = False

        Dim strSplit() As String
        Dim strPath As String

        'Parse and download latest database file
        strSplit = Split(System.Configuration.ConfigurationManager.AppSettings("MobileConnectionString"), "=")
        ' Index 1 is the text between the first and second "=".
        strPath = strSplit(1)
        'Download file from mobile device if it exists
        If m_rapi.DeviceFileExists(strPath) Then

            checkDatabaseExists = True
        End If

    End Function

    ''' <summary>
    ''' Deletes every row of the device's SDSData table, opening and disposing the shared connection
    ''' itself.
    ''' </summary>
    Private Sub ClearTable()

        Dim sqlCmd As SqlCeCommand = Nothing

        Try
            Dim license As New Primeworks.DesktopSqlCe.License("Example Licensee", "YOUR_LICENSE_KEY")
            slqCEconnection = New SqlCeConnection(slqCEconnectionString)    'Open connection
            slqCEconnection.License = license
            slqCEconnection.Open()

            sqlCmd = New SqlCeCommand
            sqlCmd.CommandText = "DELETE FROM SDSData"
            sqlCmd.Connection = slqCEconnection
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox("ClearTable() : " & ex.Message)
        Finally
            slqCEconnection.Close()
            slqCEconnection.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the device Users table with the active central users, merges device-only products
    ''' into the central Products table, and then replaces the device Products table with the full
    ''' central list. Returns False when the device file is missing or any step throws. The Finally
    ''' block closes the connection even on those early returns.
    ''' </summary>
    Private Function Load_RecordsToMobile() As Boolean
        Load_RecordsToMobile = True

        Try

            Dim license As New Primeworks.DesktopSqlCe.License("Example Licensee", "YOUR_LICENSE_KEY")
            slqCEconnection = New SqlCeConnection(slqCEconnectionString)    'Open connection
            slqCEconnection.License = license

            ' Returns before Open, so no connection is made when the device file is absent.
            If Not checkDatabaseExists() Then Return False

            slqCEconnection.Open()

            db = slqCEconnection.SqlCeDatabase

            ' Loads the device database's schema before any command runs against it.
            db.LoadSchema()

            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor


            'Download Users Table
            Dim i As Integer
            Dim strSql As String
            Dim sqlCmd As SqlCeCommand

            Dim dsUsers As DataSet
            Dim param() As SqlParameter
            ReDim param(0)
            param(0) = New SqlParameter("@UserIsActive", True)
            dsUsers = clsUsers.GetDataSet(param)
            ' The delete runs only on the first pass, so when there are no active users the device
            ' table keeps its old rows.
            For i = 0 To dsUsers.Tables(0).Rows.Count - 1

                'Clear data in mobile database
                If i = 0 Then
                    strSql = "DELETE FROM Users"
                    sqlCmd = New SqlCeCommand(strSql, slqCEconnection)
                    sqlCmd.CommandType = CommandType.Text
                    sqlCmd.ExecuteNonQuery()
                    ' Each statement is followed by a 100 ms pause, so 50 users add about 5
                    ' seconds to a sync.
                    Thread.Sleep(100)

                End If

                Dim uId As Guid = If(dsUsers.Tables(0).Rows(i)("UserID") Is Nothing, Guid.Empty, dsUsers.Tables(0).Rows(i)("UserID"))
                Dim uName As String = dsUsers.Tables(0).Rows(i)("UserName")
                Dim uPassword As String = dsUsers.Tables(0).Rows(i)("UserPassword")

                ' Values are built into the SQL text; single quotes are doubled so that "it's" is
                ' sent as 'it''s'.
                strSql = "INSERT INTO Users (UserID, UserName, UserPassword, UserIsActive) VALUES ('" & uId.ToString() & "', '" & Replace(uName, "'", "''") & "', '" & Replace(uPassword, "'", "''") & "', 1)"

                sqlCmd = New SqlCeCommand(strSql, slqCEconnection)
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.ExecuteNonQuery()
                Thread.Sleep(100)


            Next

            ' Device products are read before the device table is deleted below, so products
            ' created on the device reach the central table instead of being lost.
            Dim dsMobileProducts As New DataSet

            'Download Products Table
            strSql = "SELECT * FROM Products"


            adapter = New SqlCeDataAdapter(strSql, slqCEconnection)

            adapter.Fill(dsMobileProducts, "Products")

            With dsMobileProducts

                ' One central connection is reused for every clsProducts.Check call; a product is
                ' inserted only when its ID is not found there.
                Using dbConnection As New SqlConnection(gstrConnectionString)
                    dbConnection.Open()
                    Dim pId As Guid
                    Dim pBarcode As String
                    Dim pDescription As String
                    Dim pCost As Decimal
                    For i = 0 To .Tables(0).Rows.Count - 1
                        pId = If(.Tables(0).Rows(i)("ProductID") Is Nothing, Guid.Empty, .Tables(0).Rows(i)("ProductID"))
                        pBarcode = .Tables(0).Rows(i)("ProductBarcode")
                        pDescription = .Tables(0).Rows(i)("ProductDescription")
                        pCost = .Tables(0).Rows(i)("ProductCost")



                        'Insert product into database
                        If Not clsProducts.Check(dbConnection, pId) Then
                            clsProducts.Insert(pId, pBarcode, pDescription, pCost)
                        End If


                    Next
                    dbConnection.Close()
                End Using


            End With

            ' Reread after the merge, so the list sent to the device includes the products just
            ' copied up.
            Dim dsProducts As DataSet = clsProducts.GetDataSet()

            For i = 0 To dsProducts.Tables(0).Rows.Count - 1

                'Clear data in mobile database
                If i = 0 Then
                    strSql = "DELETE FROM Products"
                    sqlCmd = New SqlCeCommand(strSql, slqCEconnection)
                    sqlCmd.CommandType = CommandType.Text
                    sqlCmd.ExecuteNonQuery()
                    Thread.Sleep(100)

                End If

                Dim pId As Guid = If(dsProducts.Tables(0).Rows(i)("ProductID") Is Nothing, Guid.Empty, dsProducts.Tables(0).Rows(i)("ProductID"))
                Dim pBarcode As String = dsProducts.Tables(0).Rows(i)("ProductBarcode")
                Dim pDescription As String = dsProducts.Tables(0).Rows(i)("ProductDescription")
                Dim pCost As Decimal = dsProducts.Tables(0).Rows(i)("ProductCost")

                ' Cost is formatted with the invariant culture so the decimal separator is always
                ' a point; 12.5 goes out as 12.5, never 12,5.
                strSql = "INSERT INTO Products (ProductID, ProductBarcode, ProductDescription, ProductCost) VALUES ('" & pId.ToString() & "', '" & Replace(pBarcode, "'", "''") & "', '" & Replace(pDescription, "'", "''") & "', " & pCost.ToString(Globalization.CultureInfo.InvariantCulture) & ")"

                sqlCmd = New SqlCeCommand(strSql, slqCEconnection)
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.ExecuteNonQuery()
                Thread.Sleep(100)

            Next

        Catch ex As PipeException
            MsgBox("Primeworks - " & ex.Message)
            Return False
        Catch ex As Exception
            MsgBox("loadRemoteDbInToDataset() : " & ex.ToString)
            Return False
        Finally
            slqCEconnection.Close()
            slqCEconnection.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Copies the device's Stocktake and StocktakeDetail rows into memory, inserts the copies
    ''' centrally, then clears both device tables. A failed central insert returns False before the
    ''' clearing, so the rows stay on the device for the next connection.
    ''' </summary>
    Private Function Load_RecordsToDatabase() As Boolean
        Load_RecordsToDatabase = True

        Dim dsStockTake As DataSet = Nothing
        Dim dsStockTakeDetail As DataSet = Nothing

        Try

            Dim license As New Primeworks.DesktopSqlCe.License("Example Licensee", "YOUR_LICENSE_KEY")
            slqCEconnection = New SqlCeConnection(slqCEconnectionString)    'Open connection
            slqCEconnection.License = license

            ' A missing device file returns False before the connection opens; the Finally block
            ' still disposes it.
            If Not checkDatabaseExists() Then Return False

            slqCEconnection.Open()

            ' Stored in the shared field but not used again in this method.
            db = slqCEconnection.SqlCeDatabase

            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor


            'Get the Stock Take table for sending data to SQL database
            dsStockTake = New DataSet
            Dim strSql As String
            strSql = "SELECT * FROM Stocktake"
            adapter = New SqlCeDataAdapter(strSql, slqCEconnection)
            adapter.Fill(dsStockTake, "Stocktake")
            Thread.Sleep(100)


            dsStockTakeDetail = New DataSet
            strSql = "SELECT * FROM StocktakeDetail"
            adapter = New SqlCeDataAdapter(strSql, slqCEconnection)
            adapter.Fill(dsStockTakeDetail, "StocktakeDetail")
            Thread.Sleep(100)

            Try
                'Add all records to SQL database
                If Load_RecordsToDatabase = True Then

                    ' Taken once before the loops, so every detail row of this pull carries the
                    ' same upload date.
                    m_dtDownload = Now()

                    Using dbConnection As New SqlConnection(gstrConnectionString)
                        dbConnection.Open()
                        Dim i As Integer

                        Dim sId As Guid
                        Dim sDate As Date
                        Dim sNoOfItems As Integer
                        Dim sTotalCost As Decimal
                        ' Header rows are inserted before detail rows, so each detail's
                        ' StocktakeID refers to a header already sent in this pass. Both loops
                        ' share one central connection.
                        For i = 0 To dsStockTake.Tables(0).Rows.Count - 1
                            sId = If(dsStockTake.Tables(0).Rows(i)("StocktakeID") Is Nothing, Guid.Empty, dsStockTake.Tables(0).Rows(i)("StocktakeID"))
                            sDate = dsStockTake.Tables(0).Rows(i)("StocktakeDate")
                            sNoOfItems = dsStockTake.Tables(0).Rows(i)("StocktakeNoOfItems")
                            sTotalCost = dsStockTake.Tables(0).Rows(i)("StocktakeTotalCost")

                            'Insert stocktake into database
                            clsStocktake.Insert(dbConnection, _
                                                sId, _
                                                sDate, _
                                               sNoOfItems, _
                                               sTotalCost, _
                                               False, _
                                               False)


                        Next

                        Dim stId As Guid
                        Dim dId As Guid
                        Dim pId As Guid
                        Dim dDate As Date
                        Dim dWeight As Decimal
                        Dim dQty As Integer
                        Dim dCost As Decimal
                        Dim dUploadDate As Date
                        For i = 0 To dsStockTakeDetail.Tables(0).Rows.Count - 1
                            stId = If(dsStockTakeDetail.Tables(0).Rows(i)("StocktakeDetailID") Is Nothing, Guid.Empty, dsStockTakeDetail.Tables(0).Rows(i)("StocktakeDetailID"))
                            dId = If(dsStockTakeDetail.Tables(0).Rows(i)("StocktakeID") Is Nothing, Guid.Empty, dsStockTakeDetail.Tables(0).Rows(i)("StocktakeID"))
                            dDate = dsStockTakeDetail.Tables(0).Rows(i)("StocktakeDetailDate")
                            pId = If(dsStockTakeDetail.Tables(0).Rows(i)("ProductID") Is Nothing, Guid.Empty, dsStockTakeDetail.Tables(0).Rows(i)("ProductID"))
                            dWeight = dsStockTakeDetail.Tables(0).Rows(i)("StocktakeDetailWeight")
                            dQty = dsStockTakeDetail.Tables(0).Rows(i)("StocktakeDetailQty")
                            dCost = dsStockTakeDetail.Tables(0).Rows(i)("StocktakeDetailCost")
                            dUploadDate = m_dtDownload


                            'Insert stocktake detail into database
                            clsStocktakeDetail.Insert(dbConnection, _
                                                stId, _
                                                dId, _
                                                dDate, _
                                               pId, _
                                                dWeight, _
                                                dQty, _
                                                dCost, _
                                                dUploadDate)


                        Next
                        dbConnection.Close()
                    End Using


                End If

            Catch ex As Exception

                MsgBox("loadRemoteDbInToDataset - SQL insert() : " & ex.ToString)
                Return False
            End Try

            'Delete table after downloaded
            strSql = "DELETE FROM Stocktake"
            Dim sqlCmd As SqlCeCommand = New SqlCeCommand(strSql, slqCEconnection)
            sqlCmd.CommandType = CommandType.Text
            sqlCmd.ExecuteNonQuery()
            Thread.Sleep(100)

            'Delete table after downloaded
            strSql = "DELETE FROM StocktakeDetail"
            sqlCmd = New SqlCeCommand(strSql, slqCEconnection)
            sqlCmd.CommandType = CommandType.Text
            sqlCmd.ExecuteNonQuery()
            Thread.Sleep(100)

        Catch ex As PipeException
            MsgBox("Primeworks RemSQL file not installed. Re-Install software on mobile device again.")
        Catch ex As Exception
            MsgBox("loadRemoteDbInToDataset() : " & ex.ToString)
            Return False
        Finally
            slqCEconnection.Close()
            slqCEconnection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs the CheckItemIdExists stored procedure and returns False when ExecuteScalar gives no
    ''' value, otherwise True. Opening and executing are not inside a Try, so failures reach the
    ''' caller.
    ''' </summary>
    Private Function CheckIfItemExistsInDatabase(ByVal strItemId As String) As Boolean

        CheckIfItemExistsInDatabase = False

        Dim sqlConnection As New SqlConnection(ConfigurationManager.AppSettings("ConnectionString"))
        Dim sqlCommand As New SqlCommand("CheckItemIdExists", sqlConnection)
        Dim returnValue As Object

        Dim paramItemId As New SqlParameter("@ItemId", SqlDbType.VarChar, 50)

        sqlConnection.Open()
        sqlCommand.CommandType = CommandType.StoredProcedure

        sqlCommand.Parameters.Clear()
        paramItemId.Value = strItemId
        sqlCommand.Parameters.Add(paramItemId)

        returnValue = sqlCommand.ExecuteScalar()
        sqlConnection.Close()

        If returnValue = Nothing Then
            CheckIfItemExistsInDatabase = False
        Else
            CheckIfItemExistsInDatabase = True
        End If


    End Function

    ''' <summary>
    ''' Adds an item through the AddItem stored procedure with a fixed name of "New Item", a price
    ''' of 0 and the given quantity as its count.
    ''' </summary>
    Private Function AddItemToDatabase(ByVal strItemId As String, ByVal intItemQty As Integer) As Integer

        Dim sqlConnection As New SqlConnection(ConfigurationManager.AppSettings("ConnectionString"))
        Dim sqlCommand As New SqlCommand("AddItem", sqlConnection)

        'Parameters
        Dim paramItemId As New SqlParameter("@ItemId", SqlDbType.VarChar, 50)
        Dim paramItemName As New SqlParameter("@ItemName", SqlDbType.NChar, 20)
        Dim paramItemCount As New SqlParameter("@ItemCount", SqlDbType.Int, 4)
        Dim paramItemPrice As New SqlParameter("@ItemPrice", SqlDbType.Float)


        'Initialize connection and Stored Procedure
        sqlConnection.Open()
        sqlCommand.CommandType = CommandType.StoredProcedure

        'Assign Parameter Values
        sqlCommand.Parameters.Clear()
        paramItemId.Value = strItemId
        paramItemName.Value = "New Item"
        paramItemCount.Value = intItemQty
        paramItemPrice.Value = 0

        'Add Parameters to the command object
        sqlCommand.Parameters.Add(paramItemId)
        sqlCommand.Parameters.Add(paramItemName)
        sqlCommand.Parameters.Add(paramItemCount)
        sqlCommand.Parameters.Add(paramItemPrice)

        sqlCommand.ExecuteNonQuery()
        sqlConnection.Close()

    End Function

    ''' <summary>
    ''' Converts the first value returned by CheckItemCount to an Integer; when no row comes back,
    ''' the Nothing result converts to 0.
    ''' </summary>
    Private Function RetreiveItemCountFromDatabase(ByVal strItemId As String) As Integer

        Dim sqlConnection As New SqlConnection(ConfigurationManager.AppSettings("ConnectionString"))
        Dim sqlCommand As New SqlCommand("CheckItemCount", sqlConnection)
        Dim returnValue As Integer

        Dim paramItemId As New SqlParameter("@ItemId", SqlDbType.VarChar, 50)

        sqlCommand.CommandType = CommandType.StoredProcedure
        sqlCommand.Parameters.Clear()

        paramItemId.Value = strItemId
        sqlCommand.Parameters.Add(paramItemId)


        sqlConnection.Open()
        returnValue = sqlCommand.ExecuteScalar()
        sqlConnection.Close()

        Return returnValue

    End Function

    ''' <summary>
    ''' Sets the stored count through SetItemCount and returns 1 once the call completes; any
    ''' database error propagates to the caller, because nothing here catches it.
    ''' </summary>
    Private Function SetItemCountInDatabase(ByVal strItemId As String, ByVal intItemQty As Integer) As Integer

        Dim sqlConnection As New SqlConnection(ConfigurationManager.AppSettings("ConnectionString"))
        Dim sqlCommand As New SqlCommand("SetItemCount", sqlConnection)

        Dim paramItemId As New SqlParameter("@ItemId", SqlDbType.VarChar, 50)
        Dim paramItemCount As New SqlParameter("@ItemCount", SqlDbType.Int, 4)

        sqlConnection.Open()
        sqlCommand.CommandType = CommandType.StoredProcedure

        sqlCommand.Parameters.Clear()
        paramItemId.Value = strItemId
        paramItemCount.Value = intItemQty

        sqlCommand.Parameters.Add(paramItemId)
        sqlCommand.Parameters.Add(paramItemCount)

        sqlCommand.ExecuteNonQuery()
        sqlConnection.Close()

        Return 1

    End Function

    ''' <summary>
    ''' Calls CheckItemPrice with a fixed item value and discards the scalar it returns; any failure
    ''' is shown and then emailed.
    ''' </summary>
    Private Function GetItemPriceFromDatabase() As Integer

        Try

            Dim sqlConnection As New SqlConnection(ConfigurationManager.AppSettings("ConnectionString"))
            Dim sqlCommand As New SqlCommand("CheckItemPrice", sqlConnection)

            Dim paramItemId As New SqlParameter
            paramItemId.ParameterName = "@IId"
            paramItemId.SqlDbType = SqlDbType.VarChar
            paramItemId.Size = 50
            paramItemId.Value = 471039402503
            sqlCommand.Parameters.Add(paramItemId)

            'Initialize connection and Stored Procedure
            sqlConnection.Open()
            sqlCommand.CommandType = CommandType.StoredProcedure

            sqlCommand.ExecuteScalar()
            sqlConnection.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
            Email(ex)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' strErrorLog is passed to XmlReader.Create, so it is treated as the path or URI of an XML
    ''' file, not as XML text. The file must produce a table named "Asset" with an "Error" column;
    ''' the body joins every row's Error value, each followed by three blank lines.
    ''' </summary>
    Private Function Email(ByVal strErrorLog As String) As Integer

        Dim contents As New MailMessage()
        Dim client As New SmtpClient(ConfigurationManager.AppSettings("SMTPServer"))

        Dim ds As New DataSet

        contents.From = New MailAddress(ConfigurationManager.AppSettings("SMTPEmailFrom"))
        contents.To.Add(ConfigurationManager.AppSettings("SMTPEmailTo"))

        Dim settings As New XmlReaderSettings()
        ' Documents with a DTD are rejected, and with no resolver no external resources are
        ' fetched while the file is read.
        settings.DtdProcessing = DtdProcessing.Prohibit
        settings.XmlResolver = Nothing
        Using reader As XmlReader = XmlReader.Create(strErrorLog, settings)
            ds.ReadXml(reader)
        End Using

        contents.Subject = "Stocktake Download Error"

        For Each row As DataRow In ds.Tables("Asset").Rows
            contents.Body &= row("Error").ToString
            contents.Body &= vbNewLine
            contents.Body &= vbNewLine
            contents.Body &= vbNewLine
        Next

        client.Credentials = New Net.NetworkCredential("YOUR_SMTP_USER", "YOUR_SMTP_PASSWORD")
        client.Send(contents)

        Return 1

    End Function


    ''' <summary>
    ''' Mails the exception's message, its full ToString() and the current time to the configured
    ''' address. Main uses this overload when the Debug setting is not 1.
    ''' </summary>
    Private Function Email(ByVal ex As Exception)

        Dim contents As New MailMessage()
        Dim client As New SmtpClient(ConfigurationManager.AppSettings("SMTPServer"))

        contents.From = New MailAddress(ConfigurationManager.AppSettings("SMTPEmailFrom"))
        contents.To.Add(ConfigurationManager.AppSettings("SMTPEmailTo"))

        contents.Subject = "Stocktake Download Error"


        contents.Body &= vbNewLine
        contents.Body &= vbNewLine
        contents.Body &= vbNewLine

        ' Assigns the whole body, so the text holds the message in the first slot, the full
        ' exception text in the second, and the time after them.
        contents.Body = String.Format("Exception " & vbNewLine & "{0}" & vbNewLine & "Inner Execption " & vbNewLine & "{1}" & " - " & Date.Now, ex.Message, ex.ToString())

        client.Credentials = New Net.NetworkCredential("YOUR_SMTP_USER", "YOUR_SMTP_PASSWORD")
        client.Send(contents)

        Return 1

    End Function

    Private Sub m_tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tmr.Tick

        Try
            ' Switching the timer off on the first tick makes it fire only once per sync.
            m_tmr.Enabled = False

        Catch ex As Exception
            MessageBox.Show("m_tmr_Tick - " & ex.Message)
        Finally

        End Try

    End Sub

End Module
