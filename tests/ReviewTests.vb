Imports NPOI.HSSF.UserModel

''' <summary>
''' xUnit builds a new instance for each test, so every test gets the constructor's fresh central
''' data, an empty m_listMessages and m_dlgAnswer back at No.
''' </summary>
Public Class ReviewTests
    Inherits UiTest

    Private ReadOnly m_guidToExport As Guid
    Private ReadOnly m_guidExported As Guid
    Private ReadOnly m_listMessages As New List(Of String)
    ''' <summary>
    ''' The answer that OpenReview's dialog timer gives every message box; only the delete test
    ''' changes it.
    ''' </summary>
    Private m_dlgAnswer As DialogResult = DialogResult.No

    ''' <summary>
    ''' A stocktake to export from two hours ago (Apple 111, Banana 222), an exported one from an
    ''' hour ago (Apple 111) and one from three days ago (Cherry 333); each line 1.5, 2, $3.
    ''' </summary>
    Public Sub New()
        ResetCentral()
        ' Times are relative to Now so that the window's default last-day range takes the two
        ' newer stocktakes and leaves Cherry out; AddStocktake makes a new product per line, so
        ' Apple 111 becomes two product rows.
        m_guidToExport = AddStocktake(Now.AddHours(-2), False, {"Apple", "111"}, {"Banana", "222"})
        m_guidExported = AddStocktake(Now.AddHours(-1), True, {"Apple", "111"})
        AddStocktake(Now.AddDays(-3), False, {"Cherry", "333"})
    End Sub

    ''' <summary>
    ''' Opens the review window as the tray's Data item does and runs action on it once it shows.
    ''' Message boxes are answered with m_dlgAnswer and kept in m_listMessages; a save dialog
    ''' saves as strSaveAs. Mono fires no timer again while its Tick runs, so the dialogs that
    ''' the action opens are answered by a second timer.
    ''' </summary>
    Private Sub OpenReview(ByVal action As Action(Of frmStocktakeView), Optional ByVal strSaveAs As String = Nothing)
        RunSta(Sub()
                   Dim blnShown As Boolean = False
                   Using tmrDialogs As Timer = Watch(Sub(frm)
                                   ' A form holding an editable ComboBox is taken for the save
                                   ' dialog, and that box for its file name.
                                   Dim cbFileName As ComboBox = frm.Controls.OfType(Of ComboBox).FirstOrDefault(Function(cb) cb.DropDownStyle = ComboBoxStyle.DropDown)
                                   If MessageText(frm) IsNot Nothing Then
                                       m_listMessages.Add(MessageText(frm))
                                       ' Setting DialogResult on the modal box closes it and hands
                                       ' that answer to the code that showed it.
                                       frm.DialogResult = m_dlgAnswer
                                   ElseIf cbFileName IsNot Nothing Then
                                       cbFileName.Text = strSaveAs
                                       CType(frm.AcceptButton, Button).PerformClick()
                                   End If
                               End Sub),
                         tmrReview As Timer = Watch(Sub(frm)
                                                        ' blnShown lets action run only on the first tick
                                                        ' that finds the review window; later ticks that
                                                        ' still see it in OpenForms do nothing.
                                                        If Not TypeOf frm Is frmStocktakeView OrElse blnShown Then Return
                                                        blnShown = True
                                                        action(frm)
                                                        ' OpenForm has to stay in the window's modal loop
                                                        ' until this Close; otherwise the timers are
                                                        ' disposed before action runs and the assertion
                                                        ' below fails.
                                                        frm.Close()
                                                    End Sub)
                       CallPrivate(GetType(mdlDownload), "OpenForm", False)
                   End Using
                   Assert.True(blnShown)
               End Sub)
    End Sub

    Private Shared Function Shown(ByVal frm As frmStocktakeView, ByVal intTable As Integer) As String()
        ' Table 0 holds the stocktakes and table 1 the product lines; stocktake IDs keep the
        ' window's row order while descriptions are sorted, so the two-hour stocktake gives
        ' {"Apple", "Banana"} however its lines are ordered.
        Dim dtShown As DataTable = CType(frm.dgStocktake.DataSource, DataSet).Tables(intTable)
        Dim astrShown As String() = dtShown.Rows.Cast(Of DataRow).Select(Function(dr) dr(If(intTable = 0, "StocktakeID", "ProductDescription")).ToString()).ToArray
        Return If(intTable = 0, astrShown, astrShown.OrderBy(Function(s) s).ToArray)
    End Function

    <Fact>
    Public Sub ReviewShowsStocktakesToExportOfTheLastDay()
        OpenReview(Sub(frm)
                       ' A minute of slack covers the time between the window setting its range
                       ' and this check: dtFrom a day back, dtTo now.
                       Assert.InRange(frm.dtFrom.Value, Now.AddDays(-1).AddMinutes(-1), Now.AddDays(-1))
                       Assert.InRange(frm.dtTo.Value, Now.AddMinutes(-1), Now)
                       ' The button of the active view is red and the others black, so the window
                       ' opens in the To Export view.
                       Assert.Equal({Color.Black, Color.Black, Color.Red}, {frm.btnViewAll.ForeColor, frm.btnViewExported.ForeColor, frm.btnViewToExport.ForeColor})
                       Assert.Equal({m_guidToExport.ToString()}, Shown(frm, 0))
                       Assert.Equal({"Apple", "Banana"}, Shown(frm, 1))
                       Dim bands = frm.dgStocktake.DisplayLayout.Bands
                       Assert.True(bands(0).Columns("StocktakeID").Hidden)
                       Assert.Equal({"Date", "No Of Items", "Total Cost $"}, {"StocktakeDate", "StocktakeNoOfItems", "StocktakeTotalCost"}.Select(Function(k) bands(0).Columns(k).Header.Caption))
                       Assert.Equal("$0.00", bands(0).Columns("StocktakeTotalCost").Format)
                       Assert.True(bands(1).Columns("StocktakeID").Hidden AndAlso bands(1).Columns("StocktakeDetailID").Hidden)
                       Assert.Equal({"Barcode", "Description", "Weight", "Qty", "Cost $"},
                                    {"ProductBarcode", "ProductDescription", "StocktakeDetailWeight", "StocktakeDetailQty", "StocktakeDetailCost"}.Select(Function(k) bands(1).Columns(k).Header.Caption))
                       Assert.Equal("0.00 kg", bands(1).Columns("StocktakeDetailWeight").Format)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ViewButtonsAndFiltersChooseTheStocktakes()
        OpenReview(Sub(frm)
                       frm.btnViewAll.PerformClick()
                       ' All shows both stocktakes of the last day, older first; Cherry stays out
                       ' because dtFrom is still a day back.
                       Assert.Equal({m_guidToExport.ToString(), m_guidExported.ToString()}, Shown(frm, 0))
                       Assert.Equal({Color.Red, Color.Black, Color.Black}, {frm.btnViewAll.ForeColor, frm.btnViewExported.ForeColor, frm.btnViewToExport.ForeColor})
                       frm.btnViewExported.PerformClick()
                       Assert.Equal({m_guidExported.ToString()}, Shown(frm, 0))
                       Assert.Equal({Color.Black, Color.Red, Color.Black}, {frm.btnViewAll.ForeColor, frm.btnViewExported.ForeColor, frm.btnViewToExport.ForeColor})

                       ' Barcode and description match on part of the text: "22" matches only 222,
                       ' leaving just the Banana stocktake, and "ppl" matches the Apple lines of
                       ' both stocktakes.
                       frm.txtBarcode.Text = "22"
                       frm.btnViewAll.PerformClick()
                       Assert.Equal({m_guidToExport.ToString()}, Shown(frm, 0))
                       Assert.Equal({"Banana"}, Shown(frm, 1))
                       frm.txtBarcode.Text = ""
                       frm.txtDescription.Text = "ppl"
                       frm.btnViewAll.PerformClick()
                       Assert.Equal({"Apple", "Apple"}, Shown(frm, 1))

                       frm.txtDescription.Text = ""
                       ' Moving dtFrom four days back brings in Cherry, and To Export shows the
                       ' lines of the two unexported stocktakes.
                       frm.dtFrom.Value = Now.AddDays(-4)
                       frm.btnViewToExport.PerformClick()
                       Assert.Equal({"Apple", "Banana", "Cherry"}, Shown(frm, 1))
                   End Sub)
    End Sub

    <Fact>
    Public Sub DeleteKeyAsksAndDeletesOnlyOnYes()
        OpenReview(Sub(frm)
                       Dim dgInner As Control = frm.dgStocktake.Controls(0)
                       dgInner.Focus()
                       ' A detail row, reached through the stocktake's expander, removes just that line.
                       m_dlgAnswer = DialogResult.Yes
                       ' Navigating through the Stocktake relation of row 0 shows that stocktake's
                       ' lines, so Delete answered Yes removes one of its two lines.
                       CType(dgInner, DataGrid).NavigateTo(0, "Stocktake")
                       ' CallPrivate finds ProcessCmdKey by its name and two arguments and calls
                       ' it as a Delete key press would.
                       CallPrivate(dgInner, "ProcessCmdKey", New Message(), Keys.Delete)
                       Assert.Equal(1, Query("SELECT * FROM [StocktakeDetail] WHERE [StocktakeID] = @ID", New SqlParameter("@ID", m_guidToExport)).Rows.Count)
                       CType(dgInner, DataGrid).NavigateBack()
                       ' Back at the stocktakes, No leaves the row and Yes deletes it, so the
                       ' count goes 1 and then 0.
                       For Each dlgAnswer As DialogResult In {DialogResult.No, DialogResult.Yes}
                           m_dlgAnswer = dlgAnswer
                           CallPrivate(dgInner, "ProcessCmdKey", New Message(), Keys.Delete)
                           Assert.Equal(If(dlgAnswer = DialogResult.No, 1, 0), Query("SELECT * FROM [Stocktake] WHERE [StocktakeID] = @ID", New SqlParameter("@ID", m_guidToExport)).Rows.Count)
                       Next
                       Assert.Empty(Shown(frm, 0))
                   End Sub)
        Assert.Equal({"Deleting 1 row(s). Continue ?", "Deleting 1 row(s). Continue ?", "Deleting 1 row(s). Continue ?"}, m_listMessages)
        ' Only the exported stocktake's Apple and Cherry remain, so deleting the stocktake also
        ' removed its remaining line.
        Assert.Equal({"Apple", "Cherry"}, Query("SELECT p.[ProductDescription] FROM [StocktakeDetail] d INNER JOIN [Products] p ON p.[ProductID] = d.[ProductID] ORDER BY p.[ProductDescription]").
                     Rows.Cast(Of DataRow).Select(Function(dr) dr(0).ToString()))
    End Sub

    <Fact>
    Public Sub CreateExcelWritesPerProductSumsAndTotal()
        ' A new temp path, handed to the save dialog through strSaveAs.
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".xls")
        Dim strStatus As String = Nothing
        OpenReview(Sub(frm)
                       frm.btnCreateExcel.PerformClick()
                       strStatus = frm.lblStatus.Text
                   End Sub, strFile)
        Assert.Equal("Creating excel sheet...complete...", strStatus)
        Using fsFile As New FileStream(strFile, FileMode.Open)
            Dim wbBook As New HSSFWorkbook(fsFile)
            Dim shSheet = wbBook.GetSheetAt(0)
            ' Rows 0 to 6 as cell texts joined by |, with "" for a missing row; Trim drops
            ' separators at the ends, so a row starting in a later column compares the same.
            Dim astrRows As String() = Enumerable.Range(0, 7).Select(Function(i) If(shSheet.GetRow(i) Is Nothing, "", String.Join("|", shSheet.GetRow(i).Cells.Select(Function(c) c.ToString())))).ToArray
            ' Apple sums the Apple lines of both last-day stocktakes, the exported one included:
            ' weight 1.5 + 1.5 = 3.00, qty 2 + 2 = 4, cost 3 + 3 = 6.00; adding Banana gives the
            ' totals 4.50, 6 and 9.00, and Cherry, three days old, is absent.
            Assert.Equal({"Barcode|Description|Weight|Qty|Cost(per) $|Cost $", "111|Apple|3.00|4|3.00|6.00", "222|Banana|1.50|2|3.00|3.00", "", "Total|4.50|6||9.00", "",
                          "NOTE: if weight is 0 is fix weight product, else is variable weight product."}, astrRows.Select(Function(s) s.Trim("|"c)))
            ' The total row must be bold red, and the note blue at 8 points.
            Dim fntTotal = shSheet.GetRow(4).GetCell(1).CellStyle.GetFont(wbBook)
            Assert.True(fntTotal.IsBold)
            Assert.Equal(NPOI.HSSF.Util.HSSFColor.Red.Index, fntTotal.Color)
            Dim fntNote = shSheet.GetRow(6).GetCell(1).CellStyle.GetFont(wbBook)
            Assert.Equal(NPOI.HSSF.Util.HSSFColor.Blue.Index, fntNote.Color)
            Assert.Equal(8.0, fntNote.FontHeightInPoints)
        End Using
    End Sub

    <Fact>
    Public Sub CreateExcelWithoutDatabaseShowsErrorAndWritesNoSheet()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".xls")
        Dim strStatus As String = Nothing
        OpenReview(Sub(frm)
                       ' Only the click runs without the central database, so the window itself
                       ' opened normally.
                       WithoutCentral(Sub() frm.btnCreateExcel.PerformClick())
                       strStatus = frm.lblStatus.Text
                   End Sub, strFile)
        ' Exactly one error box, which the dialog timer answers with No.
        Assert.StartsWith("populate_dgExport - ", m_listMessages.Single)
        Assert.NotEqual("Creating excel sheet...complete...", strStatus)
        ' A save path was offered, yet no file appears, so no sheet was written.
        Assert.False(File.Exists(strFile))
    End Sub

    <Fact>
    Public Sub SaveAsMenuWritesTheSheetToo()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".xls")
        ' The menu item alone must produce the file at strFile through the save dialog.
        OpenReview(Sub(frm) frm.SaveAsToolStripMenuItem.PerformClick(), strFile)
        Assert.True(File.Exists(strFile))
    End Sub

    <Fact>
    Public Sub HelpAboutShowsAboutBoxAndExitEnds()
        Dim strAbout As String = Nothing
        Dim dlgResult As DialogResult
        OpenReview(Sub(frm)
                       ' The dialog timer ignores the about box, which has neither message text
                       ' nor a file box, so this third timer reads it and clicks OK.
                       Using Watch(Sub(frmOpen)
                                       Dim frmAbout As frmAboutBox = TryCast(frmOpen, frmAboutBox)
                                       If frmAbout Is Nothing Then Return
                                       strAbout = frmAbout.lblTitle.Text & " " & frmAbout.lblVersion.Text
                                       frmAbout.btnOK.PerformClick()
                                   End Sub)
                           frm.AboutToolStripMenuItem.PerformClick()
                       End Using
                       ' Exit leaves Abort in the window's DialogResult, which is read before
                       ' OpenReview's timer closes the window.
                       frm.ExitToolStripMenuItem.PerformClick()
                       dlgResult = frm.DialogResult
                   End Sub)
        Assert.Matches("Version \d+\.\d+\.\d+\.\d+$", strAbout)
        Assert.Equal(DialogResult.Abort, dlgResult)
    End Sub

End Class
