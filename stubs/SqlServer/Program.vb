' Stand-in for Microsoft SQL Server, which is not to be had here. It speaks the part of TDS 7.4
' that System.Data.SqlClient uses with the site (PRELOGIN without encryption, LOGIN7, SQL batches
' and sp_executesql calls) and hands each statement unchanged to SQLite.
' Arguments: port, database file, then the .sql files to run at start, in order.
Module Program

    Private ReadOnly Gate As New Object
    Private ConnectionString As String

    Sub Main(args As String())
        ConnectionString = "Data Source=" & args(1)
        Using conn = Open(), cmd = conn.CreateCommand()
            For Each script In args.Skip(2)
                cmd.CommandText = File.ReadAllText(script)
                cmd.ExecuteNonQuery()
            Next
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Threading.Thread(Sub() Serve(client)).Start()
        Loop
    End Sub

    Private Function Open() As SqliteConnection
        Dim conn As New SqliteConnection(ConnectionString)
        conn.Open()
        conn.CreateFunction("LEN", Function(s As String) s?.TrimEnd(" "c).Length)
        Return conn
    End Function

    Private Sub Serve(client As TcpClient)
        Using conn = Open(), stream = client.GetStream()
            Do
                Dim type As Byte
                Dim data = ReadMessage(stream, type)
                If data Is Nothing Then Exit Do
                Dim reply As New MemoryStream
                Dim w As New BinaryWriter(reply)
                Select Case type
                    Case &H12 ' PRELOGIN: VERSION 15.0, ENCRYPTION not supported
                        w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2})
                    Case &H10 ' LOGIN7: LOGINACK for TDS 7.4, the default collation, DONE
                        ' The login is accepted without looking at the user name or password,
                        ' whereas SQL Server rejects bad credentials.
                        w.Write(CByte(&HAD)) : w.Write(CUShort(22)) : w.Write(CByte(1)) : w.Write(New Byte() {&H74, 0, 0, 4})
                        WriteBVarChar(w, "SQLite") : w.Write(New Byte() {15, 0, 0, 0})
                        w.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0})
                        WriteDone(w, 0, 0)
                    Case 1 ' SQL batch: ALL_HEADERS, then the text
                        Dim skip = BitConverter.ToInt32(data, 0)
                        Execute(conn, Encoding.Unicode.GetString(data, skip, data.Length - skip), New Dictionary(Of String, Object), w)
                    Case 3 ' RPC: sp_executesql with the statement, its declaration, then the parameters
                        Dim pos = BitConverter.ToInt32(data, 0)
                        pos += If(BitConverter.ToUInt16(data, pos) = &HFFFF, 4, 2 + 2 * BitConverter.ToUInt16(data, pos)) + 2
                        Dim values As New Dictionary(Of String, Object)
                        Do While pos < data.Length
                            Dim name = Encoding.Unicode.GetString(data, pos + 1, 2 * data(pos))
                            pos += 2 + 2 * data(pos)
                            values(If(name = "", "#" & values.Count, name)) = ReadValue(data, pos)
                        Loop
                        Execute(conn, values("#0"), values.Where(Function(p) p.Key.StartsWith("@")).ToDictionary(Function(p) p.Key, Function(p) p.Value), w)
                    ' Any other message type, such as a transaction manager request, only gets an
                    ' empty DONE here; SQL Server would act on it.
                    Case Else
                        WriteDone(w, 0, 0)
                End Select
                Send(stream, reply.ToArray())
            Loop
        End Using
    End Sub

    ''' <summary>Reads the packets of one message, up to the one that ends it.</summary>
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header) Then Return Nothing
            type = header(0)
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadFully(stream, body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFully(stream As Stream, buffer As Byte()) As Boolean
        Dim done = 0
        While done < buffer.Length
            Dim n = stream.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    ''' <summary>Sends a reply as tabular-result packets of at most 4096 bytes.</summary>
    Private Sub Send(stream As Stream, payload As Byte())
        Dim offset = 0, packet As Byte = 1
        Do
            Dim size = Math.Min(4088, payload.Length - offset)
            Dim last = offset + size = payload.Length
            stream.Write(New Byte() {4, If(last, 1, 0), CByte((size + 8) >> 8), CByte((size + 8) And 255), 0, 0, packet, 0}, 0, 8)
            stream.Write(payload, offset, size)
            offset += size : packet = CByte((packet + 1) And 255)
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>One parameter value of the types that SqlClient sends for String, Integer and Boolean.</summary>
    Private Function ReadValue(data As Byte(), ByRef pos As Integer) As Object
        Dim type = data(pos)
        pos += 1
        If type = &HE7 Then ' NVARCHAR
            If BitConverter.ToUInt16(data, pos) = &HFFFF Then ' (max): partly length-prefixed chunks
                pos += 7
                Dim total = BitConverter.ToUInt64(data, pos)
                pos += 8
                If total = UInt64.MaxValue Then Return DBNull.Value
                Dim chunks As New MemoryStream
                Do
                    Dim size = BitConverter.ToInt32(data, pos)
                    chunks.Write(data, pos + 4, size)
                    pos += 4 + size
                    If size = 0 Then Exit Do
                Loop
                Return Encoding.Unicode.GetString(chunks.ToArray())
            End If
            Dim length = BitConverter.ToUInt16(data, pos + 7)
            pos += 9
            If length = &HFFFF Then Return DBNull.Value
            pos += length
            Return Encoding.Unicode.GetString(data, pos - length, length)
        End If
        ' INTN (&H26) and BITN (&H68): maximum length, actual length, little-endian value
        Dim actual = data(pos + 1)
        pos += 2 + actual
        If actual = 0 Then Return DBNull.Value
        Dim value As Long = 0
        For i = actual - 1 To 0 Step -1
            value = (value << 8) Or data(pos - actual + i)
        Next
        If actual < 8 AndAlso (value >> (8 * actual - 1)) = 1 AndAlso type <> &H68 Then value -= 1L << (8 * actual)
        Return value
    End Function

    Private Sub Execute(conn As SqliteConnection, sql As String, values As Dictionary(Of String, Object), w As BinaryWriter)
        ' Statements from all connections run one at a time under this lock, unlike SQL Server,
        ' which runs sessions concurrently.
        SyncLock Gate
            Try
                Using cmd = conn.CreateCommand()
                    cmd.CommandText = sql
                    For Each p In values
                        cmd.Parameters.AddWithValue(p.Key, p.Value)
                    Next
                    Using reader = cmd.ExecuteReader()
                        Do
                            If reader.FieldCount > 0 Then WriteResult(reader, w)
                        Loop While reader.NextResult()
                        WriteDone(w, If(reader.RecordsAffected >= 0, &H10, 0), Math.Max(reader.RecordsAffected, 0))
                    End Using
                End Using
            Catch ex As SqliteException
                ' Every SQLite error is reported as error number 50000 at severity 16 with
                ' SQLite's own text, not SQL Server's number and message for that failure.
                Dim message = ex.Message
                w.Write(CByte(&HAA)) : w.Write(CUShort(26 + 2 * message.Length))
                w.Write(50000) : w.Write(CByte(1)) : w.Write(CByte(16))
                w.Write(CUShort(message.Length)) : w.Write(Encoding.Unicode.GetBytes(message))
                WriteBVarChar(w, "SQLite") : WriteBVarChar(w, "") : w.Write(1)
                WriteDone(w, 2, 0)
            End Try
        End SyncLock
    End Sub

    ''' <summary>COLMETADATA, a ROW per row and DONE for one result set.</summary>
    Private Sub WriteResult(reader As SqliteDataReader, w As BinaryWriter)
        Dim count = reader.FieldCount
        Dim declared = Enumerable.Range(0, count).Select(Function(i) reader.GetDataTypeName(i).ToUpperInvariant()).ToArray()
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim row(count - 1) As Object
            reader.GetValues(row)
            rows.Add(row)
        End While
        ' the value's size: 1 bit, 4 int, 8 bigint, 0 nvarchar
        Dim sizes(count - 1) As Integer
        w.Write(CByte(&H81)) : w.Write(CUShort(count))
        For i = 0 To count - 1
            Dim column = i
            Dim present = rows.Select(Function(r) r(column)).Where(Function(v) Not IsDBNull(v)).ToList()
            ' Column types are inferred, not declared: BIT by declared name, int or bigint when
            ' every non-null value is an integer, and nvarchar otherwise. So a floating-point or
            ' all-null column reaches the client as text, whereas SQL Server sends the column's
            ' real type.
            If declared(i).Contains("BIT") Then
                sizes(i) = 1 : w.Write(0) : w.Write(CUShort(1)) : w.Write(New Byte() {&H68, 1})
            ElseIf present.Count > 0 AndAlso present.All(Function(v) TypeOf v Is Long) Then
                sizes(i) = If(present.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), 4, 8)
                w.Write(0) : w.Write(CUShort(1)) : w.Write(New Byte() {&H26, CByte(sizes(i))})
            Else
                sizes(i) = 0 : w.Write(0) : w.Write(CUShort(1)) : w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
            End If
            WriteBVarChar(w, reader.GetName(i))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i = 0 To count - 1
                Dim value = row(i)
                If sizes(i) = 0 Then
                    If IsDBNull(value) Then w.Write(CUShort(&HFFFF)) : Continue For
                    Dim bytes = Encoding.Unicode.GetBytes(Convert.ToString(value))
                    w.Write(CUShort(bytes.Length)) : w.Write(bytes)
                ElseIf IsDBNull(value) Then
                    w.Write(CByte(0))
                ElseIf sizes(i) = 1 Then
                    w.Write(CByte(1)) : w.Write(CByte(If(CLng(value) <> 0, 1, 0)))
                ElseIf sizes(i) = 4 Then
                    w.Write(CByte(4)) : w.Write(CInt(value))
                Else
                    w.Write(CByte(8)) : w.Write(CLng(value))
                End If
            Next
        Next
        WriteDone(w, &H11, rows.Count)
    End Sub

    Private Sub WriteDone(w As BinaryWriter, status As Integer, count As Long)
        w.Write(CByte(&HFD)) : w.Write(CUShort(status)) : w.Write(CUShort(0)) : w.Write(count)
    End Sub

    Private Sub WriteBVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length)) : w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

End Module
