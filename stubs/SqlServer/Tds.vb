' Stand-in for SQL Server: reading RPC parameter values and writing TDS tokens.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Mono.Data.Sqlite

''' <summary>Reads the values of an RPC request (TYPE_INFO followed by the value).</summary>
Public Class TdsReader
    Private ReadOnly buf As Byte()
    Private pos As Integer

    Public Sub New(data As Byte(), start As Integer)
        buf = data
        pos = start
    End Sub

    Public ReadOnly Property Remaining As Integer
        Get
            Return buf.Length - pos
        End Get
    End Property

    Public Function Peek() As Byte
        Return buf(pos)
    End Function

    Public Function Byte1() As Integer
        pos += 1
        Return buf(pos - 1)
    End Function

    Public Function Word() As Integer
        pos += 2
        Return BitConverter.ToUInt16(buf, pos - 2)
    End Function

    Public Function Take(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(buf, pos, b, 0, n)
        pos += n
        Return b
    End Function

    Public Function Chars(n As Integer) As String
        Return Encoding.Unicode.GetString(Take(n * 2))
    End Function

    Private Function Plp() As Byte()
        Dim total As ULong = BitConverter.ToUInt64(Take(8), 0)
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n As Integer = BitConverter.ToInt32(Take(4), 0)
            If n = 0 Then Exit Do
            ms.Write(Take(n), 0, n)
        Loop
        Return ms.ToArray()
    End Function

    ''' <summary>One parameter value, as SQLite takes it: text, integer, real, bytes or NULL; dates as ISO text.</summary>
    Public Function Value() As Object
        Dim type As Integer = Byte1()
        Select Case type
            Case &H1F : Return DBNull.Value
            Case &H30 : Return CLng(Byte1())
            Case &H32 : Return CLng(Byte1())
            Case &H34 : Return CLng(BitConverter.ToInt16(Take(2), 0))
            Case &H38 : Return CLng(BitConverter.ToInt32(Take(4), 0))
            Case &H7F : Return BitConverter.ToInt64(Take(8), 0)
            Case &H3B : Return CDbl(BitConverter.ToSingle(Take(4), 0))
            Case &H3E : Return BitConverter.ToDouble(Take(8), 0)
            Case &H3D : Return DateTimeValue(Take(8))
            Case &H26, &H68, &H6D, &H6F, &H24, &H6E
                Byte1()
                Dim n As Integer = Byte1()
                If n = 0 Then Return DBNull.Value
                Dim b As Byte() = Take(n)
                Select Case type
                    Case &H26
                        Select Case n
                            Case 1 : Return CLng(b(0))
                            Case 2 : Return CLng(BitConverter.ToInt16(b, 0))
                            Case 4 : Return CLng(BitConverter.ToInt32(b, 0))
                            Case Else : Return BitConverter.ToInt64(b, 0)
                        End Select
                    Case &H68 : Return CLng(If(b(0) <> 0, 1, 0))
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6F : Return DateTimeValue(b)
                    Case &H24 : Return New Guid(b).ToString()
                    Case Else
                        Dim money As Long = If(n = 4, BitConverter.ToInt32(b, 0), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4))
                        Return money / 10000.0
                End Select
            ' Decimal and numeric values, like money above, end up as Double, so digits past about
            ' 15 significant places are lost, where SQL Server keeps them exact.
            Case &H6A, &H6C
                Byte1() : Byte1()
                Dim scale As Integer = Byte1()
                Dim n As Integer = Byte1()
                If n = 0 Then Return DBNull.Value
                Dim sign As Integer = Byte1()
                Dim mag(15) As Byte
                Array.Copy(Take(n - 1), mag, n - 1)
                Dim d As New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), sign = 0, CByte(scale))
                Return CDbl(d)
            Case &H28
                Dim n As Integer = Byte1()
                If n = 0 Then Return DBNull.Value
                Return Iso(New DateTime(1, 1, 1).AddDays(Days3(Take(3))))
            Case &H2A
                Dim scale As Integer = Byte1()
                Dim n As Integer = Byte1()
                If n = 0 Then Return DBNull.Value
                Dim b As Byte() = Take(n)
                Dim timeLen As Integer = n - 3
                Dim t(7) As Byte
                Array.Copy(b, t, timeLen)
                Dim ticks As Long = BitConverter.ToInt64(t, 0) * CLng(Math.Pow(10, 7 - scale))
                Return Iso(New DateTime(1, 1, 1).AddDays(Days3(New Byte() {b(timeLen), b(timeLen + 1), b(timeLen + 2)})).AddTicks(ticks))
            Case &HA5, &HAD, &HA7, &HAF, &HE7, &HEF
                Dim maxLen As Integer = Word()
                ' The five collation bytes are skipped, and varchar text is always read as Latin-1
                ' (code page 28591), where SQL Server decodes it with the code page of the sent
                ' collation.
                If type = &HA7 OrElse type = &HAF OrElse type = &HE7 OrElse type = &HEF Then Take(5)
                Dim b As Byte()
                If maxLen = &HFFFF Then
                    b = Plp()
                Else
                    Dim n As Integer = Word()
                    b = If(n = &HFFFF, Nothing, Take(n))
                End If
                If b Is Nothing Then Return DBNull.Value
                If type = &HE7 OrElse type = &HEF Then Return Encoding.Unicode.GetString(b)
                If type = &HA7 OrElse type = &HAF Then Return Encoding.GetEncoding(28591).GetString(b)
                Return b
            Case &H63, &H23, &H22
                Take(4)
                If type <> &H22 Then Take(5)
                Dim n As Integer = BitConverter.ToInt32(Take(4), 0)
                If n = -1 Then Return DBNull.Value
                Dim b As Byte() = Take(n)
                If type = &H63 Then Return Encoding.Unicode.GetString(b)
                If type = &H23 Then Return Encoding.GetEncoding(28591).GetString(b)
                Return b
        End Select
        ' Parameter types not listed here, such as time, datetimeoffset, xml or table-valued
        ' parameters, throw; the exception escapes Rpc, and Run then closes the connection,
        ' whereas SQL Server accepts these types.
        Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported by the stand-in.")
    End Function

    Private Shared Function Days3(b As Byte()) As Integer
        Return b(0) Or (b(1) << 8) Or (b(2) << 16)
    End Function

    Private Shared Function DateTimeValue(b As Byte()) As String
        Dim days As Integer = BitConverter.ToInt32(b, 0)
        Dim ticks As UInteger = BitConverter.ToUInt32(b, 4)
        Return Iso(New DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(ticks * 10.0 / 3.0))
    End Function
End Class

''' <summary>Builds a TDS token stream.</summary>
Public Class TokenWriter
    Private ReadOnly ms As New MemoryStream()
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(ms.Length)
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function

    Public Sub Byte1(b As Integer)
        ms.WriteByte(CByte(b))
    End Sub

    Public Sub Bytes(b As Byte())
        ms.Write(b, 0, b.Length)
    End Sub

    Public Sub Word(v As Integer)
        Bytes(BitConverter.GetBytes(CUShort(v)))
    End Sub

    Public Sub Int(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub BVarChar(s As String)
        Byte1(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Dim e As New TokenWriter()
        e.Byte1(type) : e.BVarChar(newValue) : e.BVarChar(oldValue)
        Byte1(&HE3) : Word(e.Length) : Bytes(e.ToArray())
    End Sub

    Public Sub Done(status As Integer, curCmd As Integer, rows As Long, token As Byte)
        Byte1(token) : Word(status) : Word(curCmd) : Bytes(BitConverter.GetBytes(rows))
    End Sub

    Public Sub ErrorToken(number As Integer, state As Integer, severity As Integer, message As String)
        Dim e As New TokenWriter()
        e.Int(number) : e.Byte1(state) : e.Byte1(severity)
        e.Word(message.Length) : e.Bytes(Encoding.Unicode.GetBytes(message))
        ' The server name is always localhost and the line number always 1, where SQL Server
        ' reports its own name and the line of the failing statement.
        e.BVarChar("localhost") : e.BVarChar("") : e.Int(1)
        Byte1(&HAA) : Word(e.Length) : Bytes(e.ToArray())
    End Sub

    Private Enum Kind
        Int4
        Int8
        Bit
        Float
        DateTime
        Binary
        Text
    End Enum

    ''' <summary>Writes the column metadata and every row of a result, read whole first. Returns the row count.</summary>
    Public Function ResultSet(rdr As SqliteDataReader) As Integer
        Dim n As Integer = rdr.FieldCount
        Dim rows As New List(Of Object())
        Do While rdr.Read()
            Dim row(n - 1) As Object
            For i As Integer = 0 To n - 1
                row(i) = rdr.GetValue(i)
            Next
            rows.Add(row)
        Loop
        Dim kinds(n - 1) As Kind
        For i As Integer = 0 To n - 1
            kinds(i) = KindOf(rdr.GetDataTypeName(i), rows, i)
        Next
        Byte1(&H81) : Word(n)
        For i As Integer = 0 To n - 1
            Int(0) : Word(1)
            ' Columns are reported with a narrower set of types than they were declared with:
            ' smallint and tinyint as int, decimal and money as float, date as datetime and every
            ' text type as nvarchar(max). SqlClient therefore hands back Int32, Double, DateTime
            ' with a time part and String values where SQL Server would give the declared types.
            Select Case kinds(i)
                Case Kind.Int4 : Byte1(&H26) : Byte1(4)
                Case Kind.Int8 : Byte1(&H26) : Byte1(8)
                Case Kind.Bit : Byte1(&H68) : Byte1(1)
                Case Kind.Float : Byte1(&H6D) : Byte1(8)
                Case Kind.DateTime : Byte1(&H6F) : Byte1(8)
                Case Kind.Binary : Byte1(&HA5) : Word(&HFFFF)
                Case Else : Byte1(&HE7) : Word(&HFFFF) : Bytes(Collation)
            End Select
            BVarChar(rdr.GetName(i))
        Next
        For Each row As Object() In rows
            Byte1(&HD1)
            For i As Integer = 0 To n - 1
                WriteValue(kinds(i), row(i))
            Next
        Next
        Return rows.Count
    End Function

    Private Shared Function KindOf(declared As String, rows As List(Of Object()), i As Integer) As Kind
        Dim t As String = If(declared, "").ToLowerInvariant()
        If t.StartsWith("tsql_") Then t = t.Substring(5)
        If t.StartsWith("bigint") Then Return Kind.Int8
        If t.StartsWith("int") OrElse t.StartsWith("smallint") OrElse t.StartsWith("tinyint") OrElse t = "integer" Then Return Kind.Int4
        If t.StartsWith("bit") Then Return Kind.Bit
        If t.StartsWith("float") OrElse t.StartsWith("real") OrElse t.StartsWith("decimal") OrElse t.StartsWith("numeric") OrElse t.StartsWith("money") Then Return Kind.Float
        If t.StartsWith("datetime") OrElse t = "date" OrElse t.StartsWith("smalldatetime") Then Return Kind.DateTime
        If t.StartsWith("image") OrElse t.Contains("binary") OrElse t = "blob" Then Return Kind.Binary
        If t.Contains("char") OrElse t.Contains("text") Then Return Kind.Text
        ' An expression: the values decide.
        Dim k As Kind = Kind.Text
        For Each row As Object() In rows
            Dim v As Object = row(i)
            If TypeOf v Is Long Then
                If k <> Kind.Int8 Then k = If(CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue, Kind.Int8, Kind.Int4)
            ElseIf TypeOf v Is Double Then
                Return Kind.Float
            ElseIf TypeOf v Is Byte() Then
                Return Kind.Binary
            ElseIf TypeOf v Is String Then
                Return Kind.Text
            End If
        Next
        Return k
    End Function

    Private Sub WriteValue(k As Kind, v As Object)
        If v Is Nothing OrElse v Is DBNull.Value Then
            Select Case k
                Case Kind.Binary, Kind.Text : Bytes(BitConverter.GetBytes(&HFFFFFFFFFFFFFFFFUL))
                Case Else : Byte1(0)
            End Select
            Return
        End If
        Try
            Select Case k
                Case Kind.Int4 : Dim x As Integer = Convert.ToInt32(v, CultureInfo.InvariantCulture) : Byte1(4) : Int(x)
                Case Kind.Int8 : Dim x As Long = Convert.ToInt64(v, CultureInfo.InvariantCulture) : Byte1(8) : Bytes(BitConverter.GetBytes(x))
                Case Kind.Bit : Dim x As Boolean = Truth(v) : Byte1(1) : Byte1(If(x, 1, 0))
                Case Kind.Float : Dim x As Double = Convert.ToDouble(v, CultureInfo.InvariantCulture) : Byte1(8) : Bytes(BitConverter.GetBytes(x))
                Case Kind.DateTime
                    Dim d As DateTime
                    If Not ToDate(v, d) Then Throw New FormatException()
                    Dim days As Integer = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                    Dim ticks As UInteger = CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                    Byte1(8) : Int(days) : Bytes(BitConverter.GetBytes(ticks))
                Case Kind.Binary : Plp(If(TypeOf v Is Byte(), CType(v, Byte()), Encoding.UTF8.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))))
                Case Else
                    Dim s As String = If(TypeOf v Is Byte(), Encoding.UTF8.GetString(CType(v, Byte())), Convert.ToString(v, CultureInfo.InvariantCulture))
                    Plp(Encoding.Unicode.GetBytes(s))
            End Select
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            ' A stored value that the declared type cannot hold reads as NULL.
            Byte1(0)
        End Try
    End Sub

    Private Shared Function Truth(v As Object) As Boolean
        If TypeOf v Is String Then
            Dim s As String = CStr(v).Trim().ToLowerInvariant()
            Return s = "1" OrElse s = "true" OrElse s = "yes"
        End If
        Return Convert.ToDouble(v, CultureInfo.InvariantCulture) <> 0
    End Function

    Private Sub Plp(b As Byte())
        Bytes(BitConverter.GetBytes(CULng(b.Length)))
        If b.Length > 0 Then Int(b.Length) : Bytes(b)
        Int(0)
    End Sub
End Class
