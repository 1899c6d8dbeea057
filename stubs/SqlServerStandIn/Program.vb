' Stand-in for SQL Server, for development and tests only. It listens for TDS (SQL Server's
' wire protocol) on 127.0.0.1 and hands each statement, unchanged, to PostgreSQL through
' Npgsql. It is not a SQL Server: it speaks just enough TDS 7.4 for Mono's
' System.Data.SqlClient (PRELOGIN, LOGIN7, SQL batches, RPC sp_executesql with parameters,
' begin/commit/rollback requests, results, errors, the pooled-connection reset bit).
' No TLS, no MARS, and any login is accepted.
' Settings: TDS_PORT (default 14330) and PG_CONNECTION (an Npgsql connection string).
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Npgsql
Imports NpgsqlTypes

Module Program
    Friend PgConnectionString As String

    ' T-SQL functions the SQL of the web part uses and PostgreSQL lacks. isnull takes
    ' anycompatible so that IsNull(intcol, 0), IsNull(numericcol, 0), IsNull(textcol, '0') and
    ' IsNull((Select Min(..)), '2') all resolve; an isnull(anyelement, anyelement) beside it
    ' would make every call ambiguous, so it is dropped. STR(x [, length [, decimals]])
    ' rounds and pads on the left to 10 characters, or gives '*'s when the number is too long.
    ' + between strings concatenates (NULL + 'x' is NULL, as in T-SQL).
    Const HelperSql As String = "
DROP FUNCTION IF EXISTS isnull(anyelement, anyelement);
CREATE OR REPLACE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible
  LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION str(double precision, integer DEFAULT 10, integer DEFAULT 0) RETURNS text
  LANGUAGE sql IMMUTABLE AS
  $$SELECT CASE WHEN length(s) > $2 THEN repeat('*', $2) ELSE lpad(s, $2) END
    FROM (SELECT round($1::numeric, $3)::text AS s) AS x$$;
CREATE OR REPLACE FUNCTION str(numeric, integer DEFAULT 10, integer DEFAULT 0) RETURNS text
  LANGUAGE sql IMMUTABLE AS
  $$SELECT CASE WHEN length(s) > $2 THEN repeat('*', $2) ELSE lpad(s, $2) END
    FROM (SELECT round($1, $3)::text AS s) AS x$$;
CREATE OR REPLACE FUNCTION tsql_add_text(text, text) RETURNS text
  LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
DO $$BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+'
                 AND oprleft = 'text'::regtype AND oprright = 'text'::regtype) THEN
    CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql_add_text);
  END IF;
END$$;"

    Sub Main()
        Dim portText = Environment.GetEnvironmentVariable("TDS_PORT")
        Dim port = If(String.IsNullOrEmpty(portText), 14330, CInt(portText))
        PgConnectionString = Environment.GetEnvironmentVariable("PG_CONNECTION")
        If String.IsNullOrEmpty(PgConnectionString) Then PgConnectionString = "Host=127.0.0.1;Port=54329;Username=postgres;Database=offset"
        CreateHelpers()
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Dim spid = 50
        Do
            Dim client = listener.AcceptTcpClient()
            spid = If(spid >= 30000, 51, spid + 1)
            Dim session As New TdsSession(client, spid)
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    ' PostgreSQL may still be starting: try for up to 30 seconds.
    Sub CreateHelpers()
        For attempt = 1 To 30
            Try
                Using cn As New NpgsqlConnection(PgConnectionString)
                    cn.Open()
                    Using cmd As New NpgsqlCommand(HelperSql, cn)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                Return
            Catch ex As Exception When attempt < 30
                Thread.Sleep(1000)
            End Try
        Next
    End Sub
End Module

' One client connection: its own NpgsqlConnection and at most one NpgsqlTransaction.
Class TdsSession
    ' Latin1_General CI_AS (code page 1252); string values travel as UTF-16 (NVARCHAR) anyway.
    Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    ReadOnly client As TcpClient
    ReadOnly spid As Integer
    Dim stream As NetworkStream
    Dim packetSize As Integer = 4096
    Dim pg As NpgsqlConnection
    Dim tx As NpgsqlTransaction
    Dim txCounter As Long
    Dim buf As MemoryStream
    Dim w As BinaryWriter

    Sub New(client As TcpClient, spid As Integer)
        Me.client = client
        Me.spid = spid
    End Sub

    Sub Run()
        Try
            stream = client.GetStream()
            Do
                Dim type, status As Byte
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                buf = New MemoryStream()
                w = New BinaryWriter(buf)
                Try
                    If (status And &H8) <> 0 Then
                        ' A pooled connection is being reused: the real server's reset rolls back.
                        Try
                            EndTransaction(False)
                        Catch
                        End Try
                    End If
                    Select Case type
                        Case &H12 : PreLogin()
                        Case &H10 : Login(msg)
                        Case &H1
                            Dim headers = BitConverter.ToInt32(msg, 0)
                            Execute(Encoding.Unicode.GetString(msg, headers, msg.Length - headers), Nothing, False)
                        Case &H3 : Rpc(msg)
                        Case &HE : TransactionRequest(msg)
                        Case &H6 : Done(&HFD, &H20, 0, 0) ' attention: everything was already answered
                        Case Else : Throw New NotSupportedException("TDS message type " & type & " is not supported")
                    End Select
                Catch ex As Exception
                    buf.SetLength(0)
                    ErrorToken(ex)
                    Done(&HFD, &H2, 0, 0)
                End Try
                Send()
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("connection " & spid & ": " & ex.ToString())
        Finally
            client.Dispose()
            If pg IsNot Nothing Then pg.Dispose()
        End Try
    End Sub

    ' Reads packets up to the one marked end-of-message; gives Nothing when the client has gone.
    Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream()
        Dim header(7) As Byte, first = True
        Do
            If stream.ReadAtLeast(header, 8, False) < 8 Then Return Nothing
            If first Then type = header(0) : status = header(1) : first = False
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If stream.ReadAtLeast(body, body.Length, False) < body.Length Then Return Nothing
            ms.Write(body, 0, body.Length)
        Loop While (header(1) And 1) = 0
        Return ms.ToArray()
    End Function

    ' Sends what was written to w as tabular-result packets (type 4) of the agreed size.
    Sub Send()
        w.Flush()
        Dim payload = buf.ToArray(), pos = 0, id = 1
        Do
            Dim n = Math.Min(packetSize - 8, payload.Length - pos)
            Dim last = pos + n >= payload.Length
            Dim packet(n + 7) As Byte
            packet(0) = 4 : packet(1) = If(last, 1, 0)
            packet(2) = (n + 8) >> 8 : packet(3) = (n + 8) And 255
            packet(4) = spid >> 8 : packet(5) = spid And 255 : packet(6) = id And 255
            Array.Copy(payload, pos, packet, 8, n)
            stream.Write(packet, 0, packet.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
    End Sub

    Sub PreLogin()
        ' VERSION, ENCRYPTION = 2 (not supported: the session stays in clear), INSTOPT, THREADID, MARS = 0
        Dim options As Byte()() = {New Byte() {12, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte(3) {}, New Byte() {0}}
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            w.Write(New Byte() {i, offset >> 8, offset And 255, 0, options(i).Length})
            offset += options(i).Length
        Next
        w.Write(CByte(&HFF))
        For Each value In options
            w.Write(value)
        Next
    End Sub

    Sub Login(msg As Byte())
        Dim requested = BitConverter.ToInt32(msg, 8)
        packetSize = If(requested >= 512 AndAlso requested <= 32767, requested, 4096)
        Dim database = Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, 68), BitConverter.ToUInt16(msg, 70) * 2)
        If database = "" Then database = "master"
        pg = New NpgsqlConnection(PgConnectionString)
        pg.Open()
        EnvChange(1, BStr(database), BStr("master"))
        EnvChange(7, BBin(Collation), New Byte() {0})
        EnvChange(4, BStr(packetSize.ToString()), BStr(packetSize.ToString()))
        Dim program = BStr("SqlServerStandIn")
        w.Write(CByte(&HAD)) ' LOGINACK: interface T-SQL, TDS 7.4, program name, version 12.0.2000
        w.Write(CUShort(1 + 4 + program.Length + 4))
        w.Write(New Byte() {1, &H74, 0, 0, 4})
        w.Write(program)
        w.Write(New Byte() {12, 0, 7, 208})
        Done(&HFD, 0, 0, 0)
    End Sub

    ' RPC: only sp_executesql (ProcID 10): @stmt, @params, then the parameters themselves.
    Sub Rpc(msg As Byte())
        Dim r As New BinaryReader(New MemoryStream(msg))
        r.BaseStream.Position = r.ReadInt32() ' skip ALL_HEADERS
        Dim nameLength = r.ReadUInt16()
        Dim proc = If(nameLength = &HFFFF, "#" & r.ReadUInt16(), Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2)))
        If proc <> "#10" AndAlso Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Throw New NotSupportedException("only sp_executesql is supported, not " & proc)
        End If
        r.ReadUInt16() ' option flags
        Dim args As New List(Of NpgsqlParameter)
        ' Stops at the end or at a batch separator (several RPCs in one message are not supported).
        While r.BaseStream.Position < msg.Length AndAlso msg(r.BaseStream.Position) < &H80
            Dim name = ReadBStr(r)
            r.ReadByte() ' status flags; output parameters get no value back
            Dim kind As NpgsqlDbType
            Dim value = ReadValue(r, kind)
            args.Add(New NpgsqlParameter(name, kind) With {.Value = If(value, DBNull.Value)})
        End While
        Execute(CStr(args(0).Value), args.Skip(2), True)
    End Sub

    ' Reads TYPE_INFO and a value. Strings go as Unknown so that PostgreSQL casts them to the
    ' column's type ('2024/12/15' into a timestamp, '5' into an integer), as SQL Server would.
    Function ReadValue(r As BinaryReader, ByRef kind As NpgsqlDbType) As Object
        Dim t = r.ReadByte(), fixedSize = 0
        Select Case t ' fixed-length types read as their nullable form of that size
            Case &H30 : t = &H26 : fixedSize = 1 ' TINYINT
            Case &H34 : t = &H26 : fixedSize = 2 ' SMALLINT
            Case &H38 : t = &H26 : fixedSize = 4 ' INT
            Case &H7F : t = &H26 : fixedSize = 8 ' BIGINT
            Case &H32 : t = &H68 : fixedSize = 1 ' BIT
            Case &H3B : t = &H6D : fixedSize = 4 ' REAL
            Case &H3E : t = &H6D : fixedSize = 8 ' FLOAT
            Case &H7A : t = &H6E : fixedSize = 4 ' SMALLMONEY
            Case &H3C : t = &H6E : fixedSize = 8 ' MONEY
            Case &H3A : t = &H6F : fixedSize = 4 ' SMALLDATETIME
            Case &H3D : t = &H6F : fixedSize = 8 ' DATETIME
            Case &H1F : kind = NpgsqlDbType.Unknown : Return Nothing ' NULL type
        End Select
        Select Case t
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 ' INTN, BITN, FLTN, MONEYN, DATETIMN, GUID
                Dim size As Integer = If(fixedSize > 0, fixedSize, r.ReadByte())
                Select Case t
                    Case &H26 : kind = If(size <= 2, NpgsqlDbType.Smallint, If(size = 4, NpgsqlDbType.Integer, NpgsqlDbType.Bigint))
                    Case &H68 : kind = NpgsqlDbType.Unknown ' a bit goes as '1'/'0': fits boolean, integer and char columns
                    Case &H6D : kind = If(size = 4, NpgsqlDbType.Real, NpgsqlDbType.Double)
                    Case &H6E : kind = NpgsqlDbType.Numeric
                    Case &H6F : kind = NpgsqlDbType.Timestamp
                    Case Else : kind = NpgsqlDbType.Uuid
                End Select
                Dim n As Integer = If(fixedSize > 0, fixedSize, r.ReadByte())
                If n = 0 Then Return Nothing
                Select Case t
                    Case &H26
                        Select Case n
                            Case 1 : Return CShort(r.ReadByte())
                            Case 2 : Return r.ReadInt16()
                            Case 4 : Return r.ReadInt32()
                            Case Else : Return r.ReadInt64()
                        End Select
                    Case &H68 : Return If(r.ReadByte() <> 0, "1", "0")
                    Case &H6D : Return If(n = 4, CDbl(r.ReadSingle()), r.ReadDouble())
                    Case &H6E
                        If n = 4 Then Return r.ReadInt32() / 10000D
                        Dim high As Long = r.ReadInt32()
                        Return ((high << 32) Or r.ReadUInt32()) / 10000D
                    Case &H6F
                        If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
                        Dim days = r.ReadInt32()
                        Return New DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Floor(r.ReadUInt32() / 0.3 + 0.5))
                    Case Else : Return New Guid(r.ReadBytes(16))
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                r.ReadByte() : r.ReadByte() ' length, precision
                Dim scale = r.ReadByte()
                kind = NpgsqlDbType.Numeric
                Dim n = r.ReadByte()
                If n = 0 Then Return Nothing
                Dim positive = r.ReadByte() = 1
                Dim magnitude(15) As Byte
                r.ReadBytes(n - 1).CopyTo(magnitude, 0)
                Return New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), Not positive, scale)
            Case &H28, &H29, &H2A ' DATE, TIME, DATETIME2
                Dim scale = If(t = &H28, 7, r.ReadByte())
                kind = If(t = &H29, NpgsqlDbType.Time, If(t = &H28, NpgsqlDbType.Date, NpgsqlDbType.Timestamp))
                Dim n = r.ReadByte()
                If n = 0 Then Return Nothing
                Dim parts = r.ReadBytes(n), dateBytes = If(t = &H29, 0, 3), ticks As Long = 0
                For i = n - dateBytes - 1 To 0 Step -1
                    ticks = ticks * 256 + parts(i)
                Next
                ticks *= CLng(Math.Pow(10, 7 - scale))
                If t = &H29 Then Return New TimeSpan(ticks)
                Dim days = parts(n - 3) + parts(n - 2) * 256 + parts(n - 1) * 65536
                Return New DateTime(1, 1, 1).AddDays(days).AddTicks(ticks)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD ' VARCHAR, CHAR, NVARCHAR, NCHAR, VARBINARY, BINARY
                Dim maxLength = r.ReadUInt16()
                Dim binary = t = &HA5 OrElse t = &HAD
                If Not binary Then r.ReadBytes(5) ' collation
                kind = If(binary, NpgsqlDbType.Bytea, NpgsqlDbType.Unknown)
                Dim payload = ReadLengthAndBytes(r, maxLength = &HFFFF)
                If payload Is Nothing Then Return Nothing
                If binary Then Return payload
                Return If(t = &HE7 OrElse t = &HEF, Encoding.Unicode, Encoding.Latin1).GetString(payload)
            Case Else
                Throw New NotSupportedException("parameter type 0x" & t.ToString("X2") & " is not supported")
        End Select
    End Function

    ' A USHORT-length value, or a PLP one (the MAX types): Nothing for NULL.
    Shared Function ReadLengthAndBytes(r As BinaryReader, plp As Boolean) As Byte()
        If Not plp Then
            Dim n = r.ReadUInt16()
            Return If(n = &HFFFF, Nothing, r.ReadBytes(n))
        End If
        If r.ReadUInt64() = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream()
        Dim chunk = r.ReadUInt32()
        While chunk > 0
            ms.Write(r.ReadBytes(chunk))
            chunk = r.ReadUInt32()
        End While
        Return ms.ToArray()
    End Function

    ' TM requests: 5 begin, 7 commit, 8 rollback; each answered with its ENVCHANGE.
    Sub TransactionRequest(msg As Byte())
        Dim r As New BinaryReader(New MemoryStream(msg))
        r.BaseStream.Position = r.ReadInt32() ' skip ALL_HEADERS
        Dim request = r.ReadUInt16()
        If request = 5 Then
            BeginTransaction(r.ReadByte())
        ElseIf request = 7 OrElse request = 8 Then
            ReadBStr(r) ' transaction name
            Dim descriptor = BBin(BitConverter.GetBytes(txCounter))
            EndTransaction(request = 7)
            EnvChange(If(request = 7, 9, 10), New Byte() {0}, descriptor)
            If r.BaseStream.Position < msg.Length AndAlso (r.ReadByte() And 1) <> 0 Then BeginTransaction(r.ReadByte())
        Else
            Throw New NotSupportedException("transaction request " & request & " is not supported")
        End If
        Done(&HFD, 0, 0, 0)
    End Sub

    Sub BeginTransaction(isolation As Byte)
        If tx Is Nothing Then
            tx = pg.BeginTransaction(If(isolation = 1, IsolationLevel.ReadUncommitted,
                                     If(isolation = 3 OrElse isolation = 5, IsolationLevel.RepeatableRead,
                                     If(isolation = 4, IsolationLevel.Serializable, IsolationLevel.ReadCommitted))))
        End If
        txCounter += 1
        EnvChange(8, BBin(BitConverter.GetBytes(txCounter)), New Byte() {0})
    End Sub

    Sub EndTransaction(commit As Boolean)
        If tx Is Nothing Then Return
        Try
            If commit Then tx.Commit() Else tx.Rollback()
        Finally
            tx.Dispose()
            tx = Nothing
        End Try
    End Sub

    ' Runs the statement text on PostgreSQL and writes its results, row counts or error.
    ' Within sp_executesql the steps end in DONEINPROC and the whole in DONEPROC.
    Sub Execute(sql As String, args As IEnumerable(Of NpgsqlParameter), isRpc As Boolean)
        Dim stepToken As Byte = If(isRpc, &HFF, &HFD)
        Dim failure As Exception = Nothing
        Try
            If pg.State <> ConnectionState.Open Then pg.Close() : pg.Open()
            Dim affected As Integer
            Using cmd As New NpgsqlCommand(sql, pg, tx)
                If args IsNot Nothing Then cmd.Parameters.AddRange(args.ToArray())
                Using reader = cmd.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then WriteResult(reader, sql, stepToken)
                    Loop While reader.NextResult()
                    affected = reader.RecordsAffected
                End Using
            End Using
            ' Rows inserted, updated or deleted: the count ExecuteNonQuery returns.
            If affected >= 0 Then Done(stepToken, &H11, &HC3, affected)
        Catch ex As Exception
            failure = ex
            ErrorToken(ex)
        End Try
        Dim status = If(failure Is Nothing, 0, 2)
        If isRpc Then
            w.Write(CByte(&H79)) : w.Write(0) ' RETURNSTATUS 0
            Done(&HFE, status, &HE0, 0)
        Else
            Done(&HFD, status, 0, 0)
        End If
    End Sub

    ' One result set: COLMETADATA, the ROWs, and a DONE with the row count. Rows are read
    ' first so that a numeric column gets the largest scale of its values.
    Sub WriteResult(reader As NpgsqlDataReader, sql As String, stepToken As Byte)
        Dim n = reader.FieldCount
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim values(n - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        End While
        Dim kinds(n - 1) As TypeCode, scales(n - 1) As Integer, isMax(n - 1) As Boolean
        w.Write(CByte(&H81))
        w.Write(CUShort(n))
        For i = 0 To n - 1
            Dim fieldType = reader.GetFieldType(i)
            kinds(i) = If(fieldType Is GetType(DateOnly), TypeCode.DateTime, Type.GetTypeCode(fieldType))
            w.Write(0) ' user type
            w.Write(CUShort(&H9)) ' flags: nullable, updatability unknown
            Select Case kinds(i)
                Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                    w.Write(New Byte() {&H26, IntSize(kinds(i))}) ' INTN
                Case TypeCode.Decimal
                    For Each row In rows
                        If TypeOf row(i) Is Decimal Then scales(i) = Math.Max(scales(i), CDec(row(i)).Scale)
                    Next
                    w.Write(New Byte() {&H6A, 17, 38, scales(i)}) ' DECIMALN(38, scale)
                Case TypeCode.Single, TypeCode.Double
                    w.Write(New Byte() {&H6D, 8}) ' FLTN
                Case TypeCode.DateTime
                    w.Write(New Byte() {&H6F, 8}) ' DATETIMN
                Case TypeCode.Boolean
                    w.Write(New Byte() {&H68, 1}) ' BITN
                Case Else ' text and anything else, as NVARCHAR(4000) or NVARCHAR(MAX) for longer values
                    kinds(i) = TypeCode.String
                    For Each row In rows
                        If Not IsDBNull(row(i)) Then row(i) = Convert.ToString(row(i), CultureInfo.InvariantCulture)
                        If Not IsDBNull(row(i)) AndAlso CStr(row(i)).Length > 4000 Then isMax(i) = True
                    Next
                    w.Write(CByte(&HE7))
                    w.Write(CUShort(If(isMax(i), &HFFFF, 8000)))
                    w.Write(Collation)
            End Select
            w.Write(BStr(SpellName(reader.GetName(i), sql)))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i = 0 To n - 1
                Dim v = row(i)
                If IsDBNull(v) Then
                    If kinds(i) <> TypeCode.String Then
                        w.Write(CByte(0))
                    ElseIf isMax(i) Then
                        w.Write(ULong.MaxValue)
                    Else
                        w.Write(CUShort(&HFFFF))
                    End If
                    Continue For
                End If
                Select Case kinds(i)
                    Case TypeCode.Int16 : w.Write(CByte(2)) : w.Write(CShort(v))
                    Case TypeCode.Int32 : w.Write(CByte(4)) : w.Write(CInt(v))
                    Case TypeCode.Int64 : w.Write(CByte(8)) : w.Write(CLng(v))
                    Case TypeCode.Decimal : WriteDecimal(CDec(v), scales(i))
                    Case TypeCode.Single, TypeCode.Double : w.Write(CByte(8)) : w.Write(CDbl(v))
                    Case TypeCode.DateTime : WriteDateTime(If(TypeOf v Is DateOnly, DirectCast(v, DateOnly).ToDateTime(TimeOnly.MinValue), v))
                    Case TypeCode.Boolean : w.Write(CByte(1)) : w.Write(CByte(If(CBool(v), 1, 0)))
                    Case Else
                        Dim bytes = Encoding.Unicode.GetBytes(CStr(v))
                        If isMax(i) Then ' PLP: total length, one chunk, terminator
                            w.Write(CULng(bytes.Length))
                            If bytes.Length > 0 Then w.Write(bytes.Length) : w.Write(bytes)
                            w.Write(0)
                        Else
                            w.Write(CUShort(bytes.Length))
                            w.Write(bytes)
                        End If
                End Select
            Next
        Next
        Done(stepToken, &H11, &HC1, rows.Count) ' more, count; SELECT
    End Sub

    Shared Function IntSize(kind As TypeCode) As Byte
        Return If(kind = TypeCode.Int16, 2, If(kind = TypeCode.Int32, 4, 8))
    End Function

    ' DECIMALN value: length 17, sign (1 = positive), 16-byte magnitude at the column's scale.
    Sub WriteDecimal(d As Decimal, scale As Integer)
        Dim bits = Decimal.GetBits(d), raw(12) As Byte
        Buffer.BlockCopy(bits, 0, raw, 0, 12)
        Dim magnitude = New BigInteger(raw) * BigInteger.Pow(10, scale - d.Scale)
        Dim bytes(15) As Byte, mb = magnitude.ToByteArray()
        Array.Copy(mb, bytes, Math.Min(16, mb.Length))
        w.Write(CByte(17))
        w.Write(CByte(If(d < 0, 0, 1)))
        w.Write(bytes)
    End Sub

    ' DATETIME value: days since 1900-01-01 and the time of day in 1/300 seconds.
    Sub WriteDateTime(value As DateTime)
        Dim days = (value.Date - New DateTime(1900, 1, 1)).Days
        Dim ticks300 = CLng(Math.Round(value.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
        If ticks300 >= 300L * 86400 Then days += 1 : ticks300 = 0
        w.Write(CByte(8))
        w.Write(days)
        w.Write(CUInt(ticks300))
    End Sub

    ' PostgreSQL folds unquoted names to lower case: give the spelling the statement used.
    Shared Function SpellName(name As String, sql As String) As String
        Dim m = Regex.Match(sql, "(?<![\w@#$])" & Regex.Escape(name) & "(?![\w@#$])", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        Return If(m.Success, m.Value, name)
    End Function

    ' ERROR token, class 16, so that SqlClient raises SqlException with PostgreSQL's message.
    Sub ErrorToken(ex As Exception)
        Dim pgError = TryCast(ex, PostgresException)
        Dim text = If(pgError IsNot Nothing, pgError.SqlState & ": " & pgError.MessageText, ex.Message)
        If text.Length > 4000 Then text = text.Substring(0, 4000)
        Dim message = Encoding.Unicode.GetBytes(text), server = BStr("SqlServerStandIn"), proc = BStr("")
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + message.Length + server.Length + proc.Length + 4))
        w.Write(50000) ' number
        w.Write(CByte(1)) ' state
        w.Write(CByte(16)) ' class
        w.Write(CUShort(text.Length))
        w.Write(message)
        w.Write(server)
        w.Write(proc)
        w.Write(1) ' line number
    End Sub

    Sub Done(token As Byte, status As Integer, command As Integer, count As Long)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(CUShort(command))
        w.Write(count)
    End Sub

    ' ENVCHANGE; new and old values come with their length byte (see BStr and BBin).
    Sub EnvChange(type As Byte, newValue As Byte(), oldValue As Byte())
        w.Write(CByte(&HE3))
        w.Write(CUShort(1 + newValue.Length + oldValue.Length))
        w.Write(type)
        w.Write(newValue)
        w.Write(oldValue)
    End Sub

    ' B_VARCHAR: length in characters, then UTF-16.
    Shared Function BStr(s As String) As Byte()
        Return New Byte() {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function

    ' B_VARBYTE: length in bytes, then the bytes.
    Shared Function BBin(b As Byte()) As Byte()
        Return New Byte() {CByte(b.Length)}.Concat(b).ToArray()
    End Function

    Shared Function ReadBStr(r As BinaryReader) As String
        Return Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
    End Function
End Class
