' A small stand-in for Primeworks.DesktopSqlCe, used because that library and a device can't be
' had here. The device's .sdf file is a SQLite file inside the DEVICE_FOLDER folder.
Namespace Primeworks.DesktopSqlCe

    ' Kept as handed; the key is not judged here (that check belongs to the vendor's library).
    Public Class License
        Private ReadOnly m_licensee As String
        Private ReadOnly m_key As String

        Public Sub New(licensee As String, key As String)
            m_licensee = licensee
            m_key = key
        End Sub
    End Class

    Public Class PipeException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class SqlCeConnection
        Implements IDisposable

        Private ReadOnly m_devicePath As String
        Friend Sqlite As SqliteConnection

        Public Property License As License
        Public ReadOnly Property SqlCeDatabase As New SqlCeDatabase()

        Public Sub New(connectionString As String)
            Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            m_devicePath = CStr(builder("Data Source"))
        End Sub

        Public Sub Open()
            If Not DeviceFolder.IsConnected() Then Throw New PipeException("No device is connected.")
            Sqlite = New SqliteConnection("Data Source=" & DeviceFolder.MapPath(m_devicePath) & ";BinaryGUID=False;FailIfMissing=True")
            Sqlite.Open()
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Sqlite IsNot Nothing Then Sqlite.Dispose()
            Sqlite = Nothing
        End Sub
    End Class

    Public Class SqlCeDatabase
        Public Sub LoadSchema()
        End Sub
    End Class

    Public Class SqlCeCommand
        Public Property CommandText As String
        Public Property Connection As SqlCeConnection
        Public Property CommandType As CommandType = CommandType.Text

        Public Sub New()
        End Sub

        Public Sub New(text As String, connection As SqlCeConnection)
            CommandText = text
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using command As New SqliteCommand(CommandText, Connection.Sqlite)
                Return command.ExecuteNonQuery()
            End Using
        End Function
    End Class

    ' Column types come from the declared types: uniqueidentifier -> Guid, numeric -> Decimal, ...
    Public Class SqlCeDataAdapter
        Private ReadOnly m_text As String
        Private ReadOnly m_connection As SqlCeConnection

        Public Sub New(text As String, connection As SqlCeConnection)
            m_text = text
            m_connection = connection
        End Sub

        Public Function Fill(dataSet As DataSet, tableName As String) As Integer
            Using adapter As New SqliteDataAdapter(m_text, m_connection.Sqlite)
                Return adapter.Fill(dataSet, tableName)
            End Using
        End Function
    End Class

End Namespace
