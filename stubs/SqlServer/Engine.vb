' SQL Server stand-in: a small replacement for Microsoft SQL Server for this project's tests and runs, not the real thing.
Module Engine
    Public Db As SqliteConnection
    Private ReadOnly Gate As New Object

    Function SplitStatements(sql As String) As List(Of String)
        Dim list As New List(Of String)
        Dim start = 0, i = 0
        While i < sql.Length
            Dim c = sql(i)
            If c = "'"c OrElse c = """"c OrElse c = "["c OrElse c = "`"c Then
                i = sql.IndexOf(If(c = "["c, "]"c, c), i + 1)
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                i = sql.IndexOf(ChrW(10), i)
            ElseIf c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                i = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                If i >= 0 Then i += 1
            ElseIf c = ";"c Then
                list.Add(sql.Substring(start, i - start))
                start = i + 1
            End If
            If i < 0 Then Exit While
            i += 1
        End While
        If start < sql.Length Then list.Add(sql.Substring(start))
        list.RemoveAll(Function(s) s.Trim() = "")
        Return list
    End Function

    Function Exec(sql As String, args As Dictionary(Of String, Object), rpc As Boolean) As Byte()
        Dim w As New TokenWriter
        Dim stmts = SplitStatements(sql)
        Dim failed = False
        ' Batches from all connections run one at a time on one shared SQLite connection, unlike
        ' SQL Server, which runs sessions side by side, each with its own transactions.
        SyncLock Gate
            For i = 0 To stmts.Count - 1
                Dim part As New TokenWriter
                Try
                    Run(stmts(i), args, part, If(rpc, &HFF, &HFD), If(rpc OrElse i < stmts.Count - 1, 1, 0))
                    w.Put(part.ToArray())
                Catch ex As Exception
                    w.Fail(ex.Message)
                    failed = True
                    Exit For
                End Try
            Next
        End SyncLock
        If rpc Then
            w.B(&H79) : w.I32(0)
            w.Done(&HFE, If(failed, 2, 0), 0, 0)
        ElseIf failed OrElse stmts.Count = 0 Then
            w.Done(&HFD, If(failed, 2, 0), 0, 0)
        End If
        Return w.ToArray()
    End Function

    Function ToSqlite(v As Object) As Object
        ' Decimal and Single parameters reach SQLite as doubles, so they are stored and compared
        ' with floating-point precision, not exactly as SQL Server's decimal type keeps them.
        If TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return CDbl(v)
        If TypeOf v Is Boolean Then Return If(v, 1, 0)
        If TypeOf v Is TimeSpan Then Return v.ToString()
        Dim s = TryCast(v, String)
        If s IsNot Nothing AndAlso (String.Equals(s, "True", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(s, "False", StringComparison.OrdinalIgnoreCase)) Then
            Return If(s.Length = 4, 1, 0)
        End If
        Return v
    End Function

    Sub Run(sql As String, args As Dictionary(Of String, Object), w As TokenWriter, tok As Integer, more As Integer)
        ' Each statement goes to SQLite as written, with no translation, so T-SQL-only syntax such
        ' as SELECT TOP fails here rather than running as in SQL Server.
        Using cmd As New SqliteCommand(sql, Db)
            For Each kv In args
                cmd.Parameters.AddWithValue(kv.Key, ToSqlite(kv.Value))
            Next
            Using r = cmd.ExecuteReader()
                Dim n = r.FieldCount
                If n = 0 Then
                    Dim dml = Regex.IsMatch(sql, "^\s*(insert|update|delete|replace)\b", RegexOptions.IgnoreCase)
                    w.Done(tok, more Or If(dml, &H10, 0), 0, If(dml, r.RecordsAffected, 0))
                    Return
                End If
                Dim decl(n - 1) As String
                For i = 0 To n - 1
                    decl(i) = r.GetDataTypeName(i)
                Next
                Dim rows As New List(Of Object())
                While r.Read()
                    Dim row(n - 1) As Object
                    For i = 0 To n - 1
                        row(i) = r.GetValue(i)
                    Next
                    rows.Add(row)
                End While
                w.B(&H81) : w.U16(n)
                Dim cols(n - 1) As Column
                For i = 0 To n - 1
                    Dim k = i
                    cols(i) = New Column(decl(i), rows.Select(Function(x) x(k)).FirstOrDefault(Function(x) Not IsDBNull(x)))
                    cols(i).Meta(w, r.GetName(i))
                Next
                For Each row In rows
                    w.B(&HD1)
                    For i = 0 To n - 1
                        cols(i).Value(w, row(i))
                    Next
                Next
                w.Done(tok, more Or &H10, &HC1, rows.Count)
            End Using
        End Using
    End Sub
End Module

Class Column
    Private ReadOnly Kind As String
    Private ReadOnly Prec As Integer = 18
    Private ReadOnly Scale As Integer = 0
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Sub New(decl As String, sample As Object)
        decl = decl.Trim().ToLowerInvariant()
        If decl = "" AndAlso sample IsNot Nothing Then
            Select Case sample.GetType().Name
                Case "Int64" : decl = "bigint"
                Case "Int32", "Int16", "Byte" : decl = "int"
                Case "Double", "Single" : decl = "float"
                Case "Decimal" : decl = "numeric(38," & ((Decimal.GetBits(sample)(3) >> 16) And 255) & ")"
                Case "Boolean" : decl = "bit"
                Case "DateTime" : decl = "datetime"
                Case "Guid" : decl = "uniqueidentifier"
            End Select
        End If
        Dim m = Regex.Match(decl, "^([a-z0-9_ ]*?)\s*(\(\s*(\d+)\s*(,\s*(\d+)\s*)?\))?$")
        Dim name = If(m.Success, m.Groups(1).Value, decl)
        If m.Groups(3).Success Then Prec = CInt(m.Groups(3).Value)
        If m.Groups(5).Success Then Scale = CInt(m.Groups(5).Value)
        Select Case name
            Case "uniqueidentifier", "guid" : Kind = "G"
            Case "datetime", "smalldatetime", "date", "datetime2" : Kind = "D"
            Case "bit", "bool", "boolean" : Kind = "B"
            Case "int", "smallint", "tinyint" : Kind = "I4"
            Case "bigint", "integer" : Kind = "I8"
            Case "numeric", "decimal" : Kind = "N"
            Case "money", "smallmoney" : Kind = "N" : Prec = 19 : Scale = 4
            Case "float", "real", "double" : Kind = "F"
            Case Else : Kind = "S"
        End Select
        Prec = Math.Max(1, Math.Min(38, Prec))
        Scale = Math.Min(Scale, Prec)
    End Sub

    Sub Meta(w As TokenWriter, name As String)
        w.I32(0) : w.U16(1)
        Select Case Kind
            Case "G" : w.B(&H24) : w.B(16)
            Case "D" : w.B(&H6F) : w.B(8)
            Case "B" : w.B(&H68) : w.B(1)
            Case "I4" : w.B(&H26) : w.B(4)
            Case "I8" : w.B(&H26) : w.B(8)
            Case "N" : w.B(&H6C) : w.B(17) : w.B(Prec) : w.B(Scale)
            Case "F" : w.B(&H6D) : w.B(8)
            ' A column of any other declared type, binary included, is described as nvarchar and
            ' its values are sent as text, whereas SQL Server sends each column in its own type.
            Case Else : w.B(&HE7) : w.U16(8000) : w.Put(New Byte() {9, 4, &HD0, 0, &H34})
        End Select
        w.BStr(name)
    End Sub

    Sub Value(w As TokenWriter, v As Object)
        If v Is Nothing OrElse IsDBNull(v) Then
            If Kind = "S" Then w.U16(&HFFFF) Else w.B(0)
            Return
        End If
        Select Case Kind
            Case "G"
                w.B(16)
                If TypeOf v Is Byte() Then w.Put(v) Else w.Put(If(TypeOf v Is Guid, v, New Guid(v.ToString().Trim())).ToByteArray())
            Case "D"
                Dim d As Date = If(TypeOf v Is Date, v, Date.Parse(v.ToString(), Inv))
                Dim days = (d.Date - New Date(1900, 1, 1)).Days
                Dim ticks = CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 25920000 Then days += 1 : ticks = 0
                w.B(8) : w.I32(days) : w.I32(ticks)
            Case "B"
                w.B(1)
                w.B(If(TypeOf v Is String, If(v = "1" OrElse v.ToLowerInvariant() = "true", 1, 0), If(Convert.ToBoolean(v), 1, 0)))
            Case "I4"
                w.B(4) : w.I32(Convert.ToInt32(v, Inv))
            Case "I8"
                w.B(8) : w.I64(Convert.ToInt64(v, Inv))
            Case "N"
                Dim d = Math.Round(Convert.ToDecimal(v, Inv), Scale, MidpointRounding.AwayFromZero)
                Dim m = Math.Abs(d)
                For i = 1 To Scale
                    m *= 10D
                Next
                Dim bits = Decimal.GetBits(Decimal.Truncate(m))
                w.B(17) : w.B(If(d < 0, 0, 1))
                w.I32(bits(0)) : w.I32(bits(1)) : w.I32(bits(2)) : w.I32(0)
            Case "F"
                w.B(8) : w.Put(BitConverter.GetBytes(Convert.ToDouble(v, Inv)))
            Case Else
                Dim b = Encoding.Unicode.GetBytes(If(TypeOf v Is Byte(), Encoding.UTF8.GetString(v), Convert.ToString(v, Inv)))
                Dim n = Math.Min(b.Length, 65534)
                w.U16(n) : w.Write(b, 0, n)
        End Select
    End Sub
End Class
