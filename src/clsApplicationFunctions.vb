Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports system.io
Imports System.Text

Public Class clsApplicationFunctions

    Public Enum ExportType
        Labels
        Users
    End Enum
    'Create csv file from the source file path means the whatever data we fetched from sql
    Public Shared Function CreateCSV(ByVal strPath As String, ByVal enExport As ExportType) As Boolean
        Dim blnOK As Boolean = False
        Dim oSw As StreamWriter = Nothing
        Dim ds As DataSet

        Dim intCount As Integer
        Try
            Select Case enExport
                Case ExportType.Labels
                Case ExportType.Users
                    strPath = strPath + "\Users.csv"
                    ' This collapses the doubled separator when the folder already ends with a
                    ' backslash, e.g. "C:\Out\" gives "C:\Out\\Users.csv", which becomes
                    ' "C:\Out\Users.csv". The first two characters are kept, so a network folder
                    ' "\\server\share" keeps its leading double backslash.
                    strPath = Left(strPath, 2) & Replace(Mid(strPath, 3), "\\", "\")
                    oSw = New StreamWriter(strPath)
                    Dim sqlparam(0) As SqlParameter
                    ' Only users whose UserIsActive matches "True" are exported.
                    sqlparam(0) = New SqlParameter("@UserIsActive", "True")
                    ds = clsUsers.GetDataSet(sqlparam)
                    oSw.WriteLine("UserID, UserName, UserPassword, UserIsActive")
                    For intCount = 0 To ds.Tables(0).Rows.Count - 1
                        Dim UserID As String
                        Dim UserName As String
                        Dim UserPassword As String
                        UserID = ds.Tables(0).Rows(intCount).Item("UserID").ToString
                        ' UserID goes through ToString, so a null value gives an empty field. A
                        ' null UserName or UserPassword fails the conversion to String and ends
                        ' the export with False.
                        UserName = ds.Tables(0).Rows(intCount).Item("UserName")
                        UserPassword = ds.Tables(0).Rows(intCount).Item("UserPassword")
                        oSw.WriteLine(UserID & "," & CsvField(UserName) & "," & CsvField(UserPassword) & "," & ds.Tables(0).Rows(intCount).Item("UserIsActive"))
                    Next
            End Select
            blnOK = True
        Catch exp As Exception
            MessageBox.Show(exp.Message)
        Finally
            ' The writer is flushed and closed even after a failure, so rows written before the
            ' error stay in the file. A flush that fails, e.g. on a full disk, still closes the
            ' file, whose finalizer would otherwise throw the failed write again and end the program.
            If oSw IsNot Nothing Then
                Try
                    oSw.Flush()
                Finally
                    oSw.Close()
                    oSw.Dispose()
                End Try
            End If
        End Try
        Return blnOK

    End Function

    ''' <summary>
    ''' A field holding a comma, quote or line break is quoted, with its quotes doubled; other
    ''' fields stay as they are.
    ''' </summary>
    Private Shared Function CsvField(ByVal strField As String) As String
        If strField.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return strField
        Return """" & strField.Replace("""", """""") & """"
    End Function
End Class
