' Stand-in for SQL Server: one client connection speaking TDS 7.4 (pre-login without encryption, login,
' SQL batches, sp_executesql calls, attention), with its own SQLite connection.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class Session
    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private db As SqliteConnection
    Private database As String = "master"
    Private Const PacketSize As Integer = 4096

    Public Sub New(c As TcpClient)
        client = c
        net = c.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim msg As Byte() = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : SendPreLogin()
                    Case &H10 : If Not Login(msg) Then Exit Do
                    Case &H1 : Execute(Encoding.Unicode.GetString(msg, HeadersLength(msg), msg.Length - HeadersLength(msg)), New Dictionary(Of String, Object), False)
                    Case &H3 : Rpc(msg)
                    Case &H6
                        Dim t As New TokenWriter()
                        t.Done(&H20, 0, 0, &HFD)
                        Send(t)
                    Case Else
                        Dim t As New TokenWriter()
                        t.Done(0, 0, 0, &HFD)
                        Send(t)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Do
            Dim head As Byte() = ReadExact(8)
            If head Is Nothing Then Return Nothing
            type = head(0)
            Dim length As Integer = head(2) * 256 + head(3)
            Dim data As Byte() = ReadExact(length - 8)
            If data Is Nothing Then Return Nothing
            body.Write(data, 0, data.Length)
            If (head(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExact(n As Integer) As Byte()
        Dim buf(n - 1) As Byte
        Dim got As Integer = 0
        Do While got < n
            Dim r As Integer = net.Read(buf, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        Loop
        Return buf
    End Function

    Private Sub Send(t As TokenWriter, Optional type As Byte = 4)
        Dim data As Byte() = t.ToArray()
        Dim offset As Integer = 0
        Dim id As Byte = 1
        Do
            Dim n As Integer = Math.Min(PacketSize - 8, data.Length - offset)
            Dim last As Boolean = offset + n >= data.Length
            Dim head As Byte() = {type, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, &H33, id, 0}
            net.Write(head, 0, 8)
            net.Write(data, offset, n)
            offset += n
            id = CByte((id + 1) Mod 256)
            If last Then Exit Do
        Loop
        net.Flush()
    End Sub

    Private Sub SendPreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS (off)
        Dim opts As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim tokens As Byte() = {0, 1, 2, 3, 4}
        Dim t As New TokenWriter()
        Dim offset As Integer = opts.Length * 5 + 1
        For i As Integer = 0 To opts.Length - 1
            t.Byte1(tokens(i)) : t.Bytes({CByte(offset >> 8), CByte(offset And &HFF), CByte(opts(i).Length >> 8), CByte(opts(i).Length And &HFF)})
            offset += opts(i).Length
        Next
        t.Byte1(&HFF)
        For Each o As Byte() In opts
            t.Bytes(o)
        Next
        Send(t)
    End Sub

    Private Function Login(msg As Byte()) As Boolean
        Dim user As String = LoginString(msg, 40)
        Dim pwdBytes As Byte() = New Byte(BitConverter.ToUInt16(msg, 46) * 2 - 1) {}
        Array.Copy(msg, BitConverter.ToUInt16(msg, 44), pwdBytes, 0, pwdBytes.Length)
        For i As Integer = 0 To pwdBytes.Length - 1
            Dim b As Integer = pwdBytes(i) Xor &HA5
            pwdBytes(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Dim pwd As String = Encoding.Unicode.GetString(pwdBytes)
        Dim requested As String = LoginString(msg, 68)
        ' The requested database is taken as given and only echoed back in the ENVCHANGE, whereas
        ' SQL Server refuses a login that names a database which does not exist (error 4060).
        If requested <> "" Then database = requested
        Dim t As New TokenWriter()
        If user <> LoginName OrElse pwd <> LoginPassword Then
            t.ErrorToken(18456, 1, 14, "Login failed for user '" & user & "'.")
            t.Done(2, 0, 0, &HFD)
            Send(t)
            Return False
        End If
        db = OpenData()
        t.EnvChange(1, database, "master")
        Dim env As New TokenWriter()
        env.Byte1(7) : env.Byte1(5) : env.Bytes(TokenWriter.Collation) : env.Byte1(0)
        t.Byte1(&HE3) : t.Word(env.Length) : t.Bytes(env.ToArray())
        t.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        Dim ack As New TokenWriter()
        ack.Byte1(1) : ack.Bytes({&H74, 0, 0, 4}) : ack.BVarChar("Microsoft SQL Server") : ack.Bytes({15, 0, 7, &HD0})
        t.Byte1(&HAD) : t.Word(ack.Length) : t.Bytes(ack.ToArray())
        t.Done(0, 0, 0, &HFD)
        Send(t)
        Return True
    End Function

    Private Shared Function LoginString(msg As Byte(), at As Integer) As String
        Return Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, at), BitConverter.ToUInt16(msg, at + 2) * 2)
    End Function

    Private Shared Function HeadersLength(msg As Byte()) As Integer
        If msg.Length >= 4 Then
            Dim total As Integer = BitConverter.ToInt32(msg, 0)
            If total >= 4 AndAlso total <= msg.Length AndAlso total < 1024 Then Return total
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Every RPC is run as if it were sp_executesql: the procedure name or id is skipped, the first
    ''' value is taken as the SQL text, the second is dropped, and output parameters are never sent
    ''' back, unlike SQL Server, which runs the named procedure and returns output values.
    ''' </summary>
    Private Sub Rpc(msg As Byte())
        Dim r As New TdsReader(msg, HeadersLength(msg))
        Dim nameLen As Integer = r.Word()
        If nameLen = &HFFFF Then r.Word() Else r.Chars(nameLen)
        r.Word()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        Do While r.Remaining > 0
            If r.Peek() = &HFF OrElse r.Peek() = &H80 Then Exit Do
            Dim name As String = r.Chars(r.Byte1())
            r.Byte1()
            values.Add(New KeyValuePair(Of String, Object)(name, r.Value()))
        Loop
        Dim params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 2 To values.Count - 1
            params(values(i).Key) = values(i).Value
        Next
        Execute(CStr(values(0).Value), params, True)
    End Sub

    Private Sub Execute(sql As String, params As Dictionary(Of String, Object), rpc As Boolean)
        Dim t As New TokenWriter()
        Dim doneToken As Byte = If(rpc, &HFF, &HFD)
        Try
            For Each stmt As String In TSql.Translate(sql)
                Using cmd As New SqliteCommand(stmt, db)
                    For Each p As KeyValuePair(Of String, Object) In params
                        If Regex.IsMatch(stmt, Regex.Escape(p.Key) & "\b", RegexOptions.IgnoreCase) Then cmd.Parameters.AddWithValue(p.Key, p.Value)
                    Next
                    Using rdr As SqliteDataReader = cmd.ExecuteReader()
                        If rdr.FieldCount > 0 Then
                            Dim rows As Integer = t.ResultSet(rdr)
                            t.Done(&H11, &HC1, rows, doneToken)
                        ElseIf Regex.IsMatch(stmt, "^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase) Then
                            t.Done(&H11, 0, Math.Max(rdr.RecordsAffected, 0), doneToken)
                        Else
                            t.Done(1, 0, 0, doneToken)
                        End If
                    End Using
                End Using
            Next
            If rpc Then
                t.Byte1(&H79) : t.Int(0)
                t.Done(0, &HE0, 0, &HFE)
            Else
                t.Done(0, 0, 0, &HFD)
            End If
        Catch ex As Exception
            ' The first failing statement ends the whole batch and is reported as error 50000 with
            ' SQLite's message, where SQL Server gives its own error numbers and, for most
            ' statement errors, goes on with the rest of the batch.
            t.ErrorToken(50000, 1, 16, ex.Message)
            t.Done(2, 0, 0, If(rpc, &HFE, &HFD))
        End Try
        Send(t)
    End Sub
End Class
