' Part of the SQL Server stand-in (stubs/, see Program.vb), which hands SqlClient's SQL to PostgreSQL.

Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks
Imports Npgsql

''' <summary>
''' One client connection: PRELOGIN, the TLS handshake, LOGIN7, then SQL batches run in PostgreSQL
''' and attentions that cancel them.
''' </summary>
Public Class TdsSession

    Private ReadOnly mClient As TcpClient
    Private mStream As Stream
    Private mPacketSize As Integer = 4096
    Private mPg As NpgsqlConnection

    ' The running batch: its command, its response so far, and whether the client asked to cancel
    ' it. mLock keeps the batch's end and an attention apart.
    Private ReadOnly mLock As New Object
    Private mRunning As NpgsqlCommand
    Private mResponse As TdsTokens
    Private mAttention As Boolean
    Private mBatch As Task = Task.CompletedTask

    Public Sub New(client As TcpClient)
        mClient = client
    End Sub

    Public Sub Run()
        Try
            Dim network As Stream = mClient.GetStream()
            Dim type As Byte
            ' The client's PRELOGIN options are read and dropped, so every client gets the same
            ' fixed reply, whereas SQL Server shapes its answer to the client's encryption
            ' request.
            If ReadMessage(network, type) Is Nothing Then Return
            mStream = network
            Send(&H4, PreLoginResponse())
            Dim wrapper As New TlsOverTdsStream(network)
            Dim tls As New SslStream(wrapper)
            tls.AuthenticateAsServer(Certificate)
            wrapper.Wrapped = False
            mStream = tls
            Do
                Dim data() As Byte = ReadMessage(mStream, type)
                If data Is Nothing Then Exit Do
                Select Case type
                    Case &H10
                        If Not Login(data) Then Exit Do
                    Case &H1
                        mBatch.Wait()
                        StartBatch(data)
                    Case &H6
                        Attention()
                    Case Else
                        ' RPC requests, such as the parameterized commands SqlClient sends through
                        ' sp_executesql, land here and fail, where SQL Server would run them.
                        Dim tokens As New TdsTokens
                        tokens.Message(50000, 16, "The SQL Server stand-in runs SQL batches only.")
                        tokens.Done(TdsTokens.DONE_ERROR, 0, 0)
                        Send(tokens)
                End Select
            Loop
        Catch ex As Exception
            Console.WriteLine("Connection ended: " & ex.Message)
        Finally
            mBatch.Wait()
            mPg?.Dispose()
            mClient.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Version 15.0.2000, encryption on, the instance accepted, no MARS.
    ''' </summary>
    Private Shared Function PreLoginResponse() As Byte()
        Return {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                15, 0, 7, &HD0, 0, 0, 1, 0, 0}
    End Function

    Private Shared Function LoginText(data() As Byte, at As Integer) As String
        Return Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, at), BitConverter.ToUInt16(data, at + 2) * 2)
    End Function

    Private Function Login(data() As Byte) As Boolean
        mPacketSize = BitConverter.ToInt32(data, 8)
        Dim user As String = LoginText(data, 40)
        ' LOGIN7 carries the password with each byte's halves swapped and XORed with A5.
        Dim password() As Byte = Encoding.Unicode.GetBytes(LoginText(data, 44))
        For i As Integer = 0 To password.Length - 1
            Dim b As Integer = password(i) Xor &HA5
            password(i) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        Dim pgSettings As New NpgsqlConnectionStringBuilder With {
            .Host = Settings("PG_HOST"), .Port = CInt(Settings("PG_PORT")),
            .Username = user, .Password = Encoding.Unicode.GetString(password)}
        Dim database As String = LoginText(data, 68)
        If database <> "" Then pgSettings.Database = database

        Dim tokens As New TdsTokens
        Try
            mPg = New NpgsqlConnection(pgSettings.ConnectionString)
            AddHandler mPg.Notice, Sub(sender, e) mResponse?.Message(0, 0, e.Notice.MessageText)
            mPg.Open()
        Catch ex As Exception
            Console.WriteLine("Login of '" & user & "' refused: " & ex.Message)
            tokens.Message(18456, 14, "Login failed for user '" & user & "'.")
            tokens.Done(TdsTokens.DONE_ERROR, 0, 0)
            Send(tokens)
            Return False
        End Try
        tokens.EnvChange(1, mPg.Database, "master")
        tokens.CollationChange()
        tokens.LoginAck()
        tokens.EnvChange(4, mPacketSize.ToString(), mPacketSize.ToString())
        tokens.Done(0, 0, 0)
        Send(tokens)
        Return True
    End Function

    Private Sub StartBatch(data() As Byte)
        ' The ALL_HEADERS block, with its transaction descriptor, is skipped unread, unlike SQL
        ' Server, which uses it.
        Dim headersLength As Integer = BitConverter.ToInt32(data, 0)
        Dim sql As String = Encoding.Unicode.GetString(data, headersLength, data.Length - headersLength)
        ' T-SQL's three-part name database.dbo.object: PostgreSQL reaches one database a connection,
        ' so the object is read from the dbo schema of the connection's own database.
        sql = Regex.Replace(sql, "\b[A-Za-z_][\w$]*\.dbo\.", "dbo.", RegexOptions.IgnoreCase)
        Dim command As New NpgsqlCommand(sql, mPg) With {.CommandTimeout = 0}
        SyncLock mLock
            mRunning = command
            mResponse = New TdsTokens
            mAttention = False
        End SyncLock
        mBatch = Task.Run(Sub() Execute(command))
    End Sub

    Private Sub Execute(command As NpgsqlCommand)
        Dim tokens As TdsTokens = mResponse
        Try
            Using reader As NpgsqlDataReader = command.ExecuteReader()
                Do
                    If reader.FieldCount > 0 Then WriteResultSet(tokens, reader)
                Loop While reader.NextResult()
                reader.Close()
                Dim count As Integer = reader.RecordsAffected
                ' The whole batch ends with one DONE token carrying the affected count Npgsql
                ' gives for it, where SQL Server sends one per statement.
                tokens.Done(If(count >= 0, TdsTokens.DONE_COUNT, 0), TdsTokens.CMD_OTHER, Math.Max(count, 0))
            End Using
        Catch ex As Exception
            ' Every PostgreSQL error becomes number 50000 at severity 16, so SqlException.Number
            ' cannot tell errors apart as it can against SQL Server.
            tokens.Message(50000, 16, If(TryCast(ex, PostgresException)?.MessageText, ex.Message))
            tokens.Done(TdsTokens.DONE_ERROR, TdsTokens.CMD_OTHER, 0)
        End Try
        SyncLock mLock
            If mAttention Then
                ' A cancelled batch answers with the attention's acknowledgement alone.
                tokens = New TdsTokens
                tokens.Done(TdsTokens.DONE_ATTN, 0, 0)
            End If
            mRunning = Nothing
            mResponse = Nothing
            Send(tokens)
        End SyncLock
    End Sub

    Private Shared Sub WriteResultSet(tokens As TdsTokens, reader As NpgsqlDataReader)
        Dim names As New List(Of String)
        Dim kinds As New List(Of TdsTokens.Kind)
        For i As Integer = 0 To reader.FieldCount - 1
            names.Add(reader.GetName(i))
            kinds.Add(TdsTokens.KindOf(reader.GetFieldType(i)))
        Next
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        End While
        ' A numeric column travels with the largest scale among its values.
        Dim scales As New List(Of Integer)
        For i As Integer = 0 To kinds.Count - 1
            Dim column As Integer = i
            scales.Add(If(kinds(i) <> TdsTokens.Kind.Numeric, 0,
                rows.Where(Function(r) TypeOf r(column) Is Decimal).
                     Select(Function(r) (Decimal.GetBits(CDec(r(column)))(3) >> 16) And &HFF).DefaultIfEmpty(0).Max()))
        Next
        tokens.ColumnMetadata(names, kinds, scales)
        For Each values As Object() In rows
            tokens.Row(values, kinds, scales)
        Next
        tokens.Done(TdsTokens.DONE_COUNT Or TdsTokens.DONE_MORE, TdsTokens.CMD_SELECT, rows.Count)
    End Sub

    Private Sub Attention()
        SyncLock mLock
            If mRunning Is Nothing Then
                Dim tokens As New TdsTokens
                tokens.Done(TdsTokens.DONE_ATTN, 0, 0)
                Send(tokens)
            Else
                mAttention = True
                mRunning.Cancel()
            End If
        End SyncLock
    End Sub

    Private Sub Send(tokens As TdsTokens)
        Send(&H4, tokens.Data.ToArray())
    End Sub

    ''' <summary>
    ''' Sends one message, split into packets of the negotiated size.
    ''' </summary>
    Private Sub Send(type As Byte, payload() As Byte)
        SyncLock mLock
            Dim offset As Integer = 0
            Dim id As Integer = 1
            Do
                Dim n As Integer = Math.Min(mPacketSize - 8, payload.Length - offset)
                Dim packet(n + 7) As Byte
                packet(0) = type
                packet(1) = If(offset + n >= payload.Length, CByte(1), CByte(0))
                packet(2) = CByte((n + 8) >> 8)
                packet(3) = CByte((n + 8) And &HFF)
                packet(6) = CByte(id And &HFF)
                Array.Copy(payload, offset, packet, 8, n)
                mStream.Write(packet, 0, packet.Length)
                offset += n
                id += 1
            Loop While offset < payload.Length
            mStream.Flush()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reads the packets of one message; Nothing when the client has gone.
    ''' </summary>
    Private Shared Function ReadMessage(s As Stream, ByRef type As Byte) As Byte()
        Dim data As New MemoryStream
        Do
            Dim header() As Byte = ReadExactly(s, 8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim payload() As Byte = ReadExactly(s, ((CInt(header(2)) << 8) Or header(3)) - 8)
            If payload Is Nothing Then Return Nothing
            data.Write(payload, 0, payload.Length)
            If (header(1) And 1) <> 0 Then Return data.ToArray()
        Loop
    End Function

    Friend Shared Function ReadExactly(s As Stream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = s.Read(buffer, done, count - done)
            If n = 0 Then Return Nothing
            done += n
        End While
        Return buffer
    End Function

End Class
