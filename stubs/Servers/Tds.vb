' Stand-in for SQL Server: a TDS 7.4 endpoint on 127.0.0.1 for System.Data.SqlClient. It answers
' PRELOGIN (no encryption, no MARS) and LOGIN7 (logins from table SQL_LOGINS), and runs SQL
' batches, sp_executesql calls and transaction requests on the connection's own SQLite connection
' to the store (see SqlDialect for the T-SQL it rewrites). Every result is what SQLite returns.
' Field layouts follow MS-TDS.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

Namespace StandIn

    Public Class TdsServer

        Private ReadOnly port As Integer
        Private listener As TcpListener
        Private ReadOnly clients As New List(Of TcpClient)
        Private lastSpid As Integer = 50

        Public Sub New(ByVal port As Integer)
            Me.port = port
        End Sub

        Public Sub Start()
            listener = New TcpListener(IPAddress.Loopback, port)
            listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            listener.Start()
            Dim accepting As New Thread(AddressOf AcceptLoop)
            accepting.IsBackground = True
            accepting.Start(listener)
        End Sub

        ''' <summary>Stops listening and drops every open connection.</summary>
        Public Sub [Stop]()
            If listener IsNot Nothing Then listener.Stop()
            listener = Nothing
            SyncLock clients
                For Each client As TcpClient In clients
                    client.Close()
                Next
                clients.Clear()
            End SyncLock
        End Sub

        Private Sub AcceptLoop(ByVal state As Object)
            Dim own As TcpListener = CType(state, TcpListener)
            Do
                Dim client As TcpClient
                Try
                    client = own.AcceptTcpClient()
                Catch ex As Exception
                    Return ' stopped
                End Try
                client.NoDelay = True
                SyncLock clients
                    clients.Add(client)
                End SyncLock
                Dim session As New TdsSession(client, Interlocked.Increment(lastSpid))
                Dim serving As New Thread(Sub()
                                              session.Run()
                                              SyncLock clients
                                                  clients.Remove(client)
                                              End SyncLock
                                          End Sub)
                serving.IsBackground = True
                serving.Start()
            Loop
        End Sub

    End Class

    ''' <summary>One client connection: its TDS conversation and its SQLite connection.</summary>
    Friend Class TdsSession

        ' Packet types (MS-TDS 2.2.3.1.1).
        Private Const SqlBatchPacket As Byte = 1
        Private Const RpcPacket As Byte = 3
        Private Const AttentionPacket As Byte = 6
        Private Const TransactionPacket As Byte = 14
        Private Const Login7Packet As Byte = 16
        Private Const PreLoginPacket As Byte = 18
        ' Tokens (2.2.7) and DONE status bits.
        Private Const DoneToken As Byte = &HFD
        Private Const DoneProcToken As Byte = &HFE
        Private Const DoneInProcToken As Byte = &HFF
        Private Const DoneMore As Integer = &H1
        Private Const DoneError As Integer = &H2
        Private Const DoneCount As Integer = &H10
        Private Const DoneAttn As Integer = &H20
        Private Const MaxChars As Integer = 4000

        ' SQL_Latin1_General_CP1_CI_AS: LCID 1033, case-insensitive, sort order 52.
        Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}
        Private Shared lastTransaction As Long = 0

        Private Enum Kind
            Int
            Float
            Bit
            DateTime
            Text
        End Enum

        Private ReadOnly client As TcpClient
        Private ReadOnly stream As NetworkStream
        Private ReadOnly spid As Integer
        Private packetSize As Integer = 4096
        Private db As SqliteConnection
        Private transaction As Long = 0 ' descriptor of the open transaction, 0 for none

        Public Sub New(ByVal client As TcpClient, ByVal spid As Integer)
            Me.client = client
            Me.stream = client.GetStream()
            Me.spid = spid
        End Sub

        Public Sub Run()
            Try
                Do
                    Dim type As Byte, status As Byte
                    Dim message() As Byte = ReadMessage(type, status)
                    If message Is Nothing Then Exit Do
                    ' RESETCONNECTION: a pooled connection taken again; a transaction left open goes.
                    If (status And &H8) <> 0 AndAlso transaction <> 0 Then EndTransaction(False, Nothing)
                    Dim w As New TokenWriter
                    Select Case type
                        Case PreLoginPacket
                            PreLogin(message, w)
                        Case Login7Packet
                            If Not Login(message, w) Then
                                Send(w)
                                Exit Do
                            End If
                        Case SqlBatchPacket, RpcPacket, TransactionPacket
                            If db Is Nothing Then Exit Do
                            If type = SqlBatchPacket Then
                                Dim skip As Integer = HeadersLength(message)
                                Execute(Encoding.Unicode.GetString(message, skip, message.Length - skip), Nothing, w, False)
                            ElseIf type = RpcPacket Then
                                Rpc(message, w)
                            Else
                                TransactionRequest(message, w)
                            End If
                        Case AttentionPacket
                            ' An attention is only acknowledged here. Each request runs to its end
                            ' before the next message is read, so there is nothing to cancel,
                            ' whereas SQL Server stops the request that is running.
                            Done(w, DoneToken, DoneAttn, 0, 0)
                        Case Else
                            Exit Do
                    End Select
                    If w.Length > 0 Then Send(w)
                Loop
            Catch ex As IOException
            Catch ex As SocketException
            Catch ex As ObjectDisposedException
            Catch ex As Exception
                Console.Error.WriteLine("TDS stand-in: " & ex.ToString())
            Finally
                If db IsNot Nothing Then
                    If transaction <> 0 Then
                        Try
                            EndTransaction(False, Nothing)
                        Catch ex As Exception
                        End Try
                    End If
                    db.Dispose()
                End If
                client.Close()
            End Try
        End Sub

#Region "Packets"

        ' One client message, its packets joined; Nothing when the client has gone.
        Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
            Dim body As New MemoryStream
            Dim header(7) As Byte
            Dim first As Boolean = True
            Do
                If Not ReadFully(header) Then Return Nothing
                If first Then
                    type = header(0)
                    status = header(1)
                    first = False
                End If
                Dim length As Integer = (CInt(header(2)) << 8) Or header(3)
                Dim data(Math.Max(length - 8, 0) - 1) As Byte
                If Not ReadFully(data) Then Return Nothing
                body.Write(data, 0, data.Length)
                If (header(1) And 1) <> 0 Then Return body.ToArray()
            Loop
        End Function

        Private Function ReadFully(ByVal buffer() As Byte) As Boolean
            Dim done As Integer = 0
            While done < buffer.Length
                Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
                If n <= 0 Then Return False
                done += n
            End While
            Return True
        End Function

        ' Sends the tokens as tabular-result packets (type 4) of the agreed size.
        Private Sub Send(ByVal w As TokenWriter)
            Dim data() As Byte = w.ToArray()
            Dim pos As Integer = 0
            Dim id As Integer = 1
            Do
                Dim n As Integer = Math.Min(packetSize - 8, data.Length - pos)
                Dim last As Boolean = pos + n >= data.Length
                Dim header() As Byte = {4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF),
                                        CByte((spid >> 8) And &HFF), CByte(spid And &HFF), CByte(id And &HFF), 0}
                stream.Write(header, 0, 8)
                stream.Write(data, pos, n)
                pos += n
                id += 1
            Loop While pos < data.Length
            stream.Flush()
        End Sub

        ' The length of ALL_HEADERS at the start of a batch, RPC or transaction request.
        Private Shared Function HeadersLength(ByVal message() As Byte) As Integer
            If message.Length < 4 Then Return 0
            Dim total As Integer = BitConverter.ToInt32(message, 0)
            Return If(total >= 4 AndAlso total <= message.Length, total, 0)
        End Function

#End Region

#Region "PRELOGIN and LOGIN7"

        Private Sub PreLogin(ByVal message() As Byte, ByVal w As TokenWriter)
            Dim sent As New List(Of Byte)
            Dim i As Integer = 0
            While i < message.Length AndAlso message(i) <> &HFF
                sent.Add(message(i))
                i += 5
            End While
            Dim options As New List(Of KeyValuePair(Of Byte, Byte()))
            options.Add(New KeyValuePair(Of Byte, Byte())(0, New Byte() {11, 0, &H8, &H34, 0, 0})) ' VERSION 11.0.2100
            ' Encryption is always refused with ENCRYPT_NOT_SUP, unlike SQL Server, which can
            ' encrypt at least the login exchange. A client that requires encryption cannot
            ' connect here.
            options.Add(New KeyValuePair(Of Byte, Byte())(1, New Byte() {2}))                    ' ENCRYPT_NOT_SUP
            ' INSTOPT always says the instance matches, whatever instance name the client sent.
            ' SQL Server answers 1 for a name that is not its own.
            If sent.Contains(2) Then options.Add(New KeyValuePair(Of Byte, Byte())(2, New Byte() {0})) ' INSTOPT: matches
            If sent.Contains(3) Then options.Add(New KeyValuePair(Of Byte, Byte())(3, New Byte() {}))  ' THREADID
            ' MARS is always answered as off, unlike SQL Server, which turns it on when the client
            ' asks for it.
            If sent.Contains(4) Then options.Add(New KeyValuePair(Of Byte, Byte())(4, New Byte() {0})) ' MARS off
            Dim offset As Integer = options.Count * 5 + 1
            For Each o As KeyValuePair(Of Byte, Byte()) In options
                w.U8(o.Key)
                w.U16BigEndian(offset)
                w.U16BigEndian(o.Value.Length)
                offset += o.Value.Length
            Next
            w.U8(&HFF)
            For Each o As KeyValuePair(Of Byte, Byte()) In options
                w.Bytes(o.Value)
            Next
        End Sub

        ' Checks the login; on success answers ENVCHANGEs, LOGINACK and DONE and returns True.
        Private Function Login(ByVal m() As Byte, ByVal w As TokenWriter) As Boolean
            Dim requestedSize As Integer = BitConverter.ToInt32(m, 8)
            Dim extension As Boolean = (m(27) And &H10) <> 0
            Dim user As String = LoginText(m, 40, False)
            Dim password As String = LoginText(m, 44, True)
            Dim database As String = LoginText(m, 68, False)
            If database.Length = 0 Then database = Store.DatabaseName

            Dim failed As String = "Login failed for user '" & user & "'."
            Dim known As Object
            Try
                db = Store.Open()
                Using cmd As New SqliteCommand("SELECT LOGIN_PASSWORD FROM SQL_LOGINS WHERE LOGIN_NAME = @name COLLATE NOCASE", db)
                    cmd.Parameters.AddWithValue("@name", user)
                    known = cmd.ExecuteScalar()
                End Using
            Catch ex As Exception
                ErrorToken(w, 18456, 1, 14, failed & " The store could not be opened: " & SqliteMessage(ex))
                Done(w, DoneToken, DoneError, 0, 0)
                Return False
            End Try
            If known Is Nothing OrElse IsDBNull(known) OrElse CStr(known) <> password Then
                ErrorToken(w, 18456, 1, 14, failed)
            ElseIf Not String.Equals(database, Store.DatabaseName, StringComparison.OrdinalIgnoreCase) Then
                ErrorToken(w, 4060, 1, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
                ErrorToken(w, 18456, 1, 14, failed)
            Else
                Dim size As Integer = If(requestedSize >= 512 AndAlso requestedSize <= 32767, requestedSize, 4096)
                EnvChange(w, 1, Unicode(Store.DatabaseName), Unicode("master"))
                EnvChange(w, 7, Collation, New Byte() {})
                EnvChange(w, 4, Unicode(CStr(size)), Unicode("4096"))
                Dim ack As New TokenWriter
                ack.U8(1)                                 ' SQL_TSQL
                ack.Bytes(New Byte() {&H74, 0, 0, &H4})  ' TDS 7.4
                ack.BVarChar("Microsoft SQL Server")
                ack.Bytes(New Byte() {11, 0, &H8, &H34})  ' 11.0.2100
                w.Token(&HAD, ack)
                If extension Then w.Bytes(New Byte() {&HAE, &HFF}) ' FEATUREEXTACK: no feature taken up
                Done(w, DoneToken, 0, 0, 0)
                Send(w)
                w.Clear()
                packetSize = size
                Return True
            End If
            Done(w, DoneToken, DoneError, 0, 0)
            Return False
        End Function

        ' A LOGIN7 string from its offset/length pair at pos; the password is unscrambled.
        Private Shared Function LoginText(ByVal m() As Byte, ByVal pos As Integer, ByVal isPassword As Boolean) As String
            Dim offset As Integer = m(pos) Or (CInt(m(pos + 1)) << 8)
            Dim chars As Integer = m(pos + 2) Or (CInt(m(pos + 3)) << 8)
            Dim data(chars * 2 - 1) As Byte
            Array.Copy(m, offset, data, 0, data.Length)
            If isPassword Then
                For i As Integer = 0 To data.Length - 1
                    Dim x As Integer = data(i) Xor &HA5
                    data(i) = CByte(((x << 4) And &HF0) Or (x >> 4))
                Next
            End If
            Return Encoding.Unicode.GetString(data)
        End Function

#End Region

#Region "Requests"

        ' RPC: sp_executesql with @stmt, @params and the parameters.
        Private Sub Rpc(ByVal m() As Byte, ByVal w As TokenWriter)
            Dim ok As Boolean = False
            Try
                Dim r As New BinaryReader(New MemoryStream(m))
                r.ReadBytes(HeadersLength(m))
                Dim nameLength As Integer = r.ReadUInt16()
                Dim procName As String
                If nameLength = &HFFFF Then
                    Dim procId As Integer = r.ReadUInt16()
                    procName = If(procId = 10, "sp_executesql", "procedure " & procId)
                Else
                    procName = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
                End If
                r.ReadUInt16() ' option flags
                ' Only sp_executesql runs here, and any other procedure gets error 50000. SQL
                ' Server runs whatever stored procedure exists and reports error 2812 for one that
                ' does not.
                If Not procName.ToLowerInvariant().TrimEnd("]"c).EndsWith("sp_executesql") Then
                    Throw New NotSupportedException("Could not find stored procedure '" & procName & "'.")
                End If
                Dim values As New List(Of KeyValuePair(Of String, Object))
                While r.BaseStream.Position < m.Length AndAlso m(CInt(r.BaseStream.Position)) < &H80
                    Dim name As String = ReadBVarChar(r)
                    r.ReadByte() ' status flags
                    Dim value As Object
                    Try
                        value = ReadValue(r)
                    Catch ex As NotSupportedException
                        Throw New NotSupportedException(ex.Message & " (" & If(name.Length > 0, name, "parameter " & (values.Count + 1)) & ")")
                    End Try
                    values.Add(New KeyValuePair(Of String, Object)(name, value))
                End While
                If values.Count = 0 OrElse Not TypeOf values(0).Value Is String Then
                    Throw New ArgumentException("sp_executesql needs @stmt.")
                End If
                Dim parameters As New Dictionary(Of String, Object)
                For i As Integer = 2 To values.Count - 1
                    parameters(values(i).Key) = values(i).Value
                Next
                ok = Execute(CStr(values(0).Value), parameters, w, True)
            Catch ex As Exception
                ErrorToken(w, 50000, 1, 16, ex.Message)
            End Try
            Done(w, DoneProcToken, If(ok, 0, DoneError), 0, 0)
        End Sub

        ' Transaction manager request: begin, commit or roll back the SQLite transaction.
        Private Sub TransactionRequest(ByVal m() As Byte, ByVal w As TokenWriter)
            Try
                Dim r As New BinaryReader(New MemoryStream(m))
                r.ReadBytes(HeadersLength(m))
                Dim request As Integer = r.ReadUInt16()
                Select Case request
                    Case 5 ' TM_BEGIN_XACT
                        BeginTransaction(w)
                    Case 7, 8 ' TM_COMMIT_XACT, TM_ROLLBACK_XACT: name, then fBeginXact
                        ReadBVarChar(r)
                        Dim flags As Integer = If(r.BaseStream.Position < m.Length, r.ReadByte(), 0)
                        EndTransaction(request = 7, w)
                        If (flags And 1) <> 0 Then BeginTransaction(w)
                    ' Only begin, commit and rollback are handled. Other transaction manager
                    ' requests, such as saving a transaction point, fail here, while SQL Server
                    ' serves them.
                    Case Else
                        Throw New NotSupportedException("Transaction manager request " & request & " is not supported.")
                End Select
                Done(w, DoneToken, 0, 0, 0)
            Catch ex As Exception
                ErrorToken(w, 50000, 1, 16, ex.Message)
                Done(w, DoneToken, DoneError, 0, 0)
            End Try
        End Sub

        Private Sub BeginTransaction(ByVal w As TokenWriter)
            RunPlain("BEGIN")
            transaction = Interlocked.Increment(lastTransaction)
            EnvChange(w, 8, BitConverter.GetBytes(transaction), New Byte() {})
        End Sub

        ' COMMIT (a failure leaves the transaction open) or ROLLBACK (always ends it).
        Private Sub EndTransaction(ByVal commit As Boolean, ByVal w As TokenWriter)
            Dim old As Long = transaction
            If commit Then
                RunPlain("COMMIT")
            Else
                Try
                    RunPlain("ROLLBACK")
                Catch ex As SqliteException
                    ' SQLite had already ended it.
                End Try
            End If
            transaction = 0
            If w IsNot Nothing Then EnvChange(w, CByte(If(commit, 9, 10)), New Byte() {}, BitConverter.GetBytes(old))
        End Sub

        Private Sub RunPlain(ByVal sql As String)
            Using cmd As New SqliteCommand(sql, db)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ' Runs each statement of the batch: its rows and a DONE (DONEINPROC inside an RPC). The
        ' first failure sends an ERROR and ends the batch; returns False then.
        Private Function Execute(ByVal sql As String, ByVal parameters As Dictionary(Of String, Object), ByVal w As TokenWriter, ByVal inProc As Boolean) As Boolean
            Dim token As Byte = If(inProc, DoneInProcToken, DoneToken)
            Dim statements As List(Of String)
            Try
                statements = SqlDialect.Statements(sql)
            Catch ex As Exception
                statements = New List(Of String) From {sql}
            End Try
            If statements.Count = 0 AndAlso Not inProc Then Done(w, token, 0, 0, 0)
            For i As Integer = 0 To statements.Count - 1
                Dim more As Integer = If(inProc OrElse i < statements.Count - 1, DoneMore, 0)
                Try
                    Using cmd As New SqliteCommand(statements(i), db)
                        If parameters IsNot Nothing Then
                            For Each p As KeyValuePair(Of String, Object) In parameters
                                If p.Key.Length > 0 Then cmd.Parameters.AddWithValue(p.Key, p.Value)
                            Next
                        End If
                        Using reader As SqliteDataReader = cmd.ExecuteReader()
                            If reader.FieldCount > 0 Then
                                Dim rows As Long = WriteRows(reader, w)
                                Done(w, token, more Or DoneCount, &HC1, rows)
                            Else
                                Dim command As Integer = CommandCode(statements(i))
                                Done(w, token, more Or If(command <> 0, DoneCount, 0), command, Math.Max(reader.RecordsAffected, 0))
                            End If
                        End Using
                    End Using
                Catch ex As Exception
                    ' Every failure goes out as error 50000 with severity 16, whereas SQL Server
                    ' gives each error its own number and severity. Client code that checks
                    ' SqlException.Number therefore sees only 50000 here.
                    ErrorToken(w, 50000, 1, 16, SqliteMessage(ex))
                    Done(w, token, If(inProc, DoneMore, 0) Or DoneError, 0, 0)
                    Return False
                End Try
            Next
            Return True
        End Function

        ' SQLite's own message, without the "SQLite error" line Mono.Data.Sqlite puts first.
        Private Shared Function SqliteMessage(ByVal ex As Exception) As String
            Dim lines() As String = ex.Message.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            If lines.Length > 1 AndAlso TypeOf ex Is SqliteException Then Return String.Join(" ", lines, 1, lines.Length - 1)
            Return String.Join(" ", lines)
        End Function

        ' The DONE CurCmd of a statement: SELECT, INSERT, DELETE or UPDATE, else 0 (no count).
        Private Shared Function CommandCode(ByVal statement As String) As Integer
            Dim t As String = statement.TrimStart().ToUpperInvariant()
            If t.StartsWith("SELECT") Then Return &HC1
            If t.StartsWith("INSERT") Then Return &HC3
            If t.StartsWith("DELETE") Then Return &HC4
            If t.StartsWith("UPDATE") Then Return &HC5
            Return 0
        End Function

#End Region

#Region "Parameters"

        Private Shared Function ReadBVarChar(ByVal r As BinaryReader) As String
            Dim chars As Integer = r.ReadByte()
            Return Encoding.Unicode.GetString(r.ReadBytes(chars * 2))
        End Function

        ' A parameter's TYPE_INFO and value, as a value SQLite binds (dates as its text).
        Private Shared Function ReadValue(ByVal r As BinaryReader) As Object
            Dim type As Byte = r.ReadByte()
            Select Case type
                Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR, NCHAR, VARCHAR, CHAR
                    Dim maxLength As Integer = r.ReadUInt16()
                    r.ReadBytes(5) ' collation
                    Dim data() As Byte
                    If maxLength = &HFFFF Then
                        data = ReadPlp(r)
                    Else
                        Dim length As Integer = r.ReadUInt16()
                        data = If(length = &HFFFF, Nothing, r.ReadBytes(length))
                    End If
                    If data Is Nothing Then Return DBNull.Value
                    If type = &HE7 OrElse type = &HEF Then Return Encoding.Unicode.GetString(data)
                    Return Encoding.GetEncoding(28591).GetString(data)
                Case &H63, &H23 ' NTEXT, TEXT (SqlClient sends a long @stmt as NTEXT)
                    r.ReadInt32() ' max length
                    r.ReadBytes(5) ' collation
                    Dim length As Integer = r.ReadInt32()
                    If length < 0 Then Return DBNull.Value
                    Dim data() As Byte = r.ReadBytes(length)
                    Return If(type = &H63, Encoding.Unicode.GetString(data), Encoding.GetEncoding(28591).GetString(data))
                Case &H26, &H6D, &H68, &H6F ' INTN, FLTN, BITN, DATETIMN
                    r.ReadByte() ' max length
                    Dim length As Integer = r.ReadByte()
                    If length = 0 Then Return DBNull.Value
                    If type = &H26 Then
                        Select Case length
                            Case 1 : Return CLng(r.ReadByte())
                            Case 2 : Return CLng(r.ReadInt16())
                            Case 4 : Return CLng(r.ReadInt32())
                            Case Else : Return r.ReadInt64()
                        End Select
                    ElseIf type = &H6D Then
                        Return If(length = 4, CDbl(r.ReadSingle()), r.ReadDouble())
                    ElseIf type = &H68 Then
                        Return CLng(If(r.ReadByte() <> 0, 1, 0))
                    ElseIf length = 8 Then
                        Dim days As Integer = r.ReadInt32()
                        Dim ticks As Long = r.ReadUInt32()
                        Return DateText(New Date(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks * 10 / 3.0)))
                    Else
                        Dim days As Integer = r.ReadUInt16()
                        Dim minutes As Integer = r.ReadUInt16()
                        Return DateText(New Date(1900, 1, 1).AddDays(days).AddMinutes(minutes))
                    End If
                Case &H6A, &H6C ' DECIMALN, NUMERICN
                    r.ReadByte() ' max length
                    r.ReadByte() ' precision
                    Dim scale As Byte = r.ReadByte()
                    Dim length As Integer = r.ReadByte()
                    If length = 0 Then Return DBNull.Value
                    Dim positive As Boolean = r.ReadByte() = 1
                    Dim magnitude(15) As Byte
                    Array.Copy(r.ReadBytes(length - 1), magnitude, length - 1)
                    Dim value As New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), Not positive, scale)
                    ' Decimal and numeric parameters are bound as doubles here, so they lose the
                    ' exact value that SQL Server keeps.
                    Return CDbl(value)
                Case Else
                    ' Parameter types outside this list, such as uniqueidentifier, varbinary or
                    ' datetime2, fail here, while SQL Server accepts them.
                    Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported.")
            End Select
        End Function

        ' A PLP value (varchar(max) and the like): total length, chunks, a zero terminator.
        Private Shared Function ReadPlp(ByVal r As BinaryReader) As Byte()
            Dim total As ULong = r.ReadUInt64()
            If total = ULong.MaxValue Then Return Nothing
            Dim data As New MemoryStream
            Do
                Dim chunk As Integer = CInt(r.ReadUInt32())
                If chunk = 0 Then Exit Do
                data.Write(r.ReadBytes(chunk), 0, chunk)
            Loop
            Return data.ToArray()
        End Function

        Private Shared Function DateText(ByVal d As Date) As String
            Return d.ToString(If(d.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), CultureInfo.InvariantCulture)
        End Function

#End Region

#Region "Results"

        ' COLMETADATA and a ROW per row: the column's declared type when it comes from a table,
        ' else the type its values have. Returns the row count.
        Private Shared Function WriteRows(ByVal reader As SqliteDataReader, ByVal w As TokenWriter) As Long
            Dim n As Integer = reader.FieldCount
            Dim declared(n - 1) As String
            For i As Integer = 0 To n - 1
                declared(i) = reader.GetDataTypeName(i)
            Next
            Dim rows As New List(Of Object())
            While reader.Read()
                Dim row(n - 1) As Object
                For i As Integer = 0 To n - 1
                    row(i) = reader.GetValue(i)
                Next
                rows.Add(row)
            End While

            Dim kinds(n - 1) As Kind
            Dim sizes(n - 1) As Integer
            w.U8(&H81)
            w.U16(n)
            For i As Integer = 0 To n - 1
                kinds(i) = ColumnKind(declared(i), rows, i)
                w.I32(0)  ' user type
                w.U16(1)  ' nullable
                ' Result columns come back only as int or bigint, float, bit, datetime or
                ' nvarchar, and binary values arrive as hexadecimal text. SQL Server instead sends
                ' each column's own type, such as decimal, varbinary or datetime2.
                Select Case kinds(i)
                    Case Kind.Int
                        sizes(i) = 4
                        If declared(i).ToUpperInvariant().Contains("BIGINT") Then sizes(i) = 8
                        For Each row As Object() In rows
                            If Not IsDBNull(row(i)) AndAlso (Convert.ToInt64(row(i)) > Integer.MaxValue OrElse Convert.ToInt64(row(i)) < Integer.MinValue) Then sizes(i) = 8
                        Next
                        w.U8(&H26)
                        w.U8(sizes(i))
                    Case Kind.Float
                        w.U8(&H6D)
                        w.U8(8)
                    Case Kind.Bit
                        w.U8(&H68)
                        w.U8(1)
                    Case Kind.DateTime
                        w.U8(&H6F)
                        w.U8(8)
                    Case Kind.Text
                        sizes(i) = MaxChars
                        For Each row As Object() In rows
                            If Not IsDBNull(row(i)) AndAlso AsText(row(i)).Length > MaxChars Then sizes(i) = 0 ' nvarchar(max)
                        Next
                        w.U8(&HE7)
                        w.U16(If(sizes(i) = 0, &HFFFF, MaxChars * 2))
                        w.Bytes(Collation)
                End Select
                w.BVarChar(reader.GetName(i))
            Next

            For Each row As Object() In rows
                w.U8(&HD1)
                For i As Integer = 0 To n - 1
                    WriteValue(w, kinds(i), sizes(i), row(i))
                Next
            Next
            Return rows.Count
        End Function

        Private Shared Function ColumnKind(ByVal declared As String, ByVal rows As List(Of Object()), ByVal i As Integer) As Kind
            Dim d As String = If(declared, "").ToUpperInvariant()
            Dim k As Kind
            If d.Contains("INT") Then
                k = Kind.Int
            ElseIf d.Contains("CHAR") OrElse d.Contains("TEXT") OrElse d.Contains("CLOB") Then
                k = Kind.Text
            ElseIf d.Contains("FLOA") OrElse d.Contains("REAL") OrElse d.Contains("DOUB") OrElse d.Contains("DEC") OrElse d.Contains("NUM") OrElse d.Contains("MONEY") Then
                k = Kind.Float
            ElseIf d.Contains("DATE") OrElse d.Contains("TIME") Then
                k = Kind.DateTime
            ElseIf d = "BIT" Then
                k = Kind.Bit
            Else
                Return Inferred(rows, i)
            End If
            For Each row As Object() In rows
                If Not Fits(k, row(i)) Then Return Inferred(rows, i)
            Next
            Return k
        End Function

        ' The type a column without a declared type takes from its values: text if any is text.
        Private Shared Function Inferred(ByVal rows As List(Of Object()), ByVal i As Integer) As Kind
            Dim seen As New List(Of Kind)
            For Each row As Object() In rows
                Dim v As Object = row(i)
                If IsDBNull(v) OrElse v Is Nothing Then Continue For
                If IsInteger(v) Then
                    seen.Add(Kind.Int)
                ElseIf TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then
                    seen.Add(Kind.Float)
                ElseIf TypeOf v Is Date Then
                    seen.Add(Kind.DateTime)
                Else
                    seen.Add(Kind.Text)
                End If
            Next
            If seen.Count = 0 OrElse seen.Contains(Kind.Text) Then Return Kind.Text
            If seen.Contains(Kind.DateTime) Then Return If(seen.TrueForAll(Function(s) s = Kind.DateTime), Kind.DateTime, Kind.Text)
            If seen.Contains(Kind.Float) Then Return Kind.Float
            Return Kind.Int
        End Function

        Private Shared Function Fits(ByVal k As Kind, ByVal v As Object) As Boolean
            If IsDBNull(v) OrElse v Is Nothing Then Return True
            Select Case k
                Case Kind.Int : Return IsInteger(v)
                Case Kind.Bit : Return IsInteger(v) OrElse TypeOf v Is Boolean
                Case Kind.Float : Return IsInteger(v) OrElse TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal
                Case Kind.DateTime
                    Dim d As Date
                    Return AsDate(v, d) AndAlso d.Year >= 1753
                Case Else : Return True
            End Select
        End Function

        Private Shared Function IsInteger(ByVal v As Object) As Boolean
            Return TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse
                   TypeOf v Is SByte OrElse TypeOf v Is UShort OrElse TypeOf v Is UInteger
        End Function

        ' A date from SQLite: a DateTime, or text such as 'yyyy-MM-dd HH:mm:ss'.
        Private Shared Function AsDate(ByVal v As Object, ByRef d As Date) As Boolean
            If TypeOf v Is Date Then
                d = CDate(v)
                Return True
            End If
            If Not TypeOf v Is String Then Return False
            Return Date.TryParseExact(CStr(v), New String() {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm"},
                                      CultureInfo.InvariantCulture, DateTimeStyles.None, d)
        End Function

        Private Shared Function AsText(ByVal v As Object) As String
            If TypeOf v Is String Then Return CStr(v)
            If TypeOf v Is Date Then Return DateText(CDate(v))
            If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
            If TypeOf v Is Byte() Then Return BitConverter.ToString(CType(v, Byte())).Replace("-", "")
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        Private Shared Sub WriteValue(ByVal w As TokenWriter, ByVal k As Kind, ByVal size As Integer, ByVal v As Object)
            If IsDBNull(v) OrElse v Is Nothing Then
                If k <> Kind.Text Then
                    w.U8(0)
                ElseIf size = 0 Then
                    w.I64(-1) ' PLP null
                Else
                    w.U16(&HFFFF)
                End If
                Return
            End If
            Select Case k
                Case Kind.Int
                    w.U8(size)
                    If size = 4 Then w.I32(CInt(Convert.ToInt64(v))) Else w.I64(Convert.ToInt64(v))
                Case Kind.Float
                    w.U8(8)
                    w.Bytes(BitConverter.GetBytes(Convert.ToDouble(v, CultureInfo.InvariantCulture)))
                Case Kind.Bit
                    w.U8(1)
                    w.U8(If(Convert.ToInt64(v) <> 0, 1, 0))
                Case Kind.DateTime
                    Dim d As Date
                    AsDate(v, d)
                    Dim days As Integer = (d.Date - New Date(1900, 1, 1)).Days
                    Dim ticks As Long = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 3 / 10))
                    If ticks >= 300L * 86400 Then
                        days += 1
                        ticks = 0
                    End If
                    w.U8(8)
                    w.I32(days)
                    w.I32(CInt(ticks))
                Case Kind.Text
                    Dim data() As Byte = Encoding.Unicode.GetBytes(AsText(v))
                    If size = 0 Then
                        w.I64(data.Length)
                        If data.Length > 0 Then
                            w.I32(data.Length)
                            w.Bytes(data)
                        End If
                        w.I32(0)
                    Else
                        w.U16(data.Length)
                        w.Bytes(data)
                    End If
            End Select
        End Sub

#End Region

#Region "Tokens"

        Private Shared Sub Done(ByVal w As TokenWriter, ByVal token As Byte, ByVal status As Integer, ByVal command As Integer, ByVal count As Long)
            w.U8(token)
            w.U16(status)
            w.U16(command)
            w.I64(count)
        End Sub

        Private Shared Sub ErrorToken(ByVal w As TokenWriter, ByVal number As Integer, ByVal state As Integer, ByVal severity As Integer, ByVal message As String)
            If message.Length > MaxChars Then message = message.Substring(0, MaxChars)
            Dim body As New TokenWriter
            body.I32(number)
            body.U8(state)
            body.U8(severity)
            body.U16(message.Length)
            body.Bytes(Encoding.Unicode.GetBytes(message))
            body.BVarChar(Environment.MachineName)
            body.BVarChar("")  ' procedure
            ' The procedure name is always empty and the line is always 1, whereas SQL Server
            ' reports where the error arose.
            body.I32(1)        ' line
            w.Token(&HAA, body)
        End Sub

        ' ENVCHANGE with B_VARCHAR / B_VARBYTE values; the length byte counts characters for text.
        Private Shared Sub EnvChange(ByVal w As TokenWriter, ByVal type As Byte, ByVal newValue() As Byte, ByVal oldValue() As Byte)
            Dim body As New TokenWriter
            body.U8(type)
            body.U8(If(type = 7 OrElse type >= 8, newValue.Length, newValue.Length \ 2))
            body.Bytes(newValue)
            body.U8(If(type = 7 OrElse type >= 8, oldValue.Length, oldValue.Length \ 2))
            body.Bytes(oldValue)
            w.Token(&HE3, body)
        End Sub

        Private Shared Function Unicode(ByVal s As String) As Byte()
            Return Encoding.Unicode.GetBytes(s)
        End Function

#End Region

    End Class

    ''' <summary>Little-endian token bytes for a response.</summary>
    Friend Class TokenWriter
        Private ReadOnly buffer As New MemoryStream

        Public Sub U8(ByVal v As Integer)
            buffer.WriteByte(CByte(v And &HFF))
        End Sub
        Public Sub U16(ByVal v As Integer)
            U8(v)
            U8(v >> 8)
        End Sub
        Public Sub U16BigEndian(ByVal v As Integer)
            U8(v >> 8)
            U8(v)
        End Sub
        Public Sub I32(ByVal v As Integer)
            Bytes(BitConverter.GetBytes(v))
        End Sub
        Public Sub I64(ByVal v As Long)
            Bytes(BitConverter.GetBytes(v))
        End Sub
        Public Sub Bytes(ByVal data() As Byte)
            buffer.Write(data, 0, data.Length)
        End Sub
        Public Sub BVarChar(ByVal s As String)
            U8(s.Length)
            Bytes(Encoding.Unicode.GetBytes(s))
        End Sub
        ''' <summary>A token with a USHORT length before its body.</summary>
        Public Sub Token(ByVal type As Byte, ByVal body As TokenWriter)
            Dim data() As Byte = body.ToArray()
            U8(type)
            U16(data.Length)
            Bytes(data)
        End Sub
        Public Function ToArray() As Byte()
            Return buffer.ToArray()
        End Function
        Public ReadOnly Property Length As Long
            Get
                Return buffer.Length
            End Get
        End Property
        Public Sub Clear()
            buffer.SetLength(0)
        End Sub
    End Class

End Namespace
