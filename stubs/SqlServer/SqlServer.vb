' Stand-in for SQL Server, which can't be had here. It listens on 127.0.0.1 at the port given and speaks
' enough of the TDS protocol (MS-TDS) for Mono's System.Data.SqlClient: PRELOGIN without encryption, LOGIN7,
' SQL batches, sp_executesql RPC requests, transaction manager requests, result sets, counts and errors.
' Each statement runs on one SQLite database file through Mono.Data.Sqlite, with one SQLite connection for
' each client connection. A new database file gets the schema file given.
' Usage: mono SqlServer.exe <port> <database file> <schema file>
Module SqlServer
    Private strDbFile As String
    Private lngTransNo As Long

    Sub Main(ByVal args As String())
        strDbFile = args(1)
        If Not File.Exists(strDbFile) Then
            Using cn As SqliteConnection = Open()
                Run(cn, "PRAGMA journal_mode=WAL;" & File.ReadAllText(args(2)))
            End Using
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & args(0) & ", database " & strDbFile)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim thread As New Thread(Sub() Serve(client))
            thread.IsBackground = True
            thread.Start()
        Loop
    End Sub

    Private Function Open() As SqliteConnection
        Dim cn As New SqliteConnection("Data Source=" & strDbFile)
        cn.Open()
        Run(cn, "PRAGMA busy_timeout=10000")
        Return cn
    End Function

    Private Sub Run(ByVal cn As SqliteConnection, ByVal sql As String)
        Using cmd As SqliteCommand = cn.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim cn As SqliteConnection = Open()
            Dim stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim msg As Byte() = ReadMessage(stream, type)
                    If msg Is Nothing Then Exit Do
                    Dim out As New BinaryWriter(New MemoryStream())
                    Select Case type
                        Case &H12 : PreLogin(out)
                        Case &H10 : LoginAck(out)
                        Case &H1 : Execute(cn, out, Encoding.Unicode.GetString(msg, BitConverter.ToInt32(msg, 0), msg.Length - BitConverter.ToInt32(msg, 0)), New Dictionary(Of String, Object), &HFD)
                        Case &H3 : Rpc(cn, out, msg)
                        Case &HE : Transaction(cn, out, msg)
                        Case &H6 : Done(out, &HFD, &H20, 0, -1)
                    End Select
                    Send(stream, CType(out.BaseStream, MemoryStream).ToArray())
                Loop
            Catch ex As IOException
            Finally
                cn.Dispose()
            End Try
        End Using
    End Sub

    Private Function ReadExact(ByVal stream As Stream, ByVal count As Integer) As Byte()
        Dim buf(count - 1) As Byte
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = stream.Read(buf, got, count - got)
            If n = 0 Then Return Nothing
            got += n
        End While
        Return buf
    End Function

    '讀一則訊息（可跨數個封包）
    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim data As New MemoryStream()
        Do
            Dim header As Byte() = ReadExact(stream, 8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim body As Byte() = ReadExact(stream, (CInt(header(2)) << 8 Or header(3)) - 8)
            If body Is Nothing Then Return Nothing
            data.Write(body, 0, body.Length)
            If (header(1) And 1) = 1 Then Return data.ToArray()
        Loop
    End Function

    '回應以 4096 位元組的封包送出
    Private Sub Send(ByVal stream As Stream, ByVal data As Byte())
        Dim offset As Integer = 0, packetId As Integer = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 0, CByte(packetId And &HFF), 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            packetId += 1
            If last Then Exit Do
        Loop
    End Sub

    Private Sub PreLogin(ByVal out As BinaryWriter)
        ' VERSION, ENCRYPTION (not supported), INSTOPT, MARS (off)
        out.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2, 0, 0})
    End Sub

    ''' <summary>
    ''' Serve calls this without passing the LOGIN7 message, so any login name and password are
    ''' accepted, while SQL Server checks them. The reply always names master as the current
    ''' database.
    ''' </summary>
    Private Sub LoginAck(ByVal out As BinaryWriter)
        Dim name As String = "SQL Server stand-in"
        out.Write(CByte(&HAD))
        out.Write(CUShort(10 + name.Length * 2))
        out.Write(New Byte() {1, &H74, 0, 0, 4})
        BVarChar(out, name)
        out.Write(New Byte() {15, 0, 7, &HD0})
        EnvChange(out, 1, UnicodeBVar("master"), UnicodeBVar("master"))
        EnvChange(out, 7, New Byte() {5, 9, 4, &HD0, 0, &H34}, New Byte() {0})
        EnvChange(out, 4, UnicodeBVar("4096"), UnicodeBVar("4096"))
        Done(out, &HFD, 0, 0, -1)
    End Sub

    Private Sub BVarChar(ByVal out As BinaryWriter, ByVal text As String)
        out.Write(UnicodeBVar(text))
    End Sub

    Private Function UnicodeBVar(ByVal text As String) As Byte()
        Return New Byte() {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

    Private Sub EnvChange(ByVal out As BinaryWriter, ByVal envType As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        out.Write(CByte(&HE3))
        out.Write(CUShort(1 + newValue.Length + oldValue.Length))
        out.Write(envType)
        out.Write(newValue)
        out.Write(oldValue)
    End Sub

    ' DONE (FD), DONEPROC (FE) or DONEINPROC (FF); a count of -1 is left out
    Private Sub Done(ByVal out As BinaryWriter, ByVal token As Byte, ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long)
        out.Write(token)
        out.Write(CUShort(status Or If(count >= 0, &H10, 0)))
        out.Write(CUShort(curCmd))
        out.Write(Math.Max(count, 0L))
    End Sub

    ' TM_BEGIN_XACT, TM_COMMIT_XACT, TM_ROLLBACK_XACT
    Private Sub Transaction(ByVal cn As SqliteConnection, ByVal out As BinaryWriter, ByVal msg As Byte())
        Dim request As Integer = BitConverter.ToUInt16(msg, BitConverter.ToInt32(msg, 0))
        ' Each transaction request takes a new number from the counter. So COMMIT and ROLLBACK
        ' report an old descriptor that differs from the one BEGIN returned. SQL Server reports
        ' the descriptor of the transaction that is ending.
        Dim descriptor As Byte() = BitConverter.GetBytes(Interlocked.Increment(lngTransNo))
        Try
            Select Case request
                Case 5
                    Run(cn, "BEGIN")
                    EnvChange(out, 8, New Byte() {8}.Concat(descriptor).ToArray(), New Byte() {0})
                Case 7, 8
                    Run(cn, If(request = 7, "COMMIT", "ROLLBACK"))
                    EnvChange(out, CByte(If(request = 7, 9, 10)), New Byte() {0}, New Byte() {8}.Concat(descriptor).ToArray())
            End Select
            Done(out, &HFD, 0, 0, -1)
        Catch ex As Exception
            SqlError(out, ex.Message, &HFD)
        End Try
    End Sub

    Private Sub SqlError(ByVal out As BinaryWriter, ByVal message As String, ByVal doneToken As Byte)
        message = Regex.Replace(message, "\s+", " ")
        out.Write(CByte(&HAA))
        out.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + 1 + 4))
        out.Write(50000)
        out.Write(New Byte() {1, 16})
        out.Write(CUShort(message.Length))
        out.Write(Encoding.Unicode.GetBytes(message))
        out.Write(New Byte() {0, 0})
        out.Write(1)
        Done(out, doneToken, 2, 0, -1)
    End Sub

    ' sp_executesql: the statement, its parameter list, then the parameters by name
    Private Sub Rpc(ByVal cn As SqliteConnection, ByVal out As BinaryWriter, ByVal msg As Byte())
        Dim r As New BinaryReader(New MemoryStream(msg))
        r.ReadBytes(r.ReadInt32() - 4)
        Dim nameLength As Integer = r.ReadUInt16()
        Dim procId As Integer = If(nameLength = &HFFFF, r.ReadUInt16(), -1)
        Dim procName As String = If(procId < 0, Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2)), "")
        r.ReadUInt16()
        Dim values As New List(Of Object)
        Dim params As New Dictionary(Of String, Object)
        Try
            While r.BaseStream.Position < msg.Length
                Dim name As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                r.ReadByte()
                Dim value As Object = ReadValue(r)
                values.Add(value)
                If values.Count > 2 Then params(name) = value
            End While
            If procId <> 10 AndAlso Not procName.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Only sp_executesql is supported.")
            End If
        Catch ex As Exception
            SqlError(out, ex.Message, &HFE)
            Return
        End Try
        If Execute(cn, out, CStr(values(0)), params, &HFF) Then
            out.Write(CByte(&H79))
            out.Write(0)
            Done(out, &HFE, 0, 0, -1)
        End If
    End Sub

    ' TYPE_INFO and value of an RPC parameter: INTN, FLTN, BITN, NVARCHAR/NCHAR, VARCHAR/CHAR
    Private Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type As Byte = r.ReadByte()
        Select Case type
            Case &H26, &H6D, &H68
                r.ReadByte()
                Dim bytes As Byte() = r.ReadBytes(r.ReadByte())
                Select Case If(bytes.Length = 0, 0, type * 16 + bytes.Length)
                    Case 0 : Return DBNull.Value
                    Case &H261 : Return bytes(0)
                    Case &H262 : Return BitConverter.ToInt16(bytes, 0)
                    Case &H264 : Return BitConverter.ToInt32(bytes, 0)
                    Case &H268 : Return BitConverter.ToInt64(bytes, 0)
                    Case &H6D4 : Return BitConverter.ToSingle(bytes, 0)
                    Case &H6D8 : Return BitConverter.ToDouble(bytes, 0)
                    Case Else : Return bytes(0) <> 0
                End Select
            Case &HE7, &HEF, &HA7, &HAF
                Dim maxLength As Integer = r.ReadUInt16()
                r.ReadBytes(5)
                Dim bytes As Byte()
                If maxLength = &HFFFF Then
                    If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
                    Dim plp As New MemoryStream()
                    Do
                        Dim chunk As Integer = r.ReadInt32()
                        If chunk = 0 Then Exit Do
                        plp.Write(r.ReadBytes(chunk), 0, chunk)
                    Loop
                    bytes = plp.ToArray()
                Else
                    Dim length As Integer = r.ReadUInt16()
                    If length = &HFFFF Then Return DBNull.Value
                    bytes = r.ReadBytes(length)
                End If
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode, Encoding.Default).GetString(bytes)
        End Select
        Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported.")
    End Function

    ''' <summary>
    ''' Runs the statements on SQLite and writes their result sets, counts and end; T-SQL's IsNull( is read as
    ''' SQLite's ifnull(. Returns False after an error, which ends the response.
    ''' </summary>
    Private Function Execute(ByVal cn As SqliteConnection, ByVal out As BinaryWriter, ByVal sql As String, ByVal params As Dictionary(Of String, Object), ByVal doneToken As Byte) As Boolean
        Try
            Using cmd As SqliteCommand = cn.CreateCommand()
                ' Apart from this rewrite, the text goes to SQLite unchanged. T-SQL that SQLite
                ' does not accept fails with SQLite's message instead of running as it would on
                ' SQL Server.
                cmd.CommandText = Regex.Replace(sql, "\bIsNull\s*\(", "ifnull(", RegexOptions.IgnoreCase)
                For Each p As KeyValuePair(Of String, Object) In params
                    If Regex.IsMatch(sql, Regex.Escape(p.Key) & "\b", RegexOptions.IgnoreCase) Then cmd.Parameters.AddWithValue(p.Key, p.Value)
                Next
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then
                            Dim count As Long = WriteResult(out, reader)
                            Done(out, doneToken, 1, &HC1, count)
                        End If
                    Loop While reader.NextResult()
                    Done(out, doneToken, If(doneToken = &HFD, 0, 1), 0, If(reader.RecordsAffected >= 0, reader.RecordsAffected, -1))
                End Using
            End Using
            Return True
        Catch ex As Exception
            SqlError(out, ex.Message, If(doneToken = &HFF, CByte(&HFE), doneToken))
            Return False
        End Try
    End Function

    ' COLMETADATA and ROWs: integer kinds as int, decimal and float as float, text as nvarchar
    Private Function WriteResult(ByVal out As BinaryWriter, ByVal reader As SqliteDataReader) As Long
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        End While
        Dim kinds(reader.FieldCount - 1) As Char
        out.Write(CByte(&H81))
        out.Write(CUShort(reader.FieldCount))
        For i As Integer = 0 To reader.FieldCount - 1
            Dim declared As String = reader.GetDataTypeName(i).ToLowerInvariant()
            Dim sample As Object = rows.Select(Function(v) v(i)).FirstOrDefault(Function(v) Not IsDBNull(v))
            If declared.Contains("int") OrElse (declared = "" AndAlso TypeOf sample Is Long) Then
                kinds(i) = "i"c
            ElseIf Regex.IsMatch(declared, "float|real|doub|dec|num|money") OrElse (declared = "" AndAlso TypeOf sample Is Double) Then
                kinds(i) = "f"c
            Else
                kinds(i) = "s"c
            End If
            out.Write(0)
            out.Write(CUShort(1))
            Select Case kinds(i)
                Case "i"c : out.Write(New Byte() {&H26, 4})
                Case "f"c : out.Write(New Byte() {&H6D, 8})
                Case Else
                    out.Write(CByte(&HE7))
                    out.Write(CUShort(8000))
                    out.Write(New Byte() {9, 4, &HD0, 0, &H34})
            End Select
            BVarChar(out, reader.GetName(i))
        Next
        For Each values As Object() In rows
            out.Write(CByte(&HD1))
            For i As Integer = 0 To values.Length - 1
                Dim isNull As Boolean = IsDBNull(values(i))
                Select Case kinds(i)
                    Case "i"c
                        out.Write(CByte(If(isNull, 0, 4)))
                        If Not isNull Then out.Write(Convert.ToInt32(values(i)))
                    Case "f"c
                        out.Write(CByte(If(isNull, 0, 8)))
                        If Not isNull Then out.Write(Convert.ToDouble(values(i)))
                    Case Else
                        Dim bytes As Byte() = If(isNull, Nothing, Encoding.Unicode.GetBytes(Convert.ToString(values(i))))
                        out.Write(CUShort(If(isNull, &HFFFF, bytes.Length)))
                        If Not isNull Then out.Write(bytes)
                End Select
            Next
        Next
        Return rows.Count
    End Function
End Module
