' SQL Server stand-in: a small replacement for Microsoft SQL Server for this project's tests and runs, not the real thing.
Class TokenWriter
    Inherits MemoryStream

    Sub B(v As Integer)
        WriteByte(CByte(v And 255))
    End Sub
    Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub
    Sub I32(v As Integer)
        Put(BitConverter.GetBytes(v))
    End Sub
    Sub I64(v As Long)
        Put(BitConverter.GetBytes(v))
    End Sub
    Sub Put(d As Byte())
        Write(d, 0, d.Length)
    End Sub
    Sub BStr(s As String)
        B(s.Length) : Put(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub Var(v As Object)
        If TypeOf v Is String Then BStr(v) Else B(v.Length) : Put(v)
    End Sub
    Sub Token(tok As Integer, body As TokenWriter)
        B(tok) : U16(CInt(body.Length)) : Put(body.ToArray())
    End Sub
    Sub EnvChange(type As Integer, nv As Object, ov As Object)
        Dim t As New TokenWriter
        t.B(type) : t.Var(nv) : t.Var(ov)
        Token(&HE3, t)
    End Sub
    Sub Done(tok As Integer, status As Integer, cmd As Integer, count As Long)
        B(tok) : U16(status) : U16(cmd) : I64(count)
    End Sub
    Sub Fail(msg As String)
        Dim t As New TokenWriter
        t.I32(50000) : t.B(1) : t.B(16)
        t.U16(msg.Length) : t.Put(Encoding.Unicode.GetBytes(msg))
        t.BStr("SqlServer") : t.BStr("") : t.I32(1)
        Token(&HAA, t)
    End Sub
End Class

Class TdsReader
    Public Pos As Integer
    Private ReadOnly Buf As Byte()

    Sub New(b As Byte(), start As Integer)
        Buf = b
        Pos = start
    End Sub

    Function U8() As Integer
        Pos += 1
        Return Buf(Pos - 1)
    End Function
    Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Buf, Pos - 2)
    End Function
    Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Buf, Pos - 4)
    End Function
    Function Take(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(Buf, Pos, r, 0, n)
        Pos += n
        Return r
    End Function
    Function Str(chars As Integer) As String
        Return Encoding.Unicode.GetString(Take(chars * 2))
    End Function
    Function UInt(n As Integer) As Long
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = v * 256 + Buf(Pos + i)
        Next
        Pos += n
        Return v
    End Function

    Function Value() As Object
        Dim t = U8()
        Dim n As Integer
        Select Case t
            Case &H1F
                Return DBNull.Value
            Case &H30, &H32
                Return Decode(t, Take(1))
            Case &H34
                Return Decode(t, Take(2))
            Case &H38, &H3B, &H3A, &H7A
                Return Decode(t, Take(4))
            Case &H7F, &H3E, &H3D, &H3C
                Return Decode(t, Take(8))
            Case &H24, &H26, &H68, &H6D, &H6F, &H6E
                U8()
                n = U8()
                Return If(n = 0, DBNull.Value, Decode(t, Take(n)))
            Case &H6A, &H6C
                U8() : U8()
                Dim scale = U8()
                n = U8()
                If n = 0 Then Return DBNull.Value
                Dim positive = U8() = 1
                Dim m = Take(n - 1)
                ReDim Preserve m(15)
                Return New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), Not positive, CByte(scale))
            Case &H28
                If U8() = 0 Then Return DBNull.Value
                Return New Date(1, 1, 1).AddDays(UInt(3))
            Case &H29, &H2A, &H2B
                Dim scale = U8()
                If U8() = 0 Then Return DBNull.Value
                Dim time = TimeSpan.FromTicks(UInt(If(scale <= 2, 3, If(scale <= 4, 4, 5))) * CLng(10 ^ (7 - scale)))
                If t = &H29 Then Return time
                Dim d = New Date(1, 1, 1).AddDays(UInt(3)) + time
                If t = &H2B Then d = d.AddMinutes(BitConverter.ToInt16(Take(2), 0))
                Return d
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim max = U16()
                If t <> &HA5 AndAlso t <> &HAD Then Take(5)
                If max = &HFFFF Then Return Text(t, Plp())
                n = U16()
                Return Text(t, If(n = &HFFFF, Nothing, Take(n)))
            Case &H63, &H23, &H22
                I32()
                If t <> &H22 Then Take(5)
                n = I32()
                Return Text(t, If(n = -1, Nothing, Take(n)))
        End Select
        ' Parameter types not listed above end in NotSupportedException, while real SQL Server
        ' also accepts further TDS types such as xml and table-valued parameters.
        Throw New NotSupportedException("parameter type 0x" & t.ToString("X2") & " is not supported")
    End Function

    Function Plp() As Byte()
        If BitConverter.ToUInt64(Buf, Pos) = UInt64.MaxValue Then
            Pos += 8
            Return Nothing
        End If
        Pos += 8
        Dim ms As New MemoryStream
        Do
            Dim n = I32()
            If n = 0 Then Return ms.ToArray()
            ms.Write(Take(n), 0, n)
        Loop
    End Function

    Shared Function Text(t As Integer, d As Byte()) As Object
        If d Is Nothing Then Return DBNull.Value
        Select Case t
            Case &HE7, &HEF, &H63
                Return Encoding.Unicode.GetString(d)
            Case &HA5, &HAD, &H22
                Return d
        End Select
        ' The collation bytes were skipped, so non-Unicode text is always decoded as code page
        ' 1252 here; real SQL Server decodes it by the collation sent with the value.
        Return Encoding.GetEncoding(1252).GetString(d)
    End Function

    Shared Function Decode(t As Integer, d As Byte()) As Object
        Select Case t
            Case &H30, &H34, &H38, &H7F, &H26
                Select Case d.Length
                    Case 1 : Return CInt(d(0))
                    Case 2 : Return CInt(BitConverter.ToInt16(d, 0))
                    Case 4 : Return BitConverter.ToInt32(d, 0)
                End Select
                Return BitConverter.ToInt64(d, 0)
            Case &H24
                Return New Guid(d)
            Case &H32, &H68
                Return d(0) <> 0
            Case &H3B, &H3E, &H6D
                Return If(d.Length = 4, CDbl(BitConverter.ToSingle(d, 0)), BitConverter.ToDouble(d, 0))
            Case &H3C, &H7A, &H6E
                If d.Length = 4 Then Return BitConverter.ToInt32(d, 0) / 10000D
                Return (CLng(BitConverter.ToInt32(d, 0)) << 32 Or BitConverter.ToUInt32(d, 4)) / 10000D
        End Select
        Dim base = New Date(1900, 1, 1)
        If d.Length = 4 Then Return base.AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2))
        Return base.AddDays(BitConverter.ToInt32(d, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(d, 4) * 10 / 3.0))
    End Function
End Class
