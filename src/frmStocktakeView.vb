''' <summary>
''' Lists stocktakes and their detail lines in a two-band grid, filtered by the date range,
''' description and barcode boxes and by export state. Three view buttons choose that state and turn
''' red to mark the active view. Deleting rows asks for confirmation in BeforeRowsDeleted, which
''' stores the active row's key and band in two fields that AfterRowsDeleted then uses for the
''' database delete. Export, from the menu or the button, asks for an .xls path, builds a
''' per-product summary with totals and a note row, binds it to the hidden dgExport grid that styles
''' it, and has the grid exporter write the file. A second path, WriteToExcel, runs GetFile on a
''' worker thread: it fills a dataset from SQL, reshapes it into six fixed columns, appends those
''' rows to a "Barcode" worksheet and marks them exported only if the file was saved.
''' </summary>
Public Class frmStocktakeView
    ''' <summary>
    ''' Key of the row that was active when BeforeRowsDeleted ran; AfterRowsDeleted reads it.
    ''' </summary>
    Private m_guidID As Guid
    ''' <summary>
    ''' True when that row sat in the detail band (band index above 0), false for a stocktake
    ''' header.
    ''' </summary>
    Private m_blnDetail As Boolean

#Region " Private Methods "

    ''' <summary>
    ''' Chooses the GetView overload PopulateDg calls: _All passes no export flag, _Exported passes
    ''' True, _ToExport passes False.
    ''' </summary>
    Private Enum vwType
        _All
        _ToExport
        _Exported
    End Enum

    ''' <summary>
    ''' Fetches headers and details with identical filters so the relation can pair them, merges
    ''' both tables into one DataSet and binds it, giving band 0 for stocktakes and band 1 for their
    ''' details. On any error a message is shown and the grid keeps its previous data.
    ''' </summary>
    Private Sub PopulateDg(ByVal envwType As frmStocktakeView.vwType)

        Dim dsList As New DataSet
        Dim dsStocktake As DataSet
        Dim dsStocktakeDetail As DataSet
        Dim drRel As DataRelation

        Try

            Select Case envwType
                Case frmStocktakeView.vwType._All
                    dsStocktake = clsStocktake.GetView(dtFrom.Value, dtTo.Value, txtDescription.Text, txtBarcode.Text)
                    dsStocktakeDetail = clsStocktakeDetail.GetView(dtFrom.Value, dtTo.Value, txtDescription.Text, txtBarcode.Text)

                Case frmStocktakeView.vwType._Exported
                    dsStocktake = clsStocktake.GetView(dtFrom.Value, dtTo.Value, txtDescription.Text, txtBarcode.Text, True)
                    dsStocktakeDetail = clsStocktakeDetail.GetView(dtFrom.Value, dtTo.Value, txtDescription.Text, txtBarcode.Text, True)

                Case frmStocktakeView.vwType._ToExport
                    dsStocktake = clsStocktake.GetView(dtFrom.Value, dtTo.Value, txtDescription.Text, txtBarcode.Text, False)
                    dsStocktakeDetail = clsStocktakeDetail.GetView(dtFrom.Value, dtTo.Value, txtDescription.Text, txtBarcode.Text, False)

            End Select
            'Store in a dataset
            dsStocktake.Tables(0).Namespace = "Stocktake"
            ' Both GetView results may carry the same table name; distinct namespaces let one
            ' DataSet hold the two tables side by side.
            dsStocktakeDetail.Tables(0).Namespace = "Details"

            ' Copies are added because a DataTable can belong to only one DataSet at a time.
            dsList.Tables.Add(dsStocktake.Tables(0).Copy)
            dsList.Tables.Add(dsStocktakeDetail.Tables(0).Copy)

            'Create relations
            drRel = New DataRelation("Stocktake", dsList.Tables(0).Columns("StocktakeID"), dsList.Tables(1).Columns("StocktakeID"))
            ' Adding the relation also creates constraints: each header StocktakeID must be unique
            ' and each detail's StocktakeID must exist among the headers, otherwise Add throws and
            ' the catch reports it.
            dsList.Relations.Add(drRel)

            ' Binding raises InitializeLayout, where both bands get their captions and formats.
            dgStocktake.DataSource = dsList
            dgStocktake.DataBind()

        Catch ex As Exception
            MessageBox.Show("PopulateDg - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Columns are addressed by name in both bands, so the names returned by GetView must match
    ''' these; a missing name throws. Band 1 exists only because PopulateDg adds the relation.
    ''' </summary>
    Private Sub dg_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles dgStocktake.InitializeLayout

        'Stocktake
        Me.dgStocktake.DisplayLayout.Bands(0).Columns("StocktakeID").Hidden = True

        Me.dgStocktake.DisplayLayout.Bands(0).Columns("StocktakeDate").Header.Caption = "Date"
        Me.dgStocktake.DisplayLayout.Bands(0).Columns("StocktakeDate").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center

        Me.dgStocktake.DisplayLayout.Bands(0).Columns("StocktakeNoOfItems").Header.Caption = "No Of Items"
        Me.dgStocktake.DisplayLayout.Bands(0).Columns("StocktakeNoOfItems").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center

        Me.dgStocktake.DisplayLayout.Bands(0).Columns("StocktakeTotalCost").Header.Caption = "Total Cost $"
        Me.dgStocktake.DisplayLayout.Bands(0).Columns("StocktakeTotalCost").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        ' A cost of 12.5 shows as $12.50; the detail band below uses "$ 0.00", giving $ 12.50, and
        ' weight 3.2 shows as 3.20 kg.
        Me.dgStocktake.DisplayLayout.Bands(0).Columns("StocktakeTotalCost").Format = "$0.00"

        'Detail
        Me.dgStocktake.DisplayLayout.Bands(1).Columns("StocktakeID").Hidden = True
        Me.dgStocktake.DisplayLayout.Bands(1).Columns("StocktakeDetailID").Hidden = True

        Me.dgStocktake.DisplayLayout.Bands(1).Columns("ProductBarcode").Header.Caption = "Barcode"
        Me.dgStocktake.DisplayLayout.Bands(1).Columns("ProductBarcode").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center

        Me.dgStocktake.DisplayLayout.Bands(1).Columns("ProductDescription").Header.Caption = "Description"
        Me.dgStocktake.DisplayLayout.Bands(1).Columns("ProductDescription").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center

        Me.dgStocktake.DisplayLayout.Bands(1).Columns("StocktakeDetailWeight").Header.Caption = "Weight"
        Me.dgStocktake.DisplayLayout.Bands(1).Columns("StocktakeDetailWeight").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        Me.dgStocktake.DisplayLayout.Bands(1).Columns("StocktakeDetailWeight").Format = "0.00 kg"

        Me.dgStocktake.DisplayLayout.Bands(1).Columns("StocktakeDetailQty").Header.Caption = "Qty"
        Me.dgStocktake.DisplayLayout.Bands(1).Columns("StocktakeDetailQty").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center

        Me.dgStocktake.DisplayLayout.Bands(1).Columns("StocktakeDetailCost").Header.Caption = "Cost $"
        Me.dgStocktake.DisplayLayout.Bands(1).Columns("StocktakeDetailCost").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        Me.dgStocktake.DisplayLayout.Bands(1).Columns("StocktakeDetailCost").Format = "$ 0.00"

    End Sub

    Private Sub dgStocktake_AfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgStocktake.AfterRowsDeleted

        ' A detail row removes just that line. A stocktake row removes its details before the
        ' stocktake, so no detail is left pointing at a deleted header.
        clsStocktakeDetail.Delete(Me.m_guidID, Not Me.m_blnDetail)
        If Not Me.m_blnDetail Then clsStocktake.Delete(Me.m_guidID)

    End Sub

    ''' <summary>
    ''' Replaces the grid's built-in prompt with one that states the row count. Cancelling stops the
    ''' deletion, so AfterRowsDeleted never runs and the database is untouched.
    ''' </summary>
    Private Sub dgStocktake_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles dgStocktake.BeforeRowsDeleted

        Dim dlgRes As DialogResult

        ' The key and band are read here because AfterRowsDeleted runs once the rows are gone and
        ' can no longer read them. Cells(0) must hold a Guid, or the cast throws: the StocktakeID
        ' of a stocktake row, the StocktakeDetailID of a detail row.
        Me.m_guidID = CType(Me.dgStocktake.DisplayLayout.ActiveRow.Cells(0).Value, System.Guid)
        Me.m_blnDetail = Me.dgStocktake.DisplayLayout.ActiveRow.Band.Index > 0

        'Prompt for confirmation

        e.DisplayPromptMsg = False

        ' e.Rows holds every selected row, so selecting three rows gives "Deleting 3 row(s).
        ' Continue ?".
        dlgRes = MessageBox.Show("Deleting " & e.Rows.Length.ToString() & " row(s). Continue ?", _
                                    "Delete rows?", _
                                    MessageBoxButtons.YesNo, _
                                    MessageBoxIcon.Question)

        If DialogResult.No = dlgRes Then e.Cancel = True

    End Sub


    ' Description: This function is used to write the DataSet information 
    '              to an Excel file from a data set.
    ' Param "strFile": The file name of the Excel file.
    ' Param "ds": The DataSet to save to Excel.
    Public Function ExportToExcel(ByVal strFile As String, ByVal ds As DataSet) As Boolean

        ' Writes table 0 of ds to the "Barcode" worksheet, appending below existing data when the
        ' file exists and creating the workbook otherwise. Returns True only when the save
        ' completed; any error is shown and False is returned.
        Dim iCol As Integer
        Dim iRowNumberToWriteIn As Integer = 0
        Dim iRow As Integer
        Dim bResult As Boolean = False
        Dim wbExisting As Infragistics.Excel.Workbook
        Dim wsExisting As Infragistics.Excel.Worksheet
        Dim wbNew As Infragistics.Excel.Workbook
        Dim wsNew As Infragistics.Excel.Worksheet

        Try

            ' The existing workbook must contain a "Barcode" worksheet, or the lookup throws and
            ' the export reports failure.
            If System.IO.File.Exists(strFile) Then

                'load an existing workbook
                wbExisting = Infragistics.Excel.Workbook.Load(strFile)
                'load worksheet
                wsExisting = wbExisting.Worksheets("Barcode")

                'check first empty row
                While (Not (String.IsNullOrEmpty(wsExisting.Rows(iRowNumberToWriteIn).Cells(0).Value)))
                    ' Stops at the first row whose column 0 is empty: a sheet holding a header and
                    ' four data rows stops at 5. A blank cell in column 0 ends the scan early, so
                    ' later rows there would be overwritten.
                    iRowNumberToWriteIn = iRowNumberToWriteIn + 1
                End While

                'add header for column is first write
                If iRowNumberToWriteIn = 0 Then
                    ' The header is written only into an empty sheet, so repeated exports to one
                    ' file append data rows without repeating the header.
                    For iCol = 0 To ds.Tables(0).Columns.Count - 1
                        wsExisting.Rows(iRowNumberToWriteIn).Cells(iCol).Value = ds.Tables(0).Columns(iCol).ColumnName
                    Next
                    iRowNumberToWriteIn = iRowNumberToWriteIn + 1
                End If

                For iRow = 0 To ds.Tables(0).Rows.Count - 1
                    For iCol = 0 To ds.Tables(0).Columns.Count - 1
                        ' Cells follow the table's column order, matching the header row written
                        ' above.
                        wsExisting.Rows(iRowNumberToWriteIn).Cells(iCol).Value = ds.Tables(0).Rows(iRow)(iCol)
                    Next
                    iRowNumberToWriteIn = iRowNumberToWriteIn + 1
                Next

                ' Saves back over the same path, so the appended rows replace the file's previous
                ' content.
                wbExisting.Save(strFile)

            Else

                'create Excel file
                wbNew = New Infragistics.Excel.Workbook()

                'Add worksheet
                wsNew = wbNew.Worksheets.Add("Barcode")

                'check first empty row
                While (Not (String.IsNullOrEmpty(wsNew.Rows(iRowNumberToWriteIn).Cells(0).Value)))
                    iRowNumberToWriteIn = iRowNumberToWriteIn + 1
                End While

                ' The worksheet was just created, so the scan above stops at row 0 and this header
                ' branch always runs.
                If iRowNumberToWriteIn = 0 Then
                    For iCol = 0 To ds.Tables(0).Columns.Count - 1
                        wsNew.Rows(iRowNumberToWriteIn).Cells(iCol).Value = ds.Tables(0).Columns(iCol).ColumnName
                    Next
                    iRowNumberToWriteIn = iRowNumberToWriteIn + 1
                End If

                For iRow = 0 To ds.Tables(0).Rows.Count - 1
                    For iCol = 0 To ds.Tables(0).Columns.Count - 1
                        wsNew.Rows(iRowNumberToWriteIn).Cells(iCol).Value = ds.Tables(0).Rows(iRow)(iCol)
                    Next
                    iRowNumberToWriteIn = iRowNumberToWriteIn + 1
                Next

                wbNew.Save(strFile)
            End If

            ' Reached only when every write and the save completed without an exception.
            bResult = True

        Catch ex As Exception
            MessageBox.Show("ExportToExcel - " & ex.Message)
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Path picked in a save dialog. WriteToExcel sets it before starting the thread that runs
    ''' GetFile, which reads it; Export sets it for the grid exporter.
    ''' </summary>
    Private m_strFilePath As String

    ''' <summary>
    ''' Runs on the worker thread. An empty result writes no file, and MarkAsExported runs only
    ''' after ExportToExcel returns True, so rows from a failed write stay unmarked for the next
    ''' export.
    ''' </summary>
    Private Sub GetFile()
        Dim dsReadyForExport As DataSet
        Try
            dsReadyForExport = ExportDataset()
            If dsReadyForExport.Tables(0).Rows.Count > 0 Then
                If ExportToExcel(Me.m_strFilePath, dsReadyForExport) Then MarkAsExported()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog runs on the calling thread, and the slower query, write and mark steps run on a
    ''' new thread.
    ''' </summary>
    Private Sub WriteToExcel()
        'Display the Excel window
        Dim excelWindow As New SaveFileDialog
        Dim thrGetFile As Threading.Thread
        Me.m_strFilePath = ""
        excelWindow.Filter = "xls files (*.xls)|*.xls"
        excelWindow.RestoreDirectory = True
        If excelWindow.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.m_strFilePath = excelWindow.FileName
        End If

        ' A cancelled dialog leaves the path empty, so no thread is started.
        If Not String.IsNullOrEmpty(Me.m_strFilePath) Then
            thrGetFile = New Threading.Thread(AddressOf Me.GetFile)
            ' The apartment state must be set before Start, or the call throws.
            thrGetFile.SetApartmentState(Threading.ApartmentState.STA)
            thrGetFile.Start()
        End If
    End Sub

    ''' <summary>
    ''' Reads source columns by position 0 to 5 and writes them under fixed names in a new order
    ''' with Batch first. A source row (barcode, GTIN, weight, date, serial, batch) becomes (batch,
    ''' barcode, GTIN, weight, six-digit date, serial).
    ''' </summary>
    Private Function CreateExportDataset(ByVal dsData As DataSet) As DataSet
        Dim ds As New DataSet()
        Dim dt As DataTable
        Dim dr As DataRow
        Dim dcBarcode, dcWeight, dcGtin, dcDate, dcSerial, dcBatch As DataColumn
        Dim i As Integer

        Try

            dt = New DataTable
            dcBatch = New DataColumn("Batch", Type.GetType("System.String"))
            dcBarcode = New DataColumn("Barcode", Type.GetType("System.String"))
            dcGtin = New DataColumn("GTIN", Type.GetType("System.String"))
            ' Weight is typed Double, so each source value is converted on assignment and a value
            ' that cannot convert throws.
            dcWeight = New DataColumn("Weight", Type.GetType("System.Double"))
            dcDate = New DataColumn("_Date", Type.GetType("System.String"))
            dcSerial = New DataColumn("Serial", Type.GetType("System.String"))
            dt.Columns.Add(dcBatch)
            dt.Columns.Add(dcBarcode)
            dt.Columns.Add(dcGtin)
            dt.Columns.Add(dcWeight)
            dt.Columns.Add(dcDate)
            dt.Columns.Add(dcSerial)

            For i = 0 To dsData.Tables(0).Rows.Count - 1
                dr = dt.NewRow()
                dr("Barcode") = dsData.Tables(0).Rows(i)(0)
                dr("GTIN") = dsData.Tables(0).Rows(i)(1)
                dr("Weight") = dsData.Tables(0).Rows(i)(2)
                ' The date becomes a six-character string: two-digit year, month and day.
                dr("_Date") = Format(dsData.Tables(0).Rows(i)(3), "yyMMdd")
                dr("Serial") = dsData.Tables(0).Rows(i)(4)
                dr("Batch") = dsData.Tables(0).Rows(i)(5)
                dt.Rows.Add(dr)
            Next

            ds.Tables.Add(dt)

        Catch ex As Exception
            ' Rethrown with the original as inner exception, so GetFile's message names this step.
            Throw New ApplicationException("CreateExportDataset: " & ex.Message, ex)
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Fills a DataSet from a SQL command over gstrConnectionString and passes it to
    ''' CreateExportDataset, whose positional reads need the first six result columns in barcode,
    ''' GTIN, weight, date, serial, batch order.
    ''' </summary>
    Private Function ExportDataset() As DataSet

        Dim ds As DataSet
        Dim conn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim strSql As String

        Try
            'connect to dabase and get data
            conn = New SqlClient.SqlConnection(gstrConnectionString)

            ' Using disposes the connection, command and adapter even when Fill throws.
            Using conn
                conn.Open()

                cmd = New SqlClient.SqlCommand(strSql, conn)

                Using cmd
                    da = New SqlClient.SqlDataAdapter(cmd)

                    Using da
                        ds = New DataSet
                        ' Fill places the command's result in table 0, the only table
                        ' CreateExportDataset reads.
                        da.Fill(ds)
                    End Using
                End Using

                conn.Close()
            End Using

            ds = CreateExportDataset(ds)

            Return ds

        Catch ex As Exception
            Throw New ApplicationException("clsStatus.GetDataSet: Error retrieving data from table ""Status"": " & ex.Message, ex)
        End Try

    End Function


    ''' <summary>
    ''' Runs a non-query SQL command; GetFile calls it only after the Excel file was saved, and its
    ''' errors are wrapped and rethrown to GetFile's handler.
    ''' </summary>
    Private Sub MarkAsExported()
        Dim strSql As String
        Dim conn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Try
            'connect to dabase and get data
            conn = New SqlClient.SqlConnection(gstrConnectionString)
            Using conn
                conn.Open()

                cmd = New SqlClient.SqlCommand(strSql, conn)

                Using cmd
                    cmd.ExecuteNonQuery()
                End Using

                conn.Close()
            End Using



        Catch ex As Exception
            Throw New ApplicationException("MarkAsExport" & ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "Menu"

    ''' <summary>
    ''' The menu item and btnCreateExcel both run the same Export path.
    ''' </summary>
    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        Export()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' On a form shown with ShowDialog, setting DialogResult closes it and returns Abort to the
        ' caller.
        Me.DialogResult = Windows.Forms.DialogResult.Abort
    End Sub


    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim About As New frmAboutBox
        About.ShowDialog()
    End Sub

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Each view button reloads the grid and colours itself red and the other two black, marking
    ''' the active view.
    ''' </summary>
    Private Sub btnViewAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewAll.Click
        PopulateDg(frmStocktakeView.vwType._All)
        Me.btnViewAll.ForeColor = Color.Red
        Me.btnViewToExport.ForeColor = Color.Black
        Me.btnViewExported.ForeColor = Color.Black
    End Sub

    Private Sub btnViewExported_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewExported.Click
        PopulateDg(frmStocktakeView.vwType._Exported)
        Me.btnViewAll.ForeColor = Color.Black
        Me.btnViewToExport.ForeColor = Color.Black
        Me.btnViewExported.ForeColor = Color.Red
    End Sub

    Private Sub btnViewToExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewToExport.Click
        PopulateDg(frmStocktakeView.vwType._ToExport)
        Me.btnViewAll.ForeColor = Color.Black
        Me.btnViewToExport.ForeColor = Color.Red
        Me.btnViewExported.ForeColor = Color.Black
    End Sub

    Private Sub btnCreateExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateExcel.Click
        Export()
    End Sub

#End Region

#Region "Form Events"

    Private Sub frmStocktakeView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Opens on the last 24 hours: a form loaded at 10:00 shows rows from 10:00 the previous
        ' day.
        Me.dtFrom.Value = Now.AddDays(-1)
        Me.dtTo.Value = Now
        ' The form starts on the rows not yet exported.
        PopulateDg(frmStocktakeView.vwType._ToExport)
        Me.btnViewAll.ForeColor = Color.Black
        Me.btnViewToExport.ForeColor = Color.Red
        Me.btnViewExported.ForeColor = Color.Black

    End Sub

#End Region

#Region "excel from infra"

    ''' <summary>
    ''' The status text plus DoEvents repaints the label before the blocking dialog and export
    ''' start.
    ''' </summary>
    Private Sub Export()
        Dim sfd As SaveFileDialog = New SaveFileDialog
        Me.lblStatus.Text = "Please wait creating excel sheet..."
        Application.DoEvents()

        Me.m_strFilePath = ""
        sfd.Filter = "xls files (*.xls)|*.xls"
        sfd.RestoreDirectory = True
        If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.m_strFilePath = sfd.FileName
            ' dgExport is hidden, but the exporter writes from its bound rows and layout. It must
            ' be bound before Export is called.
            ' A failed populate has shown its error, and no sheet is written.
            If Not populate_dgExport() Then Return
            UltraGridExcelExporter1.Export(dgExport, Me.m_strFilePath)
        End If
        Me.lblStatus.Text = "Creating excel sheet...complete..."
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Builds the summary and binds it to dgExport, which raises dgExport's layout and row events.
    ''' Returns False after clearing the status and showing the error, so Export writes no file.
    ''' </summary>
    Private Function populate_dgExport() As Boolean
        Dim ds As DataSet

        Try
            ds = Create_Export()
            dgExport.DataSource = ds

            ' The brief sleep and DoEvents let the form handle pending messages before the export
            ' reads the grid.
            Threading.Thread.Sleep(1)
            Application.DoEvents()
            Return True
        Catch ex As Exception
            Me.lblStatus.Text = ""
            MessageBox.Show("populate_dgExport - " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Formats the single band of the summary; the column names must match those built in
    ''' Create_Export, or the lookup throws.
    ''' </summary>
    Private Sub dgExport_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles dgExport.InitializeLayout

        'product
        With Me.dgExport
            .DisplayLayout.Bands(0).Columns("ProductBarcode").Header.Caption = "Barcode"
            .DisplayLayout.Bands(0).Columns("ProductBarcode").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center

            .DisplayLayout.Bands(0).Columns("ProductDescription").Header.Caption = "Description"
            .DisplayLayout.Bands(0).Columns("ProductDescription").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center

            .DisplayLayout.Bands(0).Columns("StocktakeDetailWeight").Header.Caption = "Weight"
            .DisplayLayout.Bands(0).Columns("StocktakeDetailWeight").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            ' Weights and costs here use plain "0.00", so 2.5 exports as 2.50 with no unit or
            ' currency sign.
            .DisplayLayout.Bands(0).Columns("StocktakeDetailWeight").Format = "0.00"

            .DisplayLayout.Bands(0).Columns("StocktakeDetailQty").Header.Caption = "Qty"
            .DisplayLayout.Bands(0).Columns("StocktakeDetailQty").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center

            .DisplayLayout.Bands(0).Columns("ProductCost").Header.Caption = "Cost(per) $"
            .DisplayLayout.Bands(0).Columns("ProductCost").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .DisplayLayout.Bands(0).Columns("ProductCost").Format = "0.00"


            .DisplayLayout.Bands(0).Columns("StocktakeDetailCost").Header.Caption = "Cost $"
            .DisplayLayout.Bands(0).Columns("StocktakeDetailCost").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .DisplayLayout.Bands(0).Columns("StocktakeDetailCost").Format = "0.00"

        End With

    End Sub

    ''' <summary>
    ''' Runs for each bound row. Spacer rows have a null description, so the DBNull check keeps them
    ''' out of the string comparisons below.
    ''' </summary>
    Private Sub dgExport_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles dgExport.InitializeRow

        'make red the total records
        If Not e.Row.Cells.Item("ProductDescription").Value Is DBNull.Value Then
            ' These texts must match exactly what Create_Export writes, or the styling is lost. A
            ' product whose description is exactly Total is styled like the totals row.
            If e.Row.Cells.Item("ProductDescription").Value = "Total" Then
                e.Row.Appearance.ForeColor = Color.Red
                e.Row.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            ElseIf e.Row.Cells.Item("ProductDescription").Value = "NOTE: if weight is 0 is fix weight product, else is variable weight product." Then
                e.Row.Appearance.ForeColor = Color.Blue
                e.Row.Appearance.FontData.SizeInPoints = 8
            End If
        End If

    End Sub

#End Region

#Region "excel data set"

    ''' <summary>
    ''' Builds one summary row per product, then a blank row, a totals row, another blank and a
    ''' note. Rows sharing a description must be contiguous: the sum covers every row with that
    ''' description, so a product split into two runs would get two identical rows and count twice
    ''' in the totals. Example: A(1.5 kg, qty 1, $3), A(0, 2, $4), B(2, 1, $5) gives A 1.5/3/$7, B
    ''' 2/1/$5 and Total 3.5/4/$12.
    ''' </summary>
    Private Function Create_Export() As DataSet
        Dim ds As New DataSet
        Dim dss As DataSet
        Dim dt As DataTable
        Dim dcProductBarcode, dcProductDescription, dcProductCost As DataColumn
        Dim dcStocktakeDetailQty, dcStocktakeDetailWeight, dcStocktakeDetailCost As DataColumn
        Dim pWeight, pCost, pTotalWeight, pTotalCost As Decimal
        Dim newRow As DataRow
        Dim dv As DataView
        Dim rTotalProduct As Integer
        Dim i, TotalProduct As Integer

        Dim desc As String = ""

        'create table
        dss = clsStocktakeDetail.GetExportSort(Me.dtFrom.Value, Me.dtTo.Value, Me.txtBarcode.Text, Me.txtDescription.Text)

        dt = New DataTable
        dcProductBarcode = New DataColumn("ProductBarcode", Type.GetType("System.String"))
        dcProductDescription = New DataColumn("ProductDescription", Type.GetType("System.String"))
        dcStocktakeDetailWeight = New DataColumn("StocktakeDetailWeight", Type.GetType("System.Decimal"))
        dcStocktakeDetailQty = New DataColumn("StocktakeDetailQty", Type.GetType("System.Int32"))
        dcProductCost = New DataColumn("ProductCost", Type.GetType("System.Decimal"))
        dcStocktakeDetailCost = New DataColumn("StocktakeDetailCost", Type.GetType("System.Decimal"))

        dt.Columns.Add(dcProductBarcode)
        dt.Columns.Add(dcProductDescription)
        dt.Columns.Add(dcStocktakeDetailWeight)
        dt.Columns.Add(dcStocktakeDetailQty)
        dt.Columns.Add(dcProductCost)
        dt.Columns.Add(dcStocktakeDetailCost)

        dv = New DataView(dss.Tables(0))
        pTotalWeight = 0
        pTotalCost = 0
        TotalProduct = 0

        For i = 0 To dss.Tables(0).Rows.Count - 1


            ' A row is summarised only when its description differs from the previous row's. desc
            ' starts empty, so a leading row with an empty or null description gets no summary
            ' row.
            If Not desc = dss.Tables(0).Rows(i).Item("ProductDescription").ToString Then
                'calculate total per item
                dv.RowFilter = "ProductDescription = '" + dss.Tables(0).Rows(i).Item("ProductDescription").ToString.Replace("'", "''") + "'"

                pCost = 0
                pWeight = 0
                rTotalProduct = 0
                Dim rowView As DataRowView
                For Each rowView In dv
                    pWeight = pWeight + rowView.Item("StocktakeDetailWeight")
                    rTotalProduct = rTotalProduct + rowView.Item("StocktakeDetailQty")
                    pCost = pCost + rowView.Item("StocktakeDetailCost")
                Next

                ' Grand totals grow once per product, from that product's sums.
                pTotalWeight = pTotalWeight + pWeight
                pTotalCost = pTotalCost + pCost
                TotalProduct = TotalProduct + rTotalProduct

                newRow = dt.NewRow()
                newRow("ProductBarcode") = dss.Tables(0).Rows(i).Item("ProductBarcode")
                newRow("ProductDescription") = dss.Tables(0).Rows(i).Item("ProductDescription")
                ' Barcode and unit cost come from the product's first row; weight, quantity and
                ' cost are the filtered sums.
                newRow("ProductCost") = dss.Tables(0).Rows(i).Item("ProductCost")
                newRow("StocktakeDetailWeight") = pWeight
                newRow("StocktakeDetailQty") = rTotalProduct
                newRow("StocktakeDetailCost") = pCost
                dt.Rows.Add(newRow)
            End If

            desc = dss.Tables(0).Rows(i).Item("ProductDescription").ToString

        Next


        'add a blank line

        newRow = dt.NewRow
        ' A new row left unset holds DBNull in every column and prints as a blank spacer line.
        dt.Rows.Add(newRow)

        newRow = dt.NewRow
        ' The totals row has no barcode or unit cost; its text is what InitializeRow colours red
        ' and bold.
        newRow("ProductDescription") = "Total"
        newRow("StocktakeDetailWeight") = pTotalWeight
        newRow("StocktakeDetailQty") = TotalProduct
        newRow("StocktakeDetailCost") = pTotalCost
        dt.Rows.Add(newRow)

        'add a blank line
        newRow = dt.NewRow
        dt.Rows.Add(newRow)

        newRow = dt.NewRow
        ' This text must match the one InitializeRow looks for to colour it blue in a smaller
        ' font.
        newRow("ProductDescription") = "NOTE: if weight is 0 is fix weight product, else is variable weight product."
        dt.Rows.Add(newRow)


        ds.Tables.Add(dt)

        Return ds
    End Function

#End Region

End Class
