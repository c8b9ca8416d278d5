Imports System.Data.SqlClient

''' <summary>
''' Insert writes one line on a caller's open connection. GetView and GetExportSort both build their
''' query through GetLines with clsStocktake.GetFilter. Delete removes one line, or all of a
''' stocktake's lines, on a connection of its own.
''' </summary>
Friend NotInheritable Class clsStocktakeDetail

    ''' <summary>
    ''' Caller-supplied key on the caller's open connection, which is left open afterwards.
    ''' </summary>
    Friend Shared Sub Insert(ByVal scConnection As SqlConnection, ByVal guidStocktakeDetailID As Guid, ByVal guidStocktakeID As Guid, _
                             ByVal dtStocktakeDetailDate As Date, ByVal guidProductID As Guid, ByVal decStocktakeDetailWeight As Decimal, _
                             ByVal intStocktakeDetailQty As Integer, ByVal decStocktakeDetailCost As Decimal, ByVal dtStocktakeDetailUploadDate As Date)
        Try
            Dim strSQL As String = "INSERT INTO [StocktakeDetail] " & _
                                   "([StocktakeDetailID], [StocktakeID], [StocktakeDetailDate], [ProductID], [StocktakeDetailWeight], [StocktakeDetailQty], [StocktakeDetailCost], [StocktakeDetailUploadDate]) " & _
                                   "VALUES (@StocktakeDetailID, @StocktakeID, @StocktakeDetailDate, @ProductID, @StocktakeDetailWeight, @StocktakeDetailQty, @StocktakeDetailCost, @StocktakeDetailUploadDate)"
            ' The command is bound to the caller's connection and disposed here, but the
            ' connection is neither opened nor closed, so it must already be open and stays usable
            ' for further inserts.
            Using scCommand As New SqlCommand(strSQL, scConnection)
                ' Each parameter is added with an explicit SqlDbType, so the GUIDs, dates,
                ' decimals and quantity are sent as those SQL types.
                scCommand.Parameters.Add("@StocktakeDetailID", SqlDbType.UniqueIdentifier).Value = guidStocktakeDetailID
                scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                scCommand.Parameters.Add("@StocktakeDetailDate", SqlDbType.DateTime).Value = dtStocktakeDetailDate
                scCommand.Parameters.Add("@ProductID", SqlDbType.UniqueIdentifier).Value = guidProductID
                scCommand.Parameters.Add("@StocktakeDetailWeight", SqlDbType.Decimal).Value = decStocktakeDetailWeight
                scCommand.Parameters.Add("@StocktakeDetailQty", SqlDbType.Int).Value = intStocktakeDetailQty
                scCommand.Parameters.Add("@StocktakeDetailCost", SqlDbType.Decimal).Value = decStocktakeDetailCost
                scCommand.Parameters.Add("@StocktakeDetailUploadDate", SqlDbType.DateTime).Value = dtStocktakeDetailUploadDate
                scCommand.ExecuteNonQuery()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktakeDetail.Insert: Error inserting record to table ""StocktakeDetail"": " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The matching lines of exactly the stocktakes that clsStocktake.GetView returns for the
    ''' same arguments, so each line has its stocktake in the view.
    ''' </summary>
    Friend Shared Function GetView(ByVal dtFrom As Date, ByVal dtTo As Date, ByVal strDescription As String, ByVal strBarcode As String, _
                                   Optional ByVal blnExported As Boolean? = Nothing) As DataSet
        ' The empty ORDER BY leaves this view unsorted. blnExported is passed through, so this
        ' view filters the same stocktakes as clsStocktake.GetView.
        Return GetLines("d.[StocktakeDetailID], d.[StocktakeID], p.[ProductBarcode], p.[ProductDescription], d.[StocktakeDetailWeight], d.[StocktakeDetailQty], d.[StocktakeDetailCost]", _
                        "", "GetView", dtFrom, dtTo, strDescription, strBarcode, blnExported)
    End Function

    ''' <summary>
    ''' The lines of the filter with their product, sorted by description, for the Excel summary.
    ''' </summary>
    Friend Shared Function GetExportSort(ByVal dtFrom As Date, ByVal dtTo As Date, ByVal strBarcode As String, ByVal strDescription As String) As DataSet
        ' The barcode and description come in swapped relative to GetLines, and are passed back in
        ' description-then-barcode order here. Nothing for blnExported keeps both exported and
        ' unexported stocktakes.
        Return GetLines("p.[ProductBarcode], p.[ProductDescription], p.[ProductCost], d.[StocktakeDetailWeight], d.[StocktakeDetailQty], d.[StocktakeDetailCost]", _
                        " ORDER BY p.[ProductDescription]", "GetExportSort", dtFrom, dtTo, strDescription, strBarcode, Nothing)
    End Function

    ''' <summary>
    ''' Builds SELECT columns FROM the details, joined INNER to their stocktake and LEFT to
    ''' products, then appends the shared filter and the optional ORDER BY. strMethod only names the
    ''' caller in errors. When a description or barcode is given, lines without a product drop out,
    ''' because their p columns are NULL and fail the LIKE.
    ''' </summary>
    Private Shared Function GetLines(ByVal strColumns As String, ByVal strOrderBy As String, ByVal strMethod As String, ByVal dtFrom As Date, ByVal dtTo As Date, _
                                     ByVal strDescription As String, ByVal strBarcode As String, ByVal blnExported As Boolean?) As DataSet
        Try
            ' GetFilter fills this list while it returns the WHERE text. ToArray runs only after
            ' the string is built, so every @name in the SQL has its parameter.
            Dim listParams As New List(Of SqlParameter)
            ' For example, barcode "123" with no description gives "WHERE s.[StocktakeDate]
            ' BETWEEN @DateFrom AND @DateTo AND p.[ProductBarcode] LIKE @ProductBarcode" with the
            ' value "%123%". BETWEEN includes both ends, so a dtTo at midnight leaves out
            ' stocktakes later that day.
            Dim strSQL As String = "SELECT " & strColumns & " FROM [StocktakeDetail] d " & _
                                   "INNER JOIN [Stocktake] s ON s.[StocktakeID] = d.[StocktakeID] " & _
                                   "LEFT JOIN [Products] p ON p.[ProductID] = d.[ProductID]" & _
                                   clsStocktake.GetFilter(dtFrom, dtTo, strDescription, strBarcode, blnExported, listParams) & strOrderBy
            Return SQLHelper.ExecuteDataSet(mdlDownload.gstrConnectionString, CommandType.Text, strSQL, listParams.ToArray)
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ' strMethod puts the public caller's name into the message, so each view reports under
            ' its own name.
            Throw New System.ApplicationException("clsStocktakeDetail." & strMethod & ": Error retrieving data from table ""StocktakeDetail"": " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' With blnByStocktake True every line of the stocktake guidID is deleted, otherwise the line
    ''' guidID.
    ''' </summary>
    Friend Shared Sub Delete(ByVal guidID As Guid, ByVal blnByStocktake As Boolean)
        Try
            ' blnByStocktake only picks between two fixed column names, and the ID stays a
            ' parameter. True gives "DELETE FROM [StocktakeDetail] WHERE [StocktakeID] = @ID".
            ' Zero matching rows is not an error.
            SQLHelper.ExecuteNonQuery(mdlDownload.gstrConnectionString, CommandType.Text, _
                                      "DELETE FROM [StocktakeDetail] WHERE [" & If(blnByStocktake, "StocktakeID", "StocktakeDetailID") & "] = @ID", _
                                      New SqlParameter("@ID", guidID))
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktakeDetail.Delete: Error deleting record from table ""StocktakeDetail"": " & ex.Message, ex)
        End Try
    End Sub

End Class
