' Stand-in SQL Server: a small TDS listener handing each statement to PostgreSQL.
' Session: one client connection speaking TDS 7.4 (as System.Data.SqlClient does) and its own
' PostgreSQL connection. Requests are read whole, answers are built in a buffer and sent in packets.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Class Session
    ReadOnly client As TcpClient, net As NetworkStream, spid As Integer
    ReadOnly buf As New MemoryStream, w As BinaryWriter
    Dim pg As NpgsqlConnection
    Dim packetSize As Integer = 4096
    Dim tranId, tranCount As Long     ' descriptor of the open transaction (0: none); descriptors given out so far
    Dim m As Byte(), p As Integer     ' the request being read and the read position in it
    ' Polish_CI_AS (code page 1250): the collation sent to the client for NVARCHAR and session default.
    Shared ReadOnly Collation As Byte() = {&H15, &H4, &HD0, 0, 0}
    Shared ReadOnly None As Byte() = {}
    Shared ReadOnly Trace As Boolean = Environment.GetEnvironmentVariable("JK_SQL_TRACE") = "1"   ' log each statement

    Sub New(c As TcpClient, id As Integer)
        client = c : net = c.GetStream() : spid = id : w = New BinaryWriter(buf)
        c.NoDelay = True
    End Sub

    Sub Run()
        Try
            Dim type, status As Integer
            While ReadMessage(type, status)
                If (status And 2) <> 0 Then Continue While        ' the client cancelled this message
                Try
                    If (status And 8) <> 0 Then                     ' reset connection (pooled reuse)
                        If tranId <> 0 Then tranId = 0 : Exec("ROLLBACK")
                        EnvChange(18, None, None)
                    End If
                    p = 0
                    Select Case type
                        Case &H12 : PreLogin()
                        Case &H10
                            If Not Login() Then Flush() : Exit While
                        Case 1 : Batch()
                        Case 3 : Rpc()
                        Case &HE : TranManager()
                        Case 6 : Done(&HFD, &H20, 0, 0)               ' attention: acknowledge it
                        Case Else : Throw New NotSupportedException($"TDS packet type {type}")
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    Console.WriteLine($"[{spid}] {ex}")
                    ErrorToken(50000, 1, 16, ex.Message)
                    Done(&HFD, 2, 0, 0)
                End Try
                Flush()
                ' PostgreSQL gone (server stopped, database dropped): end the client's connection as well.
                If pg IsNot Nothing AndAlso pg.State <> Data.ConnectionState.Open Then Exit While
            End While
        Catch ex As Exception
            Console.WriteLine($"[{spid}] connection ended: {ex.Message}")
        Finally
            pg?.Dispose() : client.Dispose()
        End Try
    End Sub

    ' ---- packets ----

    ''' <summary>Reads one request (packets up to end-of-message) into m; False when the client has gone.</summary>
    Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Boolean
        Dim ms As New MemoryStream, h(7) As Byte
        status = 0
        Do
            If Not ReadFull(h, 8) Then Return False
            type = h(0) : status = status Or h(1)
            Dim len = (CInt(h(2)) << 8 Or h(3)) - 8
            Dim d(len - 1) As Byte
            If Not ReadFull(d, len) Then Return False
            ms.Write(d, 0, len)
        Loop Until (h(1) And 1) <> 0
        m = ms.ToArray()
        Return True
    End Function

    Function ReadFull(b As Byte(), n As Integer) As Boolean
        Dim got = 0
        While got < n
            Dim k = net.Read(b, got, n - got)
            If k = 0 Then Return False
            got += k
        End While
        Return True
    End Function

    ''' <summary>Sends the buffered answer as tabular-result packets of the negotiated size.</summary>
    Sub Flush()
        Dim data = buf.ToArray(), pos = 0, id = 1, outp As New MemoryStream
        buf.SetLength(0)
        While pos < data.Length
            Dim n = Math.Min(packetSize - 8, data.Length - pos)
            Dim eom = If(pos + n = data.Length, 1, 0)
            outp.Write(New Byte() {4, CByte(eom), CByte((n + 8) >> 8), CByte((n + 8) And 255),
                                   CByte(spid >> 8), CByte(spid And 255), CByte(id And 255), 0}, 0, 8)
            outp.Write(data, pos, n)
            pos += n : id += 1
        End While
        If outp.Length > 0 Then net.Write(outp.ToArray(), 0, CInt(outp.Length))
    End Sub

    ' ---- token writing ----
    Sub B(x As Integer)
        w.Write(CByte(x))
    End Sub
    Sub U16(x As Integer)
        w.Write(CUShort(x))
    End Sub
    Sub I32(x As Integer)
        w.Write(x)
    End Sub
    Sub BVar(s As String)
        B(s.Length) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Sub Done(token As Integer, status As Integer, cmd As Integer, count As Long)
        B(token) : U16(status) : U16(cmd) : w.Write(count)
    End Sub

    ''' <summary>ENVCHANGE; chars: the values are UCS-2 strings, whose lengths count characters.</summary>
    Sub EnvChange(type As Integer, nw As Byte(), old As Byte(), Optional chars As Boolean = False)
        Dim d = If(chars, 2, 1)
        B(&HE3) : U16(3 + nw.Length + old.Length) : B(type)
        B(nw.Length \ d) : w.Write(nw) : B(old.Length \ d) : w.Write(old)
    End Sub

    Sub ErrorToken(number As Integer, state As Integer, cls As Integer, msg As String)
        Const srv = "JK"
        B(&HAA) : U16(14 + 2 * msg.Length + 2 * srv.Length + 1)
        I32(number) : B(state) : B(cls)
        U16(msg.Length) : w.Write(Encoding.Unicode.GetBytes(msg)) : BVar(srv) : BVar("") : I32(1)
    End Sub

    ''' <summary>PLP value (NVARCHAR(MAX) / VARBINARY(MAX)): total length, one chunk, terminator.</summary>
    Sub Plp(b As Byte())
        w.Write(CLng(b.Length))
        If b.Length > 0 Then I32(b.Length) : w.Write(b)
        I32(0)
    End Sub

    ' ---- request reading (m at position p) ----
    Function RB() As Integer
        p += 1
        Return m(p - 1)
    End Function
    Function RU16() As Integer
        p += 2
        Return BitConverter.ToUInt16(m, p - 2)
    End Function
    Function RI32() As Integer
        p += 4
        Return BitConverter.ToInt32(m, p - 4)
    End Function
    Function RStr(n As Integer) As String
        p += 2 * n
        Return Encoding.Unicode.GetString(m, p - 2 * n, 2 * n)
    End Function
    Function RBytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Buffer.BlockCopy(m, p, b, 0, n) : p += n
        Return b
    End Function

    ' ---- requests ----

    ''' <summary>PRELOGIN answer: VERSION, ENCRYPTION = not supported (no TLS), INSTOPT, THREADID, MARS off.</summary>
    Sub PreLogin()
        Dim opts = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim off = opts.Length * 5 + 1
        For i = 0 To opts.Length - 1
            B(i) : B(off >> 8) : B(off And 255) : B(0) : B(opts(i).Length) : off += opts(i).Length
        Next
        B(&HFF)
        For Each o In opts : w.Write(o) : Next
    End Sub

    ''' <summary>LOGIN7: opens the PostgreSQL database named like the requested one; False if it can't.</summary>
    Function Login() As Boolean
        Dim str = Function(off As Integer) Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, off), 2 * BitConverter.ToUInt16(m, off + 2))
        Dim user = str(40), db = str(68), size = BitConverter.ToInt32(m, 8)
        If size < 512 OrElse size > 32767 Then size = 4096
        Try
            pg = New NpgsqlConnection(New NpgsqlConnectionStringBuilder(PgConn) With {.Database = If(db = "", "postgres", db), .Pooling = False}.ConnectionString)
            pg.Open()
        Catch ex As Exception
            Dim missing = TypeOf ex Is PostgresException AndAlso CType(ex, PostgresException).SqlState = "3D000"
            ErrorToken(If(missing, 4060, 18456), 1, 14, If(missing, $"Cannot open database ""{db}"" requested by the login. The login failed.", $"Login failed for user '{user}'. {ex.Message}"))
            Done(&HFD, 2, 0, 0)
            Return False
        End Try
        EnvChange(1, Encoding.Unicode.GetBytes(db), Encoding.Unicode.GetBytes("master"), True)
        EnvChange(7, Collation, None)
        EnvChange(4, Encoding.Unicode.GetBytes(size.ToString()), Encoding.Unicode.GetBytes("4096"), True)
        Const prog = "Microsoft SQL Server"
        B(&HAD) : U16(10 + 2 * prog.Length) : B(1) : w.Write(New Byte() {&H74, 0, 0, 4})   ' LOGINACK, TDS 7.4
        BVar(prog) : w.Write(New Byte() {15, 0, 7, &HD0})
        Done(&HFD, 0, 0, 0)
        Flush()
        packetSize = size
        Return True
    End Function

    ''' <summary>SQL batch: ALL_HEADERS, then the statement text, given to PostgreSQL as it is.</summary>
    Sub Batch()
        p = RI32()
        Dim sql = RStr((m.Length - p) \ 2)
        Execute(sql, Nothing, &HFD)
    End Sub

    ''' <summary>RPC request(s): only sp_executesql (statement, declarations, parameter values).</summary>
    Sub Rpc()
        p = RI32()
        Do
            Dim len = RU16()
            Dim proc = If(len = &HFFFF, "#" & RU16(), RStr(len))
            RU16()                                                   ' option flags
            Dim args As New List(Of (Name As String, Value As Object))
            While p < m.Length AndAlso m(p) < &H80                   ' &H80/&HFE/&HFF: next RPC in the batch
                Dim name = RStr(RB())
                RB()                                                 ' status flags (output etc.)
                args.Add((name, RValue()))
            End While
            Dim last = p >= m.Length
            If Not last Then p += 1
            Dim ok = False
            If (proc = "#10" OrElse proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)) AndAlso args.Count > 0 Then
                Dim ps As New List(Of NpgsqlParameter)
                For i = 2 To args.Count - 1
                    ' Strings and NULLs go as "unknown", so PostgreSQL infers their type from the statement
                    ' as for a literal (SQL Server converts them implicitly); other values keep their type.
                    Dim v = args(i).Value
                    ps.Add(If(v Is DBNull.Value OrElse TypeOf v Is String,
                              New NpgsqlParameter(args(i).Name, NpgsqlDbType.Unknown) With {.Value = v},
                              New NpgsqlParameter(args(i).Name, v)))
                Next
                ok = Execute(CStr(args(0).Value), ps, &HFF)
            Else
                ErrorToken(2812, 1, 16, $"Could not find stored procedure '{proc}'. The stand-in runs only sp_executesql.")
            End If
            B(&H79) : I32(If(ok, 0, 1))                              ' RETURNSTATUS
            Done(&HFE, If(last, 0, 1) Or If(ok, 0, 2), 0, 0)
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>Reads an RPC parameter's TYPE_INFO and value; NULL gives DBNull.</summary>
    Function RValue() As Object
        Dim t = RB(), n As Integer
        Select Case t
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24                 ' INTN BITN FLTN DATETIMN MONEYN GUID
                RB() : n = RB()
                If n = 0 Then Return DBNull.Value
                Dim b = RBytes(n)
                Select Case t
                    Case &H26
                        If n = 1 Then Return CShort(b(0))
                        If n = 2 Then Return BitConverter.ToInt16(b, 0)
                        If n = 4 Then Return BitConverter.ToInt32(b, 0)
                        Return BitConverter.ToInt64(b, 0)
                    Case &H68 : Return b(0) <> 0
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6F                                        ' days since 1900 + 1/300 s, or days + minutes
                        If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddTicks(CLng(BitConverter.ToUInt32(b, 4) * 100000.0 / 3))
                    Case &H6E : Return If(n = 4, BitConverter.ToInt32(b, 0), CLng(BitConverter.ToInt32(b, 0)) << 32 Or BitConverter.ToUInt32(b, 4)) / 10000D
                    Case Else : Return New Guid(b)
                End Select
            Case &H6A, &H6C                                          ' DECIMALN NUMERICN: size, precision, scale
                RB() : RB()
                Dim sc = RB()
                n = RB()
                If n = 0 Then Return DBNull.Value
                Dim neg = RB() = 0, b(15) As Byte
                Array.Copy(RBytes(n - 1), b, n - 1)
                Return New Decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), neg, CByte(sc))
            Case &H28                                                ' DATEN: days since 0001-01-01
                If RB() = 0 Then Return DBNull.Value
                Return DateTime.MinValue.AddDays(Int3(RBytes(3), 0))
            Case &H29, &H2A, &H2B                                    ' TIMEN DATETIME2N DATETIMEOFFSETN: scale
                Dim sc = RB()
                n = RB()
                If n = 0 Then Return DBNull.Value
                Dim b = RBytes(n), tl = If(sc <= 2, 3, If(sc <= 4, 4, 5)), tb(7) As Byte
                Array.Copy(b, tb, tl)
                Dim ticks = BitConverter.ToInt64(tb, 0) * CLng(Math.Pow(10, 7 - sc))
                If t = &H29 Then Return New TimeSpan(ticks)
                Dim d = DateTime.MinValue.AddDays(Int3(b, tl)).AddTicks(ticks)
                Return If(t = &H2A, d, DateTime.SpecifyKind(d, DateTimeKind.Utc))   ' offset type: value is UTC
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD                 ' (N)VARCHAR (N)CHAR VARBINARY BINARY
                Dim max = RU16()
                If t <> &HA5 AndAlso t <> &HAD Then p += 5           ' collation
                If max = &HFFFF Then Return Decode(t, RPlp())        ' (MAX): PLP
                n = RU16()
                Return Decode(t, If(n = &HFFFF, Nothing, RBytes(n)))
            Case &H63, &H23, &H22                                    ' NTEXT TEXT IMAGE
                RI32()
                If t <> &H22 Then p += 5
                n = RI32()
                Return Decode(t, If(n = -1, Nothing, RBytes(n)))
        End Select
        Throw New NotSupportedException($"The stand-in does not take parameters of TDS type 0x{t:X2}.")
    End Function

    Shared Function Int3(b As Byte(), i As Integer) As Integer
        Return CInt(b(i)) Or CInt(b(i + 1)) << 8 Or CInt(b(i + 2)) << 16
    End Function

    Function RPlp() As Byte()
        p += 8
        If BitConverter.ToInt64(m, p - 8) = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = RI32()
            If n = 0 Then Return ms.ToArray()
            ms.Write(m, p, n) : p += n
        Loop
    End Function

    Shared Function Decode(t As Integer, b As Byte()) As Object
        If b Is Nothing Then Return DBNull.Value
        If t = &HE7 OrElse t = &HEF OrElse t = &H63 Then Return Encoding.Unicode.GetString(b)
        If t = &HA7 OrElse t = &HAF OrElse t = &H23 Then Return Encoding.GetEncoding(1250).GetString(b)
        Return b
    End Function

    ''' <summary>Transaction manager request: begin, commit, rollback (to a savepoint), save.
    ''' SqlClient gives the names' lengths in bytes, not characters.</summary>
    Sub TranManager()
        p = RI32()
        Dim req = RU16()
        Select Case req
            Case 5 : BeginTran()
            Case 7, 8                                                ' name, flags (bit 1: begin a new one)
                Dim name = RStr(RB() \ 2)
                If req = 8 AndAlso name <> "" Then
                    Exec($"ROLLBACK TO SAVEPOINT ""{name}""")
                Else
                    Dim old = tranId
                    tranId = 0
                    Try
                        Exec(If(req = 7, "COMMIT", "ROLLBACK"))
                    Finally
                        EnvChange(If(req = 7, 9, 10), None, BitConverter.GetBytes(old))
                    End Try
                    If (RB() And 1) <> 0 Then BeginTran()
                End If
            Case 9 : Exec($"SAVEPOINT ""{RStr(RB() \ 2)}""")
            Case Else : Throw New NotSupportedException($"transaction request {req}")
        End Select
        Done(&HFD, 0, 0, 0)
    End Sub

    Sub BeginTran()
        Dim iso = RB()
        RStr(RB() \ 2)
        Dim levels = {"", " ISOLATION LEVEL READ UNCOMMITTED", " ISOLATION LEVEL READ COMMITTED", " ISOLATION LEVEL REPEATABLE READ", " ISOLATION LEVEL SERIALIZABLE", " ISOLATION LEVEL REPEATABLE READ"}
        Exec("BEGIN" & levels(If(iso < levels.Length, iso, 0)))
        tranCount += 1 : tranId = tranCount
        EnvChange(8, BitConverter.GetBytes(tranId), None)          ' the descriptor SqlClient sends back later
    End Sub

    Sub Exec(sql As String)
        Using c As New NpgsqlCommand(sql, pg)
            c.ExecuteNonQuery()
        End Using
    End Sub

    ' ---- running statements ----

    ''' <summary>Runs sql on PostgreSQL, writes its result sets and row count ending in doneTok (DONE, or
    ''' DONEINPROC in sp_executesql); a failure becomes an ERROR token. True when it succeeded.</summary>
    Function Execute(sql As String, ps As List(Of NpgsqlParameter), doneTok As Integer) As Boolean
        ' SqlClient wraps statements in "SET FMTONLY ON; ... SET NO_BROWSETABLE OFF;" for schema and key
        ' info (FillSchema); PostgreSQL knows none of that, so it is cut out and the statement runs as usual.
        sql = Regex.Replace(sql, "\bSET\s+(FMTONLY|NO_BROWSETABLE)\s+(ON|OFF)\b\s*;?", "", RegexOptions.IgnoreCase)
        If Trace Then Console.WriteLine($"[{spid}] {sql}")
        If sql.Trim() = "" Then
            Done(doneTok, 0, 0, 0)
            Return True
        End If
        Dim names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        AddNames(names, sql)
        ' In a transaction each statement gets a savepoint, so that (as in SQL Server) an error undoes
        ' only that statement and the transaction stays usable.
        Dim sp = tranId <> 0
        Try
            If sp Then Exec("SAVEPOINT jk_stmt")
            Using cmd As New NpgsqlCommand(sql, pg)
                If ps IsNot Nothing Then cmd.Parameters.AddRange(ps.ToArray())
                Using r = cmd.ExecuteReader()
                    Do
                        If r.FieldCount > 0 Then WriteResult(r, names, doneTok)
                    Loop While r.NextResult()
                    Dim n = r.RecordsAffected
                    Done(doneTok, If(n >= 0, &H10, 0), &HC3, Math.Max(n, 0))
                End Using
            End Using
            If sp Then Exec("RELEASE SAVEPOINT jk_stmt")
            Return True
        Catch ex As Exception When TypeOf ex IsNot IOException
            If sp Then
                Try
                    Exec("ROLLBACK TO SAVEPOINT jk_stmt")
                Catch
                End Try
            End If
            Dim pe = TryCast(ex, PostgresException)
            ErrorToken(If(pe Is Nothing, 50000, ErrorNumber(pe.SqlState)), 1, 16, If(pe?.MessageText, ex.Message))
            Done(doneTok, 2, 0, 0)
            Return False
        End Try
    End Function

    ''' <summary>SQL Server's number for some PostgreSQL errors (programs may test SqlException.Number).</summary>
    Shared Function ErrorNumber(state As String) As Integer
        Select Case state
            Case "23505" : Return 2627     ' unique violation
            Case "23503" : Return 547      ' foreign key
            Case "23502" : Return 515      ' NULL into NOT NULL
            Case "42P01" : Return 208      ' invalid object name
            Case "42703" : Return 207      ' invalid column name
            Case "22012" : Return 8134     ' divide by zero
            Case "40P01" : Return 1205     ' deadlock
            Case Else : Return 50000
        End Select
    End Function

    ''' <summary>One result set: COLMETADATA, ROWs, DONE with the row count. The rows are read first,
    ''' so that the decimal scale can follow the data when the column type does not declare one.</summary>
    Sub WriteResult(r As NpgsqlDataReader, names As Dictionary(Of String, String), doneTok As Integer)
        Dim n = r.FieldCount, rows As New List(Of Object())
        While r.Read()
            Dim v(n - 1) As Object
            r.GetValues(v)
            rows.Add(v)
        End While
        ' Kinds: I int, L bigint, B bit, F float, D decimal, T datetime2, G uniqueidentifier, X varbinary, S nvarchar.
        Dim kind(n - 1) As Char, scale(n - 1) As Integer
        B(&H81) : U16(n)
        For i = 0 To n - 1
            Dim t = r.GetFieldType(i)
            Select Case Type.GetTypeCode(t)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32 : kind(i) = "I"c
                Case TypeCode.Int64, TypeCode.UInt32 : kind(i) = "L"c
                Case TypeCode.Boolean : kind(i) = "B"c
                Case TypeCode.Single, TypeCode.Double : kind(i) = "F"c
                Case TypeCode.Decimal : kind(i) = "D"c
                Case TypeCode.DateTime : kind(i) = "T"c
                Case Else
                    kind(i) = If(t Is GetType(Guid), "G"c, If(t Is GetType(Byte()), "X"c, If(t Is GetType(DateOnly), "T"c, "S"c)))
            End Select
            I32(0) : U16(1)                                          ' user type; flags: nullable
            Select Case kind(i)
                Case "I"c : B(&H26) : B(4)
                Case "L"c : B(&H26) : B(8)
                Case "B"c : B(&H68) : B(1)
                Case "F"c : B(&H6D) : B(8)
                Case "D"c
                    ' numeric(p,s) gives s; bare numeric: the largest scale found in the data.
                    Dim dm = Regex.Match(r.GetDataTypeName(i), "\(\d+,\s*(\d+)\)")
                    If dm.Success Then
                        scale(i) = CInt(dm.Groups(1).Value)
                    Else
                        For Each v In rows
                            If v(i) IsNot DBNull.Value Then scale(i) = Math.Max(scale(i), (Decimal.GetBits(CDec(v(i)))(3) >> 16) And 255)
                        Next
                    End If
                    B(&H6A) : B(17) : B(38) : B(scale(i))
                Case "T"c : B(&H2A) : B(7)
                Case "G"c : B(&H24) : B(16)
                Case "X"c : B(&HA5) : U16(&HFFFF)
                Case Else : B(&HE7) : U16(&HFFFF) : w.Write(Collation)
            End Select
            ' The name as the statement or else the seed spells it (PostgreSQL folds it to lower case).
            Dim pgName = r.GetName(i), name As String = Nothing
            If pgName = "?column?" Then
                name = ""
            ElseIf Not names.TryGetValue(pgName, name) AndAlso Not SeedNames.TryGetValue(pgName, name) Then
                name = pgName
            End If
            BVar(name)
        Next
        For Each v In rows
            B(&HD1)
            For i = 0 To n - 1
                Dim x = v(i)
                If x Is DBNull.Value Then
                    If kind(i) = "X"c OrElse kind(i) = "S"c Then w.Write(-1L) Else B(0)
                    Continue For
                End If
                Select Case kind(i)
                    Case "I"c : B(4) : I32(Convert.ToInt32(x))
                    Case "L"c : B(8) : w.Write(Convert.ToInt64(x))
                    Case "B"c : B(1) : B(If(CBool(x), 1, 0))
                    Case "F"c : B(8) : w.Write(Convert.ToDouble(x))
                    Case "D"c                                        ' sign, 16-byte magnitude scaled by 10^scale
                        Dim d = CDec(x)
                        Dim mag = BigInteger.Parse(Math.Abs(d).ToString("F" & scale(i), CultureInfo.InvariantCulture).Replace(".", ""))
                        Dim bytes = mag.ToByteArray()
                        ReDim Preserve bytes(15)
                        B(17) : B(If(d < 0, 0, 1)) : w.Write(bytes)
                    Case "T"c                                        ' time (100 ns units, 5 bytes), days since 0001-01-01 (3 bytes)
                        Dim d = If(TypeOf x Is DateOnly, DirectCast(x, DateOnly).ToDateTime(TimeOnly.MinValue), CDate(x))
                        If d.Kind = DateTimeKind.Utc Then d = d.ToLocalTime()
                        B(8) : w.Write(BitConverter.GetBytes(d.TimeOfDay.Ticks), 0, 5)
                        w.Write(BitConverter.GetBytes((d.Date - DateTime.MinValue).Days), 0, 3)
                    Case "G"c : B(16) : w.Write(DirectCast(x, Guid).ToByteArray())
                    Case "X"c : Plp(DirectCast(x, Byte()))
                    Case Else : Plp(Encoding.Unicode.GetBytes(Convert.ToString(x, CultureInfo.InvariantCulture)))
                End Select
            Next
        Next
        Done(doneTok, &H11, &HC1, rows.Count)                      ' more, count; command SELECT
    End Sub
End Class
