' Small stand-in for the Infragistics.Win.UltraWinGrid.ExcelExport library (which can't be had
' here); not the real one.

Namespace Infragistics.Win.UltraWinGrid.ExcelExport

    Public Class UltraGridExcelExporter
        Inherits Component

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        ' Writes band 0 of the grid as one worksheet of a new .xls file: the visible columns'
        ' captions, then one row per bound row with that row's appearance.
        Public Sub Export(grid As UltraGrid, fileName As String)
            Dim book As New Infragistics.Excel.Workbook()
            Dim sheet = book.Worksheets.Add("Sheet1")
            Dim cols As New List(Of UltraGridColumn)
            If grid.DisplayLayout.Bands.Count > 0 Then
                For Each col In grid.DisplayLayout.Bands(0).Columns
                    If Not col.Hidden Then cols.Add(col)
                Next
            End If
            For j = 0 To cols.Count - 1
                sheet.Rows(0).Cells(j).Value = cols(j).Header.Caption
            Next
            Dim i = 1
            For Each row In grid.Rows
                If row.DataRow.RowState = DataRowState.Deleted OrElse row.DataRow.RowState = DataRowState.Detached Then Continue For
                Dim ap = row.Appearance
                For j = 0 To cols.Count - 1
                    sheet.Rows(i).Cells(j).SetValue(row.Cells(cols(j).Key).Value, cols(j).Format, ap.ForeColor,
                        ap.FontData.Bold = DefaultableBoolean.True, ap.FontData.SizeInPoints)
                Next
                i += 1
            Next
            book.Save(fileName)
        End Sub
    End Class

End Namespace
