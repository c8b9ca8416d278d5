' Writes and reads rows of the Stocktake table through ADO.NET SqlClient, sending every value as a
' typed parameter. Each operation comes in three forms. One opens and closes its own connection
' from mdlDownload.gstrConnectionString. One runs on a connection the caller has already opened.
' One also enlists in the caller's SqlTransaction, so several writes can commit or roll back
' together. Insert either creates the StocktakeID itself and returns it, or takes one from the
' caller; Update either rewrites every column or only the columns named by SqlParameter objects,
' and any failure except a thread abort is rethrown as an ApplicationException naming the method
' and keeping the original as InnerException.
Partial Friend NotInheritable Class clsStocktake
    ''' <summary>
    ''' The key is created on the client before the INSERT runs, so the caller gets the new row's ID
    ''' back without a second query to read it. The call owns its connection: it opens one, runs a
    ''' single statement and disposes it. It therefore cannot share a transaction with other writes;
    ''' the overloads taking stTransaction exist for that.
    ''' </summary>
    Friend Shared Function Insert(ByVal dtStocktakeDate As Date, ByVal intStocktakeNoOfItems As Integer, ByVal decStocktakeTotalCost As Decimal, _
                                  ByVal blnStocktakeIsExported As Boolean, ByVal blnStocktakeIsViewed As Boolean) As Guid
        ' *********************************************************************************
        '   Insert() - Overload 1
        '   Insert a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - Take note we will only specify non-key fields and allow
        '         the UNIQUEIDENTIFIER primary key auto-generate.
        '       - Generates Guid (returned).
        '       - dtStocktakeDate (DateTime)
        '       - intStocktakeNoOfItems (Int32)
        '       - decStocktakeTotalCost (Decimal)
        '       - blnStocktakeIsExported (Boolean)
        '       - blnStocktakeIsViewed (Boolean)
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            ' The statement names StocktakeID explicitly, so any default the column may have is
            ' never used and the value always comes from @StocktakeID. The same text is repeated
            ' in each of the six Insert overloads, so a column change has to be made in all of
            ' them.
            Dim strSQL As String = "INSERT INTO [Stocktake] " & _
                                   "([StocktakeID], [StocktakeDate], [StocktakeNoOfItems], [StocktakeTotalCost], [StocktakeIsExported], [StocktakeIsViewed]) " & _
                                   "VALUES (@StocktakeID, @StocktakeDate, @StocktakeNoOfItems, @StocktakeTotalCost, @StocktakeIsExported, @StocktakeIsViewed)"
            ' Guid.NewGuid gives a random value, so rows created this way have no meaningful order
            ' by key; sort on StocktakeDate where order matters.
            Dim guidStocktakeID As Guid = System.Guid.NewGuid
            ' The shared connection string is read afresh on each call, so it must be set before
            ' any self-connecting overload runs; an empty or bad string makes Open throw, and that
            ' error surfaces wrapped as below.
            Using scConnection As New SqlClient.SqlConnection(mdlDownload.gstrConnectionString)
                scConnection.Open()
                Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection)
                    ' Each parameter is added with an explicit SqlDbType rather than an inferred
                    ' one, so the server receives exactly the column types named here whatever the
                    ' .NET value is.
                    scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                    ' SqlDbType.DateTime only accepts dates from 1 January 1753 onward. An unset
                    ' Date, whose default is 1 January of year 1, therefore fails at
                    ' ExecuteNonQuery instead of being stored.
                    scCommand.Parameters.Add("@StocktakeDate", SqlDbType.DateTime).Value = dtStocktakeDate
                    scCommand.Parameters.Add("@StocktakeNoOfItems", SqlDbType.Int).Value = intStocktakeNoOfItems
                    scCommand.Parameters.Add("@StocktakeTotalCost", SqlDbType.Decimal).Value = decStocktakeTotalCost
                    ' Bit stores True as 1 and False as 0.
                    scCommand.Parameters.Add("@StocktakeIsExported", SqlDbType.Bit).Value = blnStocktakeIsExported
                    scCommand.Parameters.Add("@StocktakeIsViewed", SqlDbType.Bit).Value = blnStocktakeIsViewed
                    ' The returned row count is ignored, and success is taken to mean no exception
                    ' was raised. A rejected key, a constraint violation or a lost connection all
                    ' throw here.
                    scCommand.ExecuteNonQuery()
                End Using
                scConnection.Close()
            End Using
            ' This is reached only after ExecuteNonQuery has succeeded, so a caller holding this
            ' ID can rely on the row having been written.
            Return guidStocktakeID
        Catch ex As System.Threading.ThreadAbortException
            ' A thread abort is passed on unchanged rather than wrapped, so code that watches for
            ' ThreadAbortException still sees its real type.
            Throw
        Catch ex As Exception
            ' Every other failure becomes an ApplicationException whose message starts with the
            ' method name and repeats the inner message. The original exception is kept as
            ' InnerException, with its stack and SQL error details.
            Throw New System.ApplicationException("clsStocktake.Insert: Error inserting record to table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' This runs the same statement as the first overload, but the caller supplies the key, which
    ''' makes the ID known before the row exists. Nothing is returned because the caller already
    ''' holds the ID.
    ''' </summary>
    Friend Shared Sub Insert(ByVal guidStocktakeID As Guid, ByVal dtStocktakeDate As Date, ByVal intStocktakeNoOfItems As Integer, ByVal decStocktakeTotalCost As Decimal, _
                             ByVal blnStocktakeIsExported As Boolean, ByVal blnStocktakeIsViewed As Boolean)
        ' *********************************************************************************
        '   Insert() - Overload 2
        '   Insert a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - Take note we will specify ALL fields including any key fields.
        '       - guidStocktakeID (Guid)
        '       - dtStocktakeDate (DateTime)
        '       - intStocktakeNoOfItems (Int32)
        '       - decStocktakeTotalCost (Decimal)
        '       - blnStocktakeIsExported (Boolean)
        '       - blnStocktakeIsViewed (Boolean)
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            Dim strSQL As String = "INSERT INTO [Stocktake] " & _
                                   "([StocktakeID], [StocktakeDate], [StocktakeNoOfItems], [StocktakeTotalCost], [StocktakeIsExported], [StocktakeIsViewed]) " & _
                                   "VALUES (@StocktakeID, @StocktakeDate, @StocktakeNoOfItems, @StocktakeTotalCost, @StocktakeIsExported, @StocktakeIsViewed)"
            Using scConnection As New SqlClient.SqlConnection(mdlDownload.gstrConnectionString)
                scConnection.Open()
                Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection)
                    ' The caller's Guid is sent without any check here; whether a repeated ID is
                    ' refused is left to the table's own constraints.
                    scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                    scCommand.Parameters.Add("@StocktakeDate", SqlDbType.DateTime).Value = dtStocktakeDate
                    scCommand.Parameters.Add("@StocktakeNoOfItems", SqlDbType.Int).Value = intStocktakeNoOfItems
                    scCommand.Parameters.Add("@StocktakeTotalCost", SqlDbType.Decimal).Value = decStocktakeTotalCost
                    scCommand.Parameters.Add("@StocktakeIsExported", SqlDbType.Bit).Value = blnStocktakeIsExported
                    scCommand.Parameters.Add("@StocktakeIsViewed", SqlDbType.Bit).Value = blnStocktakeIsViewed
                    scCommand.ExecuteNonQuery()
                End Using
                scConnection.Close()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Insert: Error inserting record to table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' This runs on a connection the caller owns and neither opens nor closes it, so the caller
    ''' must open it first and close it afterwards. That lets many inserts reuse one open
    ''' connection. It cannot be used on a connection that has a pending local SqlTransaction,
    ''' because SqlClient refuses to execute a command that is not enlisted in it; the stTransaction
    ''' overloads handle that case.
    ''' </summary>
    Friend Shared Function Insert(ByVal scConnection As SqlClient.SqlConnection, ByVal dtStocktakeDate As Date, ByVal intStocktakeNoOfItems As Integer, _
                                  ByVal decStocktakeTotalCost As Decimal, ByVal blnStocktakeIsExported As Boolean, ByVal blnStocktakeIsViewed As Boolean) As Guid
        ' *********************************************************************************
        '   Insert() - Overload 3
        '   Insert a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - SqlClient.SqlConnection (ByVal)
        '       - Take note we will only specify non-key fields and allow
        '         the UNIQUEIDENTIFIER primary key auto-generate.
        '       - Generates Guid (returned).
        '       - dtStocktakeDate (DateTime)
        '       - intStocktakeNoOfItems (Int32)
        '       - decStocktakeTotalCost (Decimal)
        '       - blnStocktakeIsExported (Boolean)
        '       - blnStocktakeIsViewed (Boolean)
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            Dim strSQL As String = "INSERT INTO [Stocktake] " & _
                                   "([StocktakeID], [StocktakeDate], [StocktakeNoOfItems], [StocktakeTotalCost], [StocktakeIsExported], [StocktakeIsViewed]) " & _
                                   "VALUES (@StocktakeID, @StocktakeDate, @StocktakeNoOfItems, @StocktakeTotalCost, @StocktakeIsExported, @StocktakeIsViewed)"
            ' The ID is generated before the command exists, so the same value is both sent and
            ' returned.
            Dim guidStocktakeID As Guid = System.Guid.NewGuid
            ' Only the command is disposed at the end of this block; the connection stays open for
            ' the caller.
            Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection)
                scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                scCommand.Parameters.Add("@StocktakeDate", SqlDbType.DateTime).Value = dtStocktakeDate
                scCommand.Parameters.Add("@StocktakeNoOfItems", SqlDbType.Int).Value = intStocktakeNoOfItems
                scCommand.Parameters.Add("@StocktakeTotalCost", SqlDbType.Decimal).Value = decStocktakeTotalCost
                scCommand.Parameters.Add("@StocktakeIsExported", SqlDbType.Bit).Value = blnStocktakeIsExported
                scCommand.Parameters.Add("@StocktakeIsViewed", SqlDbType.Bit).Value = blnStocktakeIsViewed
                scCommand.ExecuteNonQuery()
            End Using
            Return guidStocktakeID
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Insert: Error inserting record to table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' This combines a caller-owned connection with a caller-supplied key. The preconditions of the
    ''' previous overload apply: the connection must already be open and must carry no pending
    ''' transaction.
    ''' </summary>
    Friend Shared Sub Insert(ByVal scConnection As SqlClient.SqlConnection, ByVal guidStocktakeID As Guid, ByVal dtStocktakeDate As Date, ByVal intStocktakeNoOfItems As Integer, _
                             ByVal decStocktakeTotalCost As Decimal, ByVal blnStocktakeIsExported As Boolean, ByVal blnStocktakeIsViewed As Boolean)
        ' *********************************************************************************
        '   Insert() - Overload 4
        '   Insert a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - SqlClient.SqlConnection (ByVal)
        '       - Take note we will specify ALL fields including any key fields.
        '       - guidStocktakeID (Guid)
        '       - dtStocktakeDate (DateTime)
        '       - intStocktakeNoOfItems (Int32)
        '       - decStocktakeTotalCost (Decimal)
        '       - blnStocktakeIsExported (Boolean)
        '       - blnStocktakeIsViewed (Boolean)
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            Dim strSQL As String = "INSERT INTO [Stocktake] " & _
                                   "([StocktakeID], [StocktakeDate], [StocktakeNoOfItems], [StocktakeTotalCost], [StocktakeIsExported], [StocktakeIsViewed]) " & _
                                   "VALUES (@StocktakeID, @StocktakeDate, @StocktakeNoOfItems, @StocktakeTotalCost, @StocktakeIsExported, @StocktakeIsViewed)"
            ' An unopened connection makes ExecuteNonQuery throw InvalidOperationException, which
            ' reaches the caller wrapped as an ApplicationException.
            Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection)
                scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                scCommand.Parameters.Add("@StocktakeDate", SqlDbType.DateTime).Value = dtStocktakeDate
                scCommand.Parameters.Add("@StocktakeNoOfItems", SqlDbType.Int).Value = intStocktakeNoOfItems
                scCommand.Parameters.Add("@StocktakeTotalCost", SqlDbType.Decimal).Value = decStocktakeTotalCost
                scCommand.Parameters.Add("@StocktakeIsExported", SqlDbType.Bit).Value = blnStocktakeIsExported
                scCommand.Parameters.Add("@StocktakeIsViewed", SqlDbType.Bit).Value = blnStocktakeIsViewed
                scCommand.ExecuteNonQuery()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Insert: Error inserting record to table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The insert is enlisted in the caller's transaction, so the row becomes permanent only when
    ''' the caller commits. The returned ID refers to a row that disappears again if the caller
    ''' rolls back. stTransaction must have been started on scConnection; SqlClient rejects a
    ''' transaction that belongs to a different connection.
    ''' </summary>
    Friend Shared Function Insert(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction, ByVal dtStocktakeDate As Date, _
                                  ByVal intStocktakeNoOfItems As Integer, ByVal decStocktakeTotalCost As Decimal, ByVal blnStocktakeIsExported As Boolean, _
                                  ByVal blnStocktakeIsViewed As Boolean) As Guid
        ' *********************************************************************************
        '   Insert() - Overload 5
        '   Insert a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - SqlClient.SqlConnection (ByVal)
        '       - SqlClient.SqlTransaction (ByVal)
        '       - Take note we will only specify non-key fields and allow
        '         the UNIQUEIDENTIFIER primary key auto-generate.
        '       - Generates Guid (returned).
        '       - dtStocktakeDate (DateTime)
        '       - intStocktakeNoOfItems (Int32)
        '       - decStocktakeTotalCost (Decimal)
        '       - blnStocktakeIsExported (Boolean)
        '       - blnStocktakeIsViewed (Boolean)
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            Dim strSQL As String = "INSERT INTO [Stocktake] " & _
                                   "([StocktakeID], [StocktakeDate], [StocktakeNoOfItems], [StocktakeTotalCost], [StocktakeIsExported], [StocktakeIsViewed]) " & _
                                   "VALUES (@StocktakeID, @StocktakeDate, @StocktakeNoOfItems, @StocktakeTotalCost, @StocktakeIsExported, @StocktakeIsViewed)"
            Dim guidStocktakeID As Guid = System.Guid.NewGuid
            ' Passing stTransaction to the constructor sets the command's Transaction property,
            ' which SqlClient requires whenever the connection has a pending local transaction.
            Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
                scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                scCommand.Parameters.Add("@StocktakeDate", SqlDbType.DateTime).Value = dtStocktakeDate
                scCommand.Parameters.Add("@StocktakeNoOfItems", SqlDbType.Int).Value = intStocktakeNoOfItems
                scCommand.Parameters.Add("@StocktakeTotalCost", SqlDbType.Decimal).Value = decStocktakeTotalCost
                scCommand.Parameters.Add("@StocktakeIsExported", SqlDbType.Bit).Value = blnStocktakeIsExported
                scCommand.Parameters.Add("@StocktakeIsViewed", SqlDbType.Bit).Value = blnStocktakeIsViewed
                scCommand.ExecuteNonQuery()
            End Using
            Return guidStocktakeID
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Insert: Error inserting record to table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' This is the transactional form with a caller-supplied key. Because the ID is known before
    ''' the insert, it can be handed to other writes in the same transaction, and nothing becomes
    ''' permanent until the caller commits.
    ''' </summary>
    Friend Shared Sub Insert(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction, ByVal guidStocktakeID As Guid, _
                             ByVal dtStocktakeDate As Date, ByVal intStocktakeNoOfItems As Integer, ByVal decStocktakeTotalCost As Decimal, _
                             ByVal blnStocktakeIsExported As Boolean, ByVal blnStocktakeIsViewed As Boolean)
        ' *********************************************************************************
        '   Insert() - Overload 6
        '   Insert a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - SqlClient.SqlConnection (ByVal)
        '       - SqlClient.SqlTransaction (ByVal)
        '       - Take note we will specify ALL fields including any key fields.
        '       - guidStocktakeID (Guid)
        '       - dtStocktakeDate (DateTime)
        '       - intStocktakeNoOfItems (Int32)
        '       - decStocktakeTotalCost (Decimal)
        '       - blnStocktakeIsExported (Boolean)
        '       - blnStocktakeIsViewed (Boolean)
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            Dim strSQL As String = "INSERT INTO [Stocktake] " & _
                                   "([StocktakeID], [StocktakeDate], [StocktakeNoOfItems], [StocktakeTotalCost], [StocktakeIsExported], [StocktakeIsViewed]) " & _
                                   "VALUES (@StocktakeID, @StocktakeDate, @StocktakeNoOfItems, @StocktakeTotalCost, @StocktakeIsExported, @StocktakeIsViewed)"
            ' If this statement fails, the exception is wrapped and rethrown but the transaction
            ' is left as it is; rolling back is up to the caller.
            Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
                scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                scCommand.Parameters.Add("@StocktakeDate", SqlDbType.DateTime).Value = dtStocktakeDate
                scCommand.Parameters.Add("@StocktakeNoOfItems", SqlDbType.Int).Value = intStocktakeNoOfItems
                scCommand.Parameters.Add("@StocktakeTotalCost", SqlDbType.Decimal).Value = decStocktakeTotalCost
                scCommand.Parameters.Add("@StocktakeIsExported", SqlDbType.Bit).Value = blnStocktakeIsExported
                scCommand.Parameters.Add("@StocktakeIsViewed", SqlDbType.Bit).Value = blnStocktakeIsViewed
                scCommand.ExecuteNonQuery()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Insert: Error inserting record to table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites every non-key column of the row whose StocktakeID matches, using its own
    ''' connection. A full row must be supplied, so any column the caller does not mean to change
    ''' has to be passed with its current value or it is overwritten. An ID that matches no row
    ''' updates nothing and raises no error.
    ''' </summary>
    Friend Shared Sub Update(ByVal guidStocktakeID As Guid, ByVal dtStocktakeDate As Date, ByVal intStocktakeNoOfItems As Integer, ByVal decStocktakeTotalCost As Decimal, _
                             ByVal blnStocktakeIsExported As Boolean, ByVal blnStocktakeIsViewed As Boolean)
        ' *********************************************************************************
        '   Update() - Overload 1
        '   Update a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - guidStocktakeID (Guid)
        '       - dtStocktakeDate (DateTime)
        '       - intStocktakeNoOfItems (Int32)
        '       - decStocktakeTotalCost (Decimal)
        '       - blnStocktakeIsExported (Boolean)
        '       - blnStocktakeIsViewed (Boolean)
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            ' StocktakeID appears only in the WHERE clause, so this statement never changes the
            ' key itself.
            Dim strSQL As String = "UPDATE [Stocktake] SET " & _
                                   "[StocktakeDate] = @StocktakeDate, " & _
                                   "[StocktakeNoOfItems] = @StocktakeNoOfItems, " & _
                                   "[StocktakeTotalCost] = @StocktakeTotalCost, " & _
                                   "[StocktakeIsExported] = @StocktakeIsExported, " & _
                                   "[StocktakeIsViewed] = @StocktakeIsViewed " & _
                                   "WHERE [StocktakeID] = @StocktakeID"
            Using scConnection As New SqlClient.SqlConnection(mdlDownload.gstrConnectionString)
                scConnection.Open()
                Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection)
                    ' Parameters are matched by name, so the order they are added in does not have
                    ' to follow their order in the SQL text.
                    scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                    scCommand.Parameters.Add("@StocktakeDate", SqlDbType.DateTime).Value = dtStocktakeDate
                    scCommand.Parameters.Add("@StocktakeNoOfItems", SqlDbType.Int).Value = intStocktakeNoOfItems
                    scCommand.Parameters.Add("@StocktakeTotalCost", SqlDbType.Decimal).Value = decStocktakeTotalCost
                    scCommand.Parameters.Add("@StocktakeIsExported", SqlDbType.Bit).Value = blnStocktakeIsExported
                    scCommand.Parameters.Add("@StocktakeIsViewed", SqlDbType.Bit).Value = blnStocktakeIsViewed
                    ' The affected row count is discarded, so callers cannot tell from this method
                    ' whether the ID existed.
                    scCommand.ExecuteNonQuery()
                End Using
                scConnection.Close()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Update: Error updating record in table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates only the columns named by the supplied parameters, on its own connection. The SET
    ''' list is built from the parameter names, so each name minus its leading '@' must be an exact
    ''' column of Stocktake, or the server rejects the statement. Values and types come entirely
    ''' from the SqlParameter objects the caller creates.
    ''' </summary>
    Friend Shared Sub Update(ByVal guidStocktakeID As Guid, ByVal ParamArray aspParams As SqlClient.SqlParameter())
        ' *********************************************************************************
        '   Update() - Overload 2
        '   Update a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - guidStocktakeID (Guid)
        '       - aspParams (SqlClient.SqlParameter(), ParamArray)
        '
        '   Remarks:
        '       aspParams will accept any number of parameters.  It's designed
        '       to accept SqlClient.SqlParamter() expressions.
        '
        '   Example:
        '       clsStocktake.Update( _
        '               StocktakeID, _
        '               New SqlClient.SqlParameter("@StocktakeDate", StocktakeDate), _
        '               New SqlClient.SqlParameter("@StocktakeNoOfItems", StocktakeNoOfItems), _
        '               New SqlClient.SqlParameter("@StocktakeTotalCost", StocktakeTotalCost), _
        '               New SqlClient.SqlParameter("@StocktakeIsExported", StocktakeIsExported), _
        '               New SqlClient.SqlParameter("@StocktakeIsViewed", StocktakeIsViewed) _
        '           )
        '
        '   Remarks:
        '       aspParams will accept any number of parameters.  It's designed
        '       to accept SqlClient.SqlParamter() expressions.
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            ' Each pair is joined into the SET clause below, and the pairs keep the order of
            ' aspParams.
            Dim liststrColumnValuePairs As New List(Of String)
            Dim item As SqlClient.SqlParameter
            For Each item In aspParams
                ' A name without '@' is refused before any SQL is built. Because this Throw sits
                ' inside the Try, the catch-all below wraps it, so the caller sees the Update
                ' error prefix followed by the missing '@' message.
                If Not item.ParameterName.StartsWith("@") Then
                    Throw New System.ApplicationException("Parameter name missing leading '@'. Parameter: " & item.ParameterName)
                Else
                    ' For example, @StocktakeTotalCost becomes "[StocktakeTotalCost] =
                    ' @StocktakeTotalCost", with column and parameter sharing one name. TrimStart
                    ' removes every leading '@', not just the first.
                    liststrColumnValuePairs.Add("[" & item.ParameterName.TrimStart("@"c) & "] = " & item.ParameterName)
                End If
            Next
            ' Two parameters, @StocktakeDate and @StocktakeIsViewed, give "UPDATE [Stocktake] SET
            ' [StocktakeDate] = @StocktakeDate, [StocktakeIsViewed] = @StocktakeIsViewed WHERE
            ' [StocktakeID] = @StocktakeID". An empty aspParams leaves nothing between SET and
            ' WHERE, so execution fails and the error arrives wrapped.
            Dim strSQL As String = "UPDATE [Stocktake] SET " & String.Join(", ", liststrColumnValuePairs.ToArray) & " WHERE [StocktakeID] = @StocktakeID"
            Using scConnection As New SqlClient.SqlConnection(mdlDownload.gstrConnectionString)
                scConnection.Open()
                Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection)
                    ' The method always adds the key parameter itself, so callers pass the ID as
                    ' guidStocktakeID and not inside aspParams.
                    scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                    ' AddRange attaches the caller's own SqlParameter objects. SqlClient refuses a
                    ' parameter that already belongs to another command's collection, so each call
                    ' needs freshly created SqlParameter objects.
                    scCommand.Parameters.AddRange(aspParams)
                    scCommand.ExecuteNonQuery()
                End Using
                scConnection.Close()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Update: Error updating record in table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Full-row update on a connection the caller has opened and will close. As in the
    ''' self-connecting form, every column is overwritten. It must not run while the connection has
    ''' a pending local transaction.
    ''' </summary>
    Friend Shared Sub Update(ByVal scConnection As SqlClient.SqlConnection, ByVal guidStocktakeID As Guid, ByVal dtStocktakeDate As Date, ByVal intStocktakeNoOfItems As Integer, _
                             ByVal decStocktakeTotalCost As Decimal, ByVal blnStocktakeIsExported As Boolean, ByVal blnStocktakeIsViewed As Boolean)
        ' *********************************************************************************
        '   Update() - Overload 3
        '   Update a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - SqlClient.SqlConnection (ByVal)
        '       - guidStocktakeID (Guid)
        '       - dtStocktakeDate (DateTime)
        '       - intStocktakeNoOfItems (Int32)
        '       - decStocktakeTotalCost (Decimal)
        '       - blnStocktakeIsExported (Boolean)
        '       - blnStocktakeIsViewed (Boolean)
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            Dim strSQL As String = "UPDATE [Stocktake] SET " & _
                                   "[StocktakeDate] = @StocktakeDate, " & _
                                   "[StocktakeNoOfItems] = @StocktakeNoOfItems, " & _
                                   "[StocktakeTotalCost] = @StocktakeTotalCost, " & _
                                   "[StocktakeIsExported] = @StocktakeIsExported, " & _
                                   "[StocktakeIsViewed] = @StocktakeIsViewed " & _
                                   "WHERE [StocktakeID] = @StocktakeID"
            ' Only the command is created and disposed here; the connection's state is left
            ' exactly as the caller set it.
            Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection)
                scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                scCommand.Parameters.Add("@StocktakeDate", SqlDbType.DateTime).Value = dtStocktakeDate
                scCommand.Parameters.Add("@StocktakeNoOfItems", SqlDbType.Int).Value = intStocktakeNoOfItems
                scCommand.Parameters.Add("@StocktakeTotalCost", SqlDbType.Decimal).Value = decStocktakeTotalCost
                scCommand.Parameters.Add("@StocktakeIsExported", SqlDbType.Bit).Value = blnStocktakeIsExported
                scCommand.Parameters.Add("@StocktakeIsViewed", SqlDbType.Bit).Value = blnStocktakeIsViewed
                scCommand.ExecuteNonQuery()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Update: Error updating record in table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Partial update built from parameter names, as in the second overload, but on a caller-owned
    ''' open connection. The same naming rules apply, and so does the need for fresh SqlParameter
    ''' objects.
    ''' </summary>
    Friend Shared Sub Update(ByVal scConnection As SqlClient.SqlConnection, ByVal guidStocktakeID As Guid, ByVal ParamArray aspParams As SqlClient.SqlParameter())
        ' *********************************************************************************
        '   Update() - Overload 4
        '   Update a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - SqlClient.SqlConnection (ByVal)
        '       - guidStocktakeID (Guid)
        '       - aspParams (SqlClient.SqlParameter(), ParamArray)
        '
        '   Remarks:
        '       aspParams will accept any number of parameters.  It's designed
        '       to accept SqlClient.SqlParamter() expressions.
        '
        '   Example:
        '       clsStocktake.Update( _
        '               scConnection, _
        '               StocktakeID, _
        '               New SqlClient.SqlParameter("@StocktakeDate", StocktakeDate), _
        '               New SqlClient.SqlParameter("@StocktakeNoOfItems", StocktakeNoOfItems), _
        '               New SqlClient.SqlParameter("@StocktakeTotalCost", StocktakeTotalCost), _
        '               New SqlClient.SqlParameter("@StocktakeIsExported", StocktakeIsExported), _
        '               New SqlClient.SqlParameter("@StocktakeIsViewed", StocktakeIsViewed) _
        '           )
        '
        '   Remarks:
        '       aspParams will accept any number of parameters.  It's designed
        '       to accept SqlClient.SqlParamter() expressions.
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            Dim liststrColumnValuePairs As New List(Of String)
            Dim item As SqlClient.SqlParameter
            ' Every name is validated before the command is created, so a bad name means nothing
            ' is sent to the server.
            For Each item In aspParams
                If Not item.ParameterName.StartsWith("@") Then
                    Throw New System.ApplicationException("Parameter name missing leading '@'. Parameter: " & item.ParameterName)
                Else
                    liststrColumnValuePairs.Add("[" & item.ParameterName.TrimStart("@"c) & "] = " & item.ParameterName)
                End If
            Next
            Dim strSQL As String = "UPDATE [Stocktake] SET " & String.Join(", ", liststrColumnValuePairs.ToArray) & " WHERE [StocktakeID] = @StocktakeID"
            ' There is no transaction here, so the change is committed as soon as the statement
            ' completes.
            Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection)
                scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                scCommand.Parameters.AddRange(aspParams)
                scCommand.ExecuteNonQuery()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Update: Error updating record in table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Full-row update inside the caller's transaction, which must belong to scConnection. The
    ''' change becomes permanent only when the caller commits, and after a failure here the rollback
    ''' decision is left to the caller.
    ''' </summary>
    Friend Shared Sub Update(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction, ByVal guidStocktakeID As Guid, _
                             ByVal dtStocktakeDate As Date, ByVal intStocktakeNoOfItems As Integer, ByVal decStocktakeTotalCost As Decimal, _
                             ByVal blnStocktakeIsExported As Boolean, ByVal blnStocktakeIsViewed As Boolean)
        ' *********************************************************************************
        '   Update() - Overload 5
        '   Update a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - SqlClient.SqlConnection (ByVal)
        '       - SqlClient.SqlTransaction (ByVal)
        '       - guidStocktakeID (Guid)
        '       - dtStocktakeDate (DateTime)
        '       - intStocktakeNoOfItems (Int32)
        '       - decStocktakeTotalCost (Decimal)
        '       - blnStocktakeIsExported (Boolean)
        '       - blnStocktakeIsViewed (Boolean)
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            Dim strSQL As String = "UPDATE [Stocktake] SET " & _
                                   "[StocktakeDate] = @StocktakeDate, " & _
                                   "[StocktakeNoOfItems] = @StocktakeNoOfItems, " & _
                                   "[StocktakeTotalCost] = @StocktakeTotalCost, " & _
                                   "[StocktakeIsExported] = @StocktakeIsExported, " & _
                                   "[StocktakeIsViewed] = @StocktakeIsViewed " & _
                                   "WHERE [StocktakeID] = @StocktakeID"
            ' The transaction passed here is what lets this command run on a connection that holds
            ' a pending local transaction.
            Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
                scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                scCommand.Parameters.Add("@StocktakeDate", SqlDbType.DateTime).Value = dtStocktakeDate
                scCommand.Parameters.Add("@StocktakeNoOfItems", SqlDbType.Int).Value = intStocktakeNoOfItems
                scCommand.Parameters.Add("@StocktakeTotalCost", SqlDbType.Decimal).Value = decStocktakeTotalCost
                scCommand.Parameters.Add("@StocktakeIsExported", SqlDbType.Bit).Value = blnStocktakeIsExported
                scCommand.Parameters.Add("@StocktakeIsViewed", SqlDbType.Bit).Value = blnStocktakeIsViewed
                scCommand.ExecuteNonQuery()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Update: Error updating record in table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Partial, name-driven update enlisted in the caller's transaction. It combines the SET-list
    ''' building of the second overload with the transaction rules of the fifth.
    ''' </summary>
    Friend Shared Sub Update(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction, ByVal guidStocktakeID As Guid, _
                             ByVal ParamArray aspParams As SqlClient.SqlParameter())
        ' *********************************************************************************
        '   Update() - Overload 6
        '   Update a row to the "Stocktake" table.
        '
        '   Parameters:
        '       - SqlClient.SqlConnection (ByVal)
        '       - SqlClient.SqlTransaction (ByVal)
        '       - guidStocktakeID (Guid)
        '       - aspParams (SqlClient.SqlParameter(), ParamArray)
        '
        '   Remarks:
        '       aspParams will accept any number of parameters.  It's designed
        '       to accept SqlClient.SqlParamter() expressions.
        '
        '   Example:
        '       clsStocktake.Update( _
        '               scConnection, _
        '               stTransaction, _
        '               StocktakeID, _
        '               New SqlClient.SqlParameter("@StocktakeDate", StocktakeDate), _
        '               New SqlClient.SqlParameter("@StocktakeNoOfItems", StocktakeNoOfItems), _
        '               New SqlClient.SqlParameter("@StocktakeTotalCost", StocktakeTotalCost), _
        '               New SqlClient.SqlParameter("@StocktakeIsExported", StocktakeIsExported), _
        '               New SqlClient.SqlParameter("@StocktakeIsViewed", StocktakeIsViewed) _
        '           )
        '
        '   Remarks:
        '       aspParams will accept any number of parameters.  It's designed
        '       to accept SqlClient.SqlParamter() expressions.
        '
        '   Date Created (m/d/yyyy): 9/22/2010
        ' *********************************************************************************
        Try
            ' As in the other partial overloads, each name must start with '@' and, once trimmed,
            ' match a Stocktake column.
            Dim liststrColumnValuePairs As New List(Of String)
            Dim item As SqlClient.SqlParameter
            For Each item In aspParams
                If Not item.ParameterName.StartsWith("@") Then
                    Throw New System.ApplicationException("Parameter name missing leading '@'. Parameter: " & item.ParameterName)
                Else
                    liststrColumnValuePairs.Add("[" & item.ParameterName.TrimStart("@"c) & "] = " & item.ParameterName)
                End If
            Next
            Dim strSQL As String = "UPDATE [Stocktake] SET " & String.Join(", ", liststrColumnValuePairs.ToArray) & " WHERE [StocktakeID] = @StocktakeID"
            ' Passing stTransaction enlists this built statement the same way as the fixed ones,
            ' so full and partial updates can be mixed within one transaction.
            Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
                scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = guidStocktakeID
                scCommand.Parameters.AddRange(aspParams)
                scCommand.ExecuteNonQuery()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsStocktake.Update: Error updating record in table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the Stocktake table on its own connection and returns a single row. The query has no
    ''' WHERE and no ORDER BY, so the whole table is fetched and which row comes first is whatever
    ''' order the server returns. With more than one row in the table, the result is not tied to any
    ''' particular record.
    ''' </summary>
    Friend Shared Function GetDataRow() As DataRow
        ' *********************************************************************************
        '	GetDataRow: Get one record from the "Stocktake" table.
        '
        '   Parameters
        '       - None
        '
        '	Returns: DataRow (Nothing if no row returned)
        '
        ' *********************************************************************************
        GetDataRow = Nothing
        ' The result is set to Nothing before the Try, so an empty table returns Nothing instead
        ' of raising.
        Try
            ' Because the columns are listed one by one, the returned row has exactly these six
            ' columns in this order, whatever else the table holds.
            Dim strSQL As String = "SELECT " & _
                                   "[StocktakeID], " & _
                                   "[StocktakeDate], " & _
                                   "[StocktakeNoOfItems], " & _
                                   "[StocktakeTotalCost], " & _
                                   "[StocktakeIsExported], " & _
                                   "[StocktakeIsViewed] " & _
                                   "FROM [Stocktake]"
            Using scConnection As New SqlClient.SqlConnection(mdlDownload.gstrConnectionString)
                scConnection.Open()
                Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection)
                    ' SqlDataAdapter.Fill opens and closes a connection only if it finds it
                    ' closed; here the connection is already open and stays open until its Using
                    ' block ends.
                    Using sdaAdapter As New SqlClient.SqlDataAdapter(scCommand)
                        Using dtData As New DataTable("Stocktake")
                            ' Fill loads every row the SELECT returns, not just the first, so the
                            ' cost of this call grows with the size of the table.
                            sdaAdapter.Fill(dtData)
                            ' Zero rows leaves the result as the Nothing set above.
                            If dtData.Rows.Count > 0 Then
                                ' Index 0 is the first row Fill received, and its fields are read
                                ' by the column names listed in the SELECT.
                                GetDataRow = dtData.Rows(0)
                            End If
                        End Using
                    End Using
                End Using
                scConnection.Close()
            End Using
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ' Errors are wrapped the same way as in Insert and Update, with this method's name at
            ' the start of the message.
            Throw New System.ApplicationException("clsStocktake.GetDataRow: Error retrieving data from table ""Stocktake"": " & ex.Message, ex)
        End Try
    End Function
End Class
