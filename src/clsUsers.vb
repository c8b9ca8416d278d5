Imports System.Data.SqlClient

''' <summary>
''' GetDataSet derives its WHERE clause from the parameter names and is reused by CheckUser. Insert
''' generates the key itself and returns it.
''' </summary>
Friend NotInheritable Class clsUsers

    ''' <summary>
    ''' The users whose columns equal each parameter; the column is the parameter's name without
    ''' its '@', as in clsStocktake.Update. With no parameters every user is returned.
    ''' </summary>
    Friend Shared Function GetDataSet(ByVal ParamArray aspParams As SqlParameter()) As DataSet
        Try
            Dim liststrConditions As New List(Of String)
            For Each item As SqlParameter In aspParams
                ' For example, @UserName gives "[UserName] = @UserName", and several conditions
                ' are joined with AND. Each name must therefore match a column, and the same array
                ' is then bound as the command's parameters.
                liststrConditions.Add("[" & item.ParameterName.TrimStart("@"c) & "] = " & item.ParameterName)
            Next
            Dim strSQL As String = "SELECT [UserID], [UserName], [UserPassword], [UserIsActive] FROM [Users]"
            If liststrConditions.Count > 0 Then strSQL &= " WHERE " & String.Join(" AND ", liststrConditions.ToArray)
            ' A ParamArray call with no arguments passes an empty array, not Nothing, so
            ' ExecuteDataSet adds zero parameters.
            Return SQLHelper.ExecuteDataSet(mdlDownload.gstrConnectionString, CommandType.Text, strSQL, aspParams)
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsUsers.GetDataSet: Error retrieving data from table ""Users"": " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' The UserID of the user with this name, or Nothing (Guid.Empty) when there is none.
    ''' </summary>
    Friend Shared Function CheckUser(ByVal strUserName As String) As Guid
        Dim dsData As DataSet = GetDataSet(New SqlParameter("@UserName", strUserName))
        ' Only the first row is read. If a name appears more than once, whichever row the
        ' unordered SELECT returns first wins, and its Object cell is converted to Guid on return.
        If dsData.Tables(0).Rows.Count > 0 Then Return dsData.Tables(0).Rows(0)("UserID")
        Return Nothing
    End Function

    Friend Shared Function Insert(ByVal strUserName As String, ByVal strUserPassword As String, ByVal blnUserIsActive As Boolean) As Guid
        Try
            ' The ID is generated on the client before the INSERT, so it can be returned without
            ' reading it back.
            Dim guidUserID As Guid = System.Guid.NewGuid
            SQLHelper.ExecuteNonQuery(mdlDownload.gstrConnectionString, CommandType.Text, _
                                      "INSERT INTO [Users] ([UserID], [UserName], [UserPassword], [UserIsActive]) " & _
                                      "VALUES (@UserID, @UserName, @UserPassword, @UserIsActive)", _
                                      New SqlParameter("@UserID", guidUserID), _
                                      New SqlParameter("@UserName", strUserName), _
                                      New SqlParameter("@UserPassword", strUserPassword), _
                                      New SqlParameter("@UserIsActive", blnUserIsActive))
            Return guidUserID
        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Throw New System.ApplicationException("clsUsers.Insert: Error inserting record to table ""Users"": " & ex.Message, ex)
        End Try
    End Function

End Class
