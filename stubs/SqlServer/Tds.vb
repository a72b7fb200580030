' Stand-in for SQL Server (stubs/SqlServer): the TDS wire protocol as Mono's managed SqlClient
' speaks it (TDS 7.x, no encryption). Requests go to an EngineSession (Engine*.vb); its answers
' go back as TDS tokens.
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Threading

''' <summary>Accepts client connections on 127.0.0.1 and serves each one on its own thread.</summary>
Public Class TdsServer
    Private ReadOnly _listener As TcpListener
    Private ReadOnly _dbPath As String
    Private ReadOnly _conns As New List(Of TdsConnection)
    Private _stopping As Boolean

    Public Sub New(dbPath As String, port As Integer)
        _dbPath = dbPath
        ' Binds to the loopback address only, so no other machine can connect; SQL Server listens
        ' on whichever addresses its configuration names.
        _listener = New TcpListener(IPAddress.Loopback, port)
    End Sub

    Public Sub Start()
        _listener.Start()
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    ''' <summary>Stops listening, closes the open connections and waits briefly for them to end.</summary>
    Public Sub [Stop]()
        _stopping = True
        _listener.Stop()
        Dim conns As TdsConnection()
        SyncLock _conns
            conns = _conns.ToArray()
        End SyncLock
        For Each c In conns
            c.Abort()
        Next
        For Each c In conns
            c.Finished.Wait(3000)
        Next
    End Sub

    Private Sub AcceptLoop()
        Do
            Dim client As TcpClient
            Try
                client = _listener.AcceptTcpClient()
            Catch ex As Exception
                If _stopping Then Return
                Continue Do
            End Try
            client.NoDelay = True
            Dim conn As New TdsConnection(client, _dbPath)
            SyncLock _conns
                _conns.Add(conn)
            End SyncLock
            Dim t As New Thread(Sub()
                                    conn.Run()
                                    SyncLock _conns
                                        _conns.Remove(conn)
                                    End SyncLock
                                End Sub) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Class

''' <summary>Reads little-endian values from a request's payload.</summary>
Friend Class TdsReader
    Public ReadOnly Data As Byte()
    Public Pos As Integer
    Public Sub New(data As Byte())
        Me.Data = data
    End Sub
    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Data.Length
        End Get
    End Property
    Public Function U8() As Byte
        Pos += 1
        Return Data(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function
    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Data, Pos - 4)
    End Function
    Public Function I64() As Long
        Pos += 8
        Return BitConverter.ToInt64(Data, Pos - 8)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Data, Pos, b, 0, n)
        Pos += n
        Return b
    End Function
    ''' <summary>n little-endian bytes as an unsigned number.</summary>
    Public Function UInt(n As Integer) As Long
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = (v << 8) Or Data(Pos + i)
        Next
        Pos += n
        Return v
    End Function
    Public Function UStr(chars As Integer) As String
        Dim s = Encoding.Unicode.GetString(Data, Pos, chars * 2)
        Pos += chars * 2
        Return s
    End Function
    Public Function BStr() As String
        Return UStr(U8())
    End Function
    ''' <summary>Skips ALL_HEADERS (TDS 7.2 and later), whose first DWORD is its total length.</summary>
    Public Sub SkipAllHeaders()
        Pos += BitConverter.ToInt32(Data, Pos)
    End Sub
End Class

''' <summary>One client connection: reads TDS messages and answers them.</summary>
Public Class TdsConnection
    Private Const PktReply As Byte = 4
    Private Const DoneMore As Integer = 1, DoneError As Integer = 2, DoneCount As Integer = &H10, DoneAttn As Integer = &H20
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared _lastSpid As Integer = 50
    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _dbPath As String
    Private ReadOnly _spid As Integer
    Private ReadOnly _out As New MemoryStream()
    Private ReadOnly _w As BinaryWriter
    Private _engine As EngineSession
    Private _packetSize As Integer = 4096
    Private _tdsVersion As UInteger = &H74000004UI
    Public ReadOnly Finished As New ManualResetEventSlim()

    Shared Sub New()
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
    End Sub

    Public Sub New(client As TcpClient, dbPath As String)
        _client = client
        _stream = client.GetStream()
        _dbPath = dbPath
        _spid = Interlocked.Increment(_lastSpid)
        _w = New BinaryWriter(_out, Encoding.Unicode)
    End Sub

    Public Sub Abort()
        Try
            _client.Close()
        Catch
        End Try
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim data = ReadMessage(type, status)
                If data Is Nothing Then Exit Do
                If (status And &H18) <> 0 AndAlso _engine IsNot Nothing Then
                    ' Connection pool reset: drop session state and acknowledge it.
                    _engine.Reset()
                    EnvChange(18, New Byte() {}, New Byte() {})
                End If
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : Login(data)
                    Case 1 : Batch(data)
                    Case 3 : Rpc(data)
                    ' An attention is answered with DONE at once and cancels nothing; SQL Server
                    ' first stops the request still running on that connection.
                    Case 6 : Done(&HFD, DoneAttn, 0, 0)
                    ' Any other message type, such as a bulk load (7) or a transaction manager
                    ' request (14), ends the connection here, whereas SQL Server serves them.
                    Case Else : Throw New InvalidDataException("unsupported TDS message type " & type)
                End Select
                Send()
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is SocketException
        Catch ex As Exception
            Console.Error.WriteLine("connection " & _spid & ": " & ex.ToString())
        Finally
            Try
                If _engine IsNot Nothing Then _engine.Close()
            Catch ex As Exception
                Console.Error.WriteLine("connection " & _spid & ": " & ex.Message)
            End Try
            _client.Close()
            Finished.Set()
        End Try
    End Sub

    ' ---- packets ----

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim payload As New MemoryStream()
        Dim header(7) As Byte
        Dim first = True
        Do
            If Not ReadFull(header, 8) Then Return Nothing
            Dim len = (CInt(header(2)) << 8) Or header(3)
            If first Then type = header(0) : status = header(1) : first = False
            Dim body(len - 9) As Byte
            If Not ReadFull(body, len - 8) Then Return Nothing
            payload.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return payload.ToArray()
        Loop
    End Function

    Private Function ReadFull(buf As Byte(), n As Integer) As Boolean
        Dim got = 0
        While got < n
            Dim k = _stream.Read(buf, got, n - got)
            If k <= 0 Then Return False
            got += k
        End While
        Return True
    End Function

    ''' <summary>Sends the tokens written so far as one reply message, split at the packet size.</summary>
    Private Sub Send()
        If _out.Length = 0 Then Return
        Dim data = _out.ToArray()
        _out.SetLength(0)
        Dim room = _packetSize - 8, pos = 0, id = 1
        Dim pkt(_packetSize - 1) As Byte
        Do
            Dim n = Math.Min(room, data.Length - pos)
            Dim last = pos + n >= data.Length
            pkt(0) = PktReply : pkt(1) = If(last, 1, 0)
            pkt(2) = CByte((n + 8) >> 8) : pkt(3) = CByte((n + 8) And &HFF)
            pkt(4) = CByte(_spid >> 8) : pkt(5) = CByte(_spid And &HFF)
            pkt(6) = CByte(id And &HFF) : pkt(7) = 0
            Array.Copy(data, pos, pkt, 8, n)
            _stream.Write(pkt, 0, n + 8)
            pos += n : id += 1
            If last Then Exit Do
        Loop
    End Sub

    ' ---- login ----

    Private Sub PreLogin()
        ' Options VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS; then their data.
        Dim opts = New Byte()() {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim off = opts.Length * 5 + 1
        For i = 0 To opts.Length - 1
            _w.Write(CByte(i)) : _w.Write(CByte(off >> 8)) : _w.Write(CByte(off And &HFF))
            _w.Write(CByte(0)) : _w.Write(CByte(opts(i).Length))
            off += opts(i).Length
        Next
        _w.Write(CByte(&HFF))
        For Each o In opts
            _w.Write(o)
        Next
    End Sub

    ''' <summary>
    ''' No user name or password is checked, so every login succeeds; SQL Server rejects bad
    ''' credentials with error 18456.
    ''' </summary>
    Private Sub Login(data As Byte())
        Dim r As New TdsReader(data)
        _tdsVersion = BitConverter.ToUInt32(data, 4)
        Dim size = BitConverter.ToInt32(data, 8)
        Dim dbOff = BitConverter.ToUInt16(data, 68), dbLen = BitConverter.ToUInt16(data, 70)
        r.Pos = dbOff
        Dim db = If(dbLen > 0, r.UStr(dbLen), "master")
        _engine = New EngineSession(_dbPath)
        ' The requested database is reported as current without any check that it exists, and
        ' every name leads to the same file; SQL Server fails the login when the database cannot
        ' be opened.
        EnvChange(1, db, "master")
        EnvChange(7, Collation, New Byte() {})
        EnvChange(2, "us_english", "")
        If size >= 512 AndAlso size <= 32767 Then
            EnvChange(4, size.ToString(), _packetSize.ToString())
        Else
            size = _packetSize
        End If
        ' LOGINACK: interface, TDS version (high byte first), program name, version 15.0.2000.
        Dim name = "SQL Server stand-in"
        _w.Write(CByte(&HAD)) : _w.Write(CShort(1 + 4 + 1 + name.Length * 2 + 4)) : _w.Write(CByte(1))
        ' Echoes the client's TDS version unchanged; SQL Server answers with the version it
        ' actually agrees to, which may be lower than the client's.
        _w.Write(BitConverter.GetBytes(_tdsVersion).Reverse().ToArray())
        WriteBStr(name)
        _w.Write(New Byte() {15, 0, 7, &HD0})
        Done(&HFD, 0, 0, 0)
        _packetSize = size
    End Sub

    ' ---- requests ----

    Private Sub Batch(data As Byte())
        Dim r As New TdsReader(data)
        If _tdsVersion >= &H72000000UI Then r.SkipAllHeaders()
        Dim sql = r.UStr((data.Length - r.Pos) \ 2)
        WriteItems(Safely(Function() _engine.ExecuteBatch(sql, New List(Of SqlParam))), &HFD, False)
    End Sub

    Private Sub Rpc(data As Byte())
        Dim r As New TdsReader(data)
        If _tdsVersion >= &H72000000UI Then r.SkipAllHeaders()
        Do
            Dim nameLen = r.U16()
            Dim name As String
            If nameLen = &HFFFF Then
                Dim id = r.U16()
                ' Only procedure id 10 is recognized; SQL Server also serves the other numbered
                ' system procedures such as sp_prepare and sp_execute, which here reach
                ' ExecuteProcedure under a sp_procid name.
                name = If(id = 10, "sp_executesql", "sp_procid" & id)
            Else
                name = r.UStr(nameLen)
            End If
            r.U16() ' option flags
            Dim ps As New List(Of SqlParam)
            While Not r.AtEnd AndAlso r.Data(r.Pos) < If(_tdsVersion >= &H72000000UI, &HFE, &H80)
                Dim p As New SqlParam With {.Name = r.BStr()}
                r.U8() ' status flags
                p.Value = ReadValue(r, p.TypeName)
                ps.Add(p)
            End While
            If Not r.AtEnd Then r.U8() ' batch separator
            Dim items As List(Of ResultItem)
            Dim bare = name.Split("."c).Last().Trim("["c, "]"c)
            If String.Equals(bare, "sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Dim stmt = If(ps.Count > 0, CStr(ps(0).Value), "")
                ' The parameter declaration string in the second argument is skipped unread; SQL
                ' Server parses it and checks the values against it.
                items = Safely(Function() _engine.ExecuteBatch(stmt, ps.Skip(2).ToList()))
            Else
                items = Safely(Function() _engine.ExecuteProcedure(name, ps))
            End If
            ' No RETURNSTATUS or RETURNVALUE tokens follow a procedure call, so output parameters
            ' and return codes never reach the client, unlike SQL Server.
            WriteItems(items, &HFF, True)
            Dim failed = items.Any(Function(i) i.ErrorMessage IsNot Nothing)
            Done(&HFE, If(r.AtEnd, 0, DoneMore) Or If(failed, DoneError, 0), 0, 0)
        Loop Until r.AtEnd
    End Sub

    ''' <summary>Runs an engine call; an exception becomes an error item.</summary>
    Private Shared Function Safely(f As Func(Of List(Of ResultItem))) As List(Of ResultItem)
        Try
            Return If(f(), New List(Of ResultItem))
        Catch ex As Exception
            Return New List(Of ResultItem) From {New ResultItem With {.ErrorMessage = ex.Message}}
        End Try
    End Function

    ' ---- parameter values ----

    Private Function ReadValue(r As TdsReader, ByRef typeName As String) As Object
        Dim t = r.U8()
        Select Case t
            Case &H1F : typeName = "int" : Return DBNull.Value
            Case &H30 : typeName = "tinyint" : Return CInt(r.U8())
            Case &H32 : typeName = "bit" : Return r.U8() <> 0
            Case &H34 : typeName = "smallint" : Return CInt(CShort(r.UInt(2) << 48 >> 48))
            Case &H38 : typeName = "int" : Return r.I32()
            Case &H7F : typeName = "bigint" : Return r.I64()
            Case &H3B : typeName = "real" : Return CDbl(BitConverter.ToSingle(r.Bytes(4), 0))
            Case &H3E : typeName = "float" : Return BitConverter.ToDouble(r.Bytes(8), 0)
            Case &H3A : typeName = "smalldatetime" : Return FixedValue(r, &H6F, 4)
            Case &H3D : typeName = "datetime" : Return FixedValue(r, &H6F, 8)
            Case &H7A : typeName = "smallmoney" : Return FixedValue(r, &H6E, 4)
            Case &H3C : typeName = "money" : Return FixedValue(r, &H6E, 8)
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                Dim max = r.U8()
                typeName = TypeNameOf(t, max)
                Dim len = r.U8()
                Return If(len = 0, DBNull.Value, FixedValue(r, t, len))
            Case &H6A, &H6C, &H37, &H3F ' DECIMAL(N), NUMERIC(N)
                r.U8()
                Dim prec = r.U8(), scale = r.U8()
                typeName = "decimal(" & prec & "," & scale & ")"
                Dim len = r.U8()
                If len = 0 Then Return DBNull.Value
                Dim positive = r.U8() = 1
                Dim m = r.Bytes(len - 1)
                ReDim Preserve m(15)
                Return New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), Not positive, scale)
            Case &H28, &H29, &H2A, &H2B ' DATE, TIME, DATETIME2, DATETIMEOFFSET
                Dim scale = If(t = &H28, 0, r.U8())
                typeName = If(t = &H28, "date", If(t = &H29, "time", If(t = &H2A, "datetime2", "datetimeoffset")))
                Return TimeValue(r, t, scale, r.U8())
            Case &HA5, &HAD, &HA7, &HAF, &HE7, &HEF, &H25, &H2D, &H27, &H2F
                Dim narrow = t < &H80
                Dim max = If(narrow, r.U8(), r.U16())
                Dim coll = If(t = &HA7 OrElse t = &HAF OrElse t = &HE7 OrElse t = &HEF OrElse t = &H27 OrElse t = &H2F, r.Bytes(5), Nothing)
                Dim unicode = t = &HE7 OrElse t = &HEF
                typeName = TypeNameOf(t, max)
                Dim raw As Byte()
                If max = &HFFFF Then
                    raw = ReadPlp(r)
                Else
                    Dim len = If(narrow, r.U8(), r.U16())
                    raw = If(len = If(narrow, &HFF, &HFFFF), Nothing, r.Bytes(len))
                End If
                Return TextOrBytes(raw, coll, unicode)
            Case &H22, &H23, &H63 ' IMAGE, TEXT, NTEXT
                r.I32()
                Dim coll = If(t = &H22, Nothing, r.Bytes(5))
                typeName = If(t = &H22, "image", If(t = &H23, "text", "ntext"))
                Dim len = r.I32()
                Return TextOrBytes(If(len = -1, Nothing, r.Bytes(len)), coll, t = &H63)
        End Select
        Throw New NotSupportedException("parameter type 0x" & t.ToString("X2") & " is not supported")
    End Function

    Private Shared Function TypeNameOf(t As Byte, max As Integer) As String
        Select Case t
            Case &H26 : Return If(max = 1, "tinyint", If(max = 2, "smallint", If(max = 8, "bigint", "int")))
            Case &H68 : Return "bit"
            Case &H6D : Return If(max = 4, "real", "float")
            Case &H6E : Return If(max = 4, "smallmoney", "money")
            Case &H6F : Return If(max = 4, "smalldatetime", "datetime")
            Case &H24 : Return "uniqueidentifier"
        End Select
        Dim name = If(t = &HE7, "nvarchar", If(t = &HEF, "nchar", If(t = &HA7 OrElse t = &H27, "varchar", If(t = &HAF OrElse t = &H2F, "char", If(t = &HAD OrElse t = &H2D, "binary", "varbinary")))))
        If max = &HFFFF Then Return name & "(max)"
        Return name & "(" & If(t = &HE7 OrElse t = &HEF, max \ 2, max) & ")"
    End Function

    ''' <summary>A value of INTN/BITN/FLTN/MONEYN/DATETIMN/GUID with its length.</summary>
    Private Shared Function FixedValue(r As TdsReader, t As Byte, len As Integer) As Object
        Select Case t
            Case &H26
                Select Case len
                    Case 1 : Return CInt(r.U8())
                    Case 2 : Return CInt(CShort(r.UInt(2) << 48 >> 48))
                    Case 4 : Return r.I32()
                    Case Else : Return r.I64()
                End Select
            Case &H68 : Return r.U8() <> 0
            Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(r.Bytes(4), 0)), BitConverter.ToDouble(r.Bytes(8), 0))
            Case &H6E
                If len = 4 Then Return r.I32() / 10000D
                Dim hi As Long = r.I32(), lo As Long = r.UInt(4)
                Return ((hi << 32) Or lo) / 10000D
            Case &H6F
                If len = 4 Then
                    Dim days = r.UInt(2), mins = r.UInt(2)
                    Return New DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins)
                End If
                Dim d = r.I32(), ticks = r.UInt(4)
                Return New DateTime(1900, 1, 1).AddDays(d).AddTicks(CLng(Math.Round(ticks * 10000000.0 / 300.0)))
            Case Else : Return New Guid(r.Bytes(16)).ToString()
        End Select
    End Function

    Private Shared Function TimeValue(r As TdsReader, t As Byte, scale As Integer, len As Integer) As Object
        If len = 0 Then Return DBNull.Value
        Dim tlen = len - If(t = &H29, 0, If(t = &H2B, 5, 3))
        Dim time = If(tlen > 0, TimeSpan.FromTicks(CLng(r.UInt(tlen) * 10 ^ (7 - scale))), TimeSpan.Zero)
        If t = &H29 Then Return time.ToString("hh\:mm\:ss")
        Dim d = DateTime.MinValue.AddDays(r.UInt(3)).Add(time)
        If t = &H2B Then d = d.AddMinutes(CShort(r.UInt(2) << 48 >> 48))
        Return d
    End Function

    Private Shared Function ReadPlp(r As TdsReader) As Byte()
        If r.I64() = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = r.I32()
            If n = 0 Then Return ms.ToArray()
            ms.Write(r.Data, r.Pos, n)
            r.Pos += n
        Loop
    End Function

    Private Shared Function TextOrBytes(raw As Byte(), coll As Byte(), unicode As Boolean) As Object
        If raw Is Nothing Then Return DBNull.Value
        If coll Is Nothing Then Return raw
        If unicode Then Return Encoding.Unicode.GetString(raw)
        ' Non-Unicode text is always decoded as code page 1252 and the collation bytes are
        ' ignored; SQL Server uses the code page of the collation that was sent.
        Return Encoding.GetEncoding(1252).GetString(raw)
    End Function

    ' ---- answers ----

    Private Sub WriteBStr(s As String)
        _w.Write(CByte(s.Length))
        _w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        _w.Write(CByte(&HE3)) : _w.Write(CShort(3 + (newValue.Length + oldValue.Length) * 2)) : _w.Write(type)
        WriteBStr(newValue) : WriteBStr(oldValue)
    End Sub

    Private Sub EnvChange(type As Byte, newValue As Byte(), oldValue As Byte())
        _w.Write(CByte(&HE3)) : _w.Write(CShort(3 + newValue.Length + oldValue.Length)) : _w.Write(type)
        _w.Write(CByte(newValue.Length)) : _w.Write(newValue)
        _w.Write(CByte(oldValue.Length)) : _w.Write(oldValue)
    End Sub

    Private Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
        _w.Write(token) : _w.Write(CShort(status)) : _w.Write(CShort(curCmd)) : _w.Write(count)
    End Sub

    Private Sub WriteError(item As ResultItem)
        Dim msg = item.ErrorMessage, server = "localhost"
        _w.Write(CByte(&HAA))
        _w.Write(CShort(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        ' Severity is always 16 and state 1, and the line number written after the server name is
        ' always 1; SQL Server reports the actual values for each error.
        _w.Write(item.ErrorNumber) : _w.Write(CByte(1)) : _w.Write(CByte(16))
        _w.Write(CShort(msg.Length)) : _w.Write(Encoding.Unicode.GetBytes(msg))
        WriteBStr(server) : WriteBStr("") : _w.Write(1)
    End Sub

    ''' <summary>Result sets, row counts and errors of a batch (DONE) or inside a procedure (DONEINPROC).</summary>
    Private Sub WriteItems(items As List(Of ResultItem), doneToken As Byte, inProc As Boolean)
        For i = 0 To items.Count - 1
            Dim item = items(i)
            Dim more = If(inProc OrElse i < items.Count - 1, DoneMore, 0)
            If item.ErrorMessage IsNot Nothing Then
                WriteError(item)
                Done(doneToken, more Or DoneError, 0, 0)
            ElseIf item.Columns Is Nothing OrElse item.Columns.Count = 0 Then
                Done(doneToken, more Or If(item.Columns Is Nothing, DoneCount, 0), &HC3, Math.Max(item.RowCount, 0))
            Else
                Dim fmt = WriteColMetadata(item)
                For Each row In item.Rows
                    _w.Write(CByte(&HD1))
                    For c = 0 To item.Columns.Count - 1
                        WriteValue(item.Columns(c).Kind, fmt(c), row(c))
                    Next
                Next
                Done(doneToken, more Or DoneCount, &HC1, item.Rows.Count)
            End If
        Next
        If items.Count = 0 AndAlso Not inProc Then Done(doneToken, 0, 0, 0)
    End Sub

    ''' <summary>Writes COLMETADATA; returns per column the decimal scale, or -1 for PLP (max) text.</summary>
    Private Function WriteColMetadata(item As ResultItem) As Integer()
        Dim fmt(item.Columns.Count - 1) As Integer
        _w.Write(CByte(&H81)) : _w.Write(CShort(item.Columns.Count))
        For c = 0 To item.Columns.Count - 1
            Dim kind = item.Columns(c).Kind, col = c
            Dim values = item.Rows.Select(Function(row) row(col)).Where(Function(v) v IsNot Nothing AndAlso Not IsDBNull(v))
            If kind = ColKind.Decimal Then
                fmt(c) = values.Select(Function(v) CInt((Decimal.GetBits(Convert.ToDecimal(v))(3) >> 16) And &HFF)).DefaultIfEmpty(0).Max()
            ElseIf kind = ColKind.NVarChar AndAlso values.Any(Function(v) ToText(v).Length > 4000) Then
                fmt(c) = -1
            End If
            ' Every column is declared nullable with user type 0; SQL Server reports each column's
            ' actual nullability and user type.
            _w.Write(0) : _w.Write(CShort(1)) ' user type, flags: nullable
            WriteTypeInfo(kind, fmt(c))
            Dim name = If(item.Columns(c).Name, "")
            WriteBStr(If(name.Length > 128, name.Substring(0, 128), name))
        Next
        Return fmt
    End Function

    Private Sub WriteTypeInfo(kind As ColKind, fmt As Integer)
        Select Case kind
            Case ColKind.Int : _w.Write(New Byte() {&H26, 4})
            Case ColKind.BigInt : _w.Write(New Byte() {&H26, 8})
            Case ColKind.Bit : _w.Write(New Byte() {&H68, 1})
            Case ColKind.Float : _w.Write(New Byte() {&H6D, 8})
            ' Precision is always 38 whatever the column; SQL Server sends the declared precision.
            Case ColKind.Decimal : _w.Write(New Byte() {&H6A, 17, 38, CByte(fmt)})
            Case ColKind.DateTime : _w.Write(New Byte() {&H6F, 8})
            Case ColKind.NVarChar
                ' Text columns are declared as nvarchar(4000) or nvarchar(max), chosen from the
                ' length of the data; SQL Server sends the declared column length.
                _w.Write(CByte(&HE7)) : _w.Write(CShort(If(fmt = -1, -1, 8000))) : _w.Write(Collation)
            Case ColKind.VarBinary : _w.Write(CByte(&HA5)) : _w.Write(CShort(-1))
        End Select
    End Sub

    Private Shared Function ToText(v As Object) As String
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Private Sub WriteValue(kind As ColKind, fmt As Integer, v As Object)
        Dim isNull = v Is Nothing OrElse IsDBNull(v)
        Select Case kind
            Case ColKind.NVarChar
                Dim b = If(isNull, Nothing, Encoding.Unicode.GetBytes(ToText(v)))
                If fmt = -1 Then
                    WritePlp(b)
                ElseIf isNull Then
                    _w.Write(CShort(-1))
                Else
                    _w.Write(CShort(b.Length)) : _w.Write(b)
                End If
            Case ColKind.VarBinary
                WritePlp(If(isNull, Nothing, If(TypeOf v Is Byte(), DirectCast(v, Byte()), Encoding.UTF8.GetBytes(ToText(v)))))
            Case Else
                If isNull Then _w.Write(CByte(0)) : Return
                Select Case kind
                    Case ColKind.Int : _w.Write(CByte(4)) : _w.Write(Convert.ToInt32(v))
                    Case ColKind.BigInt : _w.Write(CByte(8)) : _w.Write(Convert.ToInt64(v))
                    Case ColKind.Bit : _w.Write(CByte(1)) : _w.Write(CByte(If(Convert.ToBoolean(v), 1, 0)))
                    Case ColKind.Float : _w.Write(CByte(8)) : _w.Write(Convert.ToDouble(v))
                    Case ColKind.Decimal
                        Dim bits = Decimal.GetBits(Convert.ToDecimal(v))
                        Dim mag = (New BigInteger(bits(2) And &HFFFFFFFFL) << 64) + (New BigInteger(bits(1) And &HFFFFFFFFL) << 32) + New BigInteger(bits(0) And &HFFFFFFFFL)
                        Dim sc = (bits(3) >> 16) And &HFF
                        mag = If(fmt >= sc, mag * BigInteger.Pow(10, fmt - sc), mag / BigInteger.Pow(10, sc - fmt))
                        Dim b = mag.ToByteArray()
                        _w.Write(CByte(17)) : _w.Write(CByte(If(bits(3) < 0, 0, 1)))
                        _w.Write(b, 0, Math.Min(b.Length, 16))
                        If b.Length < 16 Then _w.Write(New Byte(15 - b.Length) {})
                    Case ColKind.DateTime
                        Dim t = Convert.ToDateTime(v, CultureInfo.InvariantCulture)
                        Dim days = CInt((t.Date - New DateTime(1900, 1, 1)).TotalDays)
                        Dim ticks = CLng(Math.Round(t.TimeOfDay.Ticks * 300.0 / 10000000.0))
                        If ticks >= 25920000 Then days += 1 : ticks = 0
                        _w.Write(CByte(8)) : _w.Write(days) : _w.Write(CInt(CUInt(ticks)))
                End Select
        End Select
    End Sub

    Private Sub WritePlp(b As Byte())
        If b Is Nothing Then _w.Write(-1L) : Return
        _w.Write(CLng(b.Length))
        If b.Length > 0 Then _w.Write(b.Length) : _w.Write(b)
        _w.Write(0)
    End Sub
End Class
