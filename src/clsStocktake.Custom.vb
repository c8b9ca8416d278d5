Imports System.Data.SqlClient

Partial Friend NotInheritable Class clsStocktake

    ''' <summary>
    ''' The WHERE clause shared by the stocktake and detail views and the export, over Stocktake s
    ''' and Products p: stocktakes dated in the range, with the exported flag when one is given,
    ''' and lines whose description or barcode holds the given text. Adds its parameters to
    ''' listParams.
    ''' </summary>
    Friend Shared Function GetFilter(ByVal dtFrom As Date, ByVal dtTo As Date, ByVal strDescription As String, ByVal strBarcode As String, _
                                     ByVal blnExported As Boolean?, ByVal listParams As List(Of SqlParameter)) As String
        Dim strSQL As String = " WHERE s.[StocktakeDate] BETWEEN @DateFrom AND @DateTo"
        listParams.Add(New SqlParameter("@DateFrom", SqlDbType.DateTime) With {.Value = dtFrom})
        listParams.Add(New SqlParameter("@DateTo", SqlDbType.DateTime) With {.Value = dtTo})
        If blnExported.HasValue Then
            strSQL &= " AND s.[StocktakeIsExported] = @StocktakeIsExported"
            listParams.Add(New SqlParameter("@StocktakeIsExported", SqlDbType.Bit) With {.Value = blnExported.Value})
        End If
        If Not String.IsNullOrEmpty(strDescription) Then
            strSQL &= " AND p.[ProductDescription] LIKE @ProductDescription"
            listParams.Add(New SqlParameter("@ProductDescription", "%" & strDescription & "%"))
        End If
        If Not String.IsNullOrEmpty(strBarcode) Then
            strSQL &= " AND p.[ProductBarcode] LIKE @ProductBarcode"
            listParams.Add(New SqlParameter("@ProductBarcode", "%" & strBarcode & "%"))
        End If
        Return strSQL
    End Function

    ''' <summary>
    ''' The stocktakes of the filter, StocktakeID first. With a description or barcode only the
    ''' stocktakes holding a matching line are returned.
    ''' </summary>
    Friend Shared Function GetView(ByVal dtFrom As Date, ByVal dtTo As Date, ByVal strDescription As String, ByVal strBarcode As String, _
                                   Optional ByVal blnExported As Boolean? = Nothing) As DataSet
        Try
            Dim listParams As New List(Of SqlParameter)
            Dim strSQL As String = "SELECT DISTINCT s.[StocktakeID], s.[StocktakeDate], s.[StocktakeNoOfItems], s.[StocktakeTotalCost] " & _
                                   "FROM [Stocktake] s LEFT JOIN [StocktakeDetail] d ON d.[StocktakeID] = s.[StocktakeID] " & _
                                   "LEFT JOIN [Products] p ON p.[ProductID] = d.[ProductID]" & _
                                   GetFilter(dtFrom, dtTo, strDescription, strBarcode, blnExported, listParams) & _
                                   " ORDER BY s.[StocktakeDate]"
            Return SQLHelper.ExecuteDataSet(mdlDownload.gstrConnectionString, CommandType.Text, strSQL, listParams.ToArray)
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.GetView: Error retrieving data from table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' True when some stocktake has not been viewed yet; those stocktakes are marked viewed, so
    ''' the next call answers False until new stocktakes come in.
    ''' </summary>
    Friend Shared Function CheckIsViewed() As Boolean
        Try
            Return SQLHelper.ExecuteNonQuery(mdlDownload.gstrConnectionString, CommandType.Text, _
                                             "UPDATE [Stocktake] SET [StocktakeIsViewed] = @Viewed WHERE [StocktakeIsViewed] = @NotViewed", _
                                             New SqlParameter("@Viewed", SqlDbType.Bit) With {.Value = True}, _
                                             New SqlParameter("@NotViewed", SqlDbType.Bit) With {.Value = False}) > 0
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.CheckIsViewed: Error updating record in table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Function

    Friend Shared Sub Delete(ByVal guidStocktakeID As Guid)
        Try
            SQLHelper.ExecuteNonQuery(mdlDownload.gstrConnectionString, CommandType.Text, "DELETE FROM [Stocktake] WHERE [StocktakeID] = @StocktakeID", _
                                      New SqlParameter("@StocktakeID", guidStocktakeID))
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Delete: Error deleting record from table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Sub

End Class
