Imports System.Data.SqlClient

''' <summary>
''' Check runs inside a connection the caller owns, while Insert and GetDataSet each get a fresh
''' connection from SQLHelper with mdlDownload.gstrConnectionString.
''' </summary>
Friend NotInheritable Class clsProducts

    ''' <summary>
    ''' True when the product exists. Runs on the caller's open connection and leaves it open.
    ''' </summary>
    Friend Shared Function Check(ByVal scConnection As SqlConnection, ByVal guidProductID As Guid) As Boolean
        Try
            Using scCommand As New SqlCommand("SELECT COUNT(*) FROM [Products] WHERE [ProductID] = @ProductID", scConnection)
                scCommand.Parameters.Add("@ProductID", SqlDbType.UniqueIdentifier).Value = guidProductID
                ' COUNT(*) comes back as a boxed Integer, and CInt unboxes it. Any count above
                ' zero gives True, so duplicate IDs also answer True.
                Return CInt(scCommand.ExecuteScalar()) > 0
            End Using
        Catch ex As System.Threading.ThreadAbortException
            ' ThreadAbortException is caught ahead of the general handler and rethrown as is, so
            ' it keeps its own type instead of being wrapped.
            Throw
        Catch ex As Exception
            ' Every other failure becomes an ApplicationException that names the method and table,
            ' with the original kept as InnerException.
            Throw New System.ApplicationException("clsProducts.Check: Error retrieving data from table ""Products"": " & ex.Message, ex)
        End Try
    End Function

    Friend Shared Sub Insert(ByVal guidProductID As Guid, ByVal strProductBarcode As String, ByVal strProductDescription As String, ByVal decProductCost As Decimal)
        Try
            ' The caller supplies ProductID; nothing is generated here. The SqlParameter types are
            ' inferred from the Guid, String and Decimal values.
            SQLHelper.ExecuteNonQuery(mdlDownload.gstrConnectionString, CommandType.Text, _
                                      "INSERT INTO [Products] ([ProductID], [ProductBarcode], [ProductDescription], [ProductCost]) " & _
                                      "VALUES (@ProductID, @ProductBarcode, @ProductDescription, @ProductCost)", _
                                      New SqlParameter("@ProductID", guidProductID), _
                                      New SqlParameter("@ProductBarcode", strProductBarcode), _
                                      New SqlParameter("@ProductDescription", strProductDescription), _
                                      New SqlParameter("@ProductCost", decProductCost))
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsProducts.Insert: Error inserting record to table ""Products"": " & ex.Message, ex)
        End Try
    End Sub

    Friend Shared Function GetDataSet() As DataSet
        Try
            ' Passing Nothing for the parameters is allowed because ExecuteDataSet checks for it.
            ' There is no ORDER BY, so the row order is not defined.
            Return SQLHelper.ExecuteDataSet(mdlDownload.gstrConnectionString, CommandType.Text, _
                                            "SELECT [ProductID], [ProductBarcode], [ProductDescription], [ProductCost] FROM [Products]", Nothing)
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsProducts.GetDataSet: Error retrieving data from table ""Products"": " & ex.Message, ex)
        End Try
    End Function

End Class
