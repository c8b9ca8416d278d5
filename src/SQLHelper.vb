Imports System.Data.SqlClient

''' <summary>
''' Runs a single command on its own connection to the given database.
''' </summary>
Friend NotInheritable Class SQLHelper

    ''' <summary>
    ''' Each call opens its own connection and disposes it together with the command when the Using
    ''' blocks end, so no connection outlives the call. The result is the affected-row count, which
    ''' clsStocktake.CheckIsViewed compares with zero.
    ''' </summary>
    Friend Shared Function ExecuteNonQuery(ByVal strConnectionString As String, ByVal enCommandType As CommandType, ByVal strCommandText As String, ByVal ParamArray aspParams As SqlParameter()) As Integer
        Using scConnection As New SqlConnection(strConnectionString)
            scConnection.Open()
            Using scCommand As New SqlCommand(strCommandText, scConnection)
                scCommand.CommandType = enCommandType
                ' A ParamArray call with no parameters arrives as an empty array, which AddRange
                ' accepts, so no Nothing check is needed here.
                scCommand.Parameters.AddRange(aspParams)
                Return scCommand.ExecuteNonQuery()
            End Using
        End Using
    End Function

    Friend Shared Function ExecuteDataSet(ByVal strConnectionString As String, ByVal enCommandType As CommandType, ByVal strCommandText As String, ByVal aspParams As SqlParameter()) As DataSet
        Using scConnection As New SqlConnection(strConnectionString)
            scConnection.Open()
            Using scCommand As New SqlCommand(strCommandText, scConnection)
                scCommand.CommandType = enCommandType
                ' aspParams is not a ParamArray here, so callers with no parameters pass Nothing
                ' (as clsProducts.GetDataSet does), and this check skips it.
                If aspParams IsNot Nothing Then scCommand.Parameters.AddRange(aspParams)
                Using sdaAdapter As New SqlDataAdapter(scCommand)
                    Dim dsData As New DataSet
                    ' Fill adds one table for each result set, and callers read Tables(0).
                    sdaAdapter.Fill(dsData)
                    Return dsData
                End Using
            End Using
        End Using
    End Function

End Class
