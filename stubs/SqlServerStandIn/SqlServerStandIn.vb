' SQL Server stand-in for SMessage's tests and tries: SQL Server cannot be had on these machines.
' A small TDS 7.4 server on 127.0.0.1 that keeps its data in SQLite (Mono.Data.Sqlite), which does
' the real work. It speaks only what System.Data.SqlClient sends for this program: PRELOGIN
' without encryption, LOGIN7 (any login is taken), SQL batches, RPC sp_executesql, transaction
' requests (begin, commit, rollback), and it turns the few T-SQL forms that SQLite lacks into
' SQLite's. An empty database gets the schema file at start.
' Usage: mono SqlServerStandIn.exe <port> <database file> <schema .sql>
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Mono.Data.Sqlite

''' <summary>
''' Serves TDS on the loopback port, with one background thread per accepted client, until the
''' process ends. Each session reads a whole request message and writes the reply tokens into a
''' memory buffer, sending that buffer in packets only after the request is handled. So when any
''' step throws, the half-written reply is dropped and replaced by one error token and DONE.
''' Statements reach SQLite through Translate, and each result set goes out with column types picked
''' from its values.
''' </summary>
Module SqlServerStandIn
    Private DatabaseFile As String
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, 0, &H34}

    Sub Main(ByVal args As String())
        DatabaseFile = args(1)
        Using db = Open()
            If CLng(New SqliteCommand("SELECT COUNT(*) FROM sqlite_master", db).ExecuteScalar()) = 0 Then
                Run(db, Translate(File.ReadAllText(args(2))))
            End If
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New Thread(Sub() Serve(client))
            session.IsBackground = True
            session.Start()
        Loop
    End Sub

    Private Function Open() As SqliteConnection
        Dim db As New SqliteConnection("Data Source=" & DatabaseFile & ";Version=3")
        db.Open()
        Return db
    End Function

    Private Sub Run(ByVal db As SqliteConnection, ByVal sql As String)
        Using command As New SqliteCommand(sql, db)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>One session: one SQLite connection, so a transaction belongs to its session.</summary>
    Private Sub Serve(ByVal client As TcpClient)
        Dim transactionId As Long = 0
        Try
            Using connection = client, db = Open()
                Dim stream = client.GetStream()
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    If message Is Nothing Then Exit Do
                    Dim answer As New MemoryStream
                    Dim w As New BinaryWriter(answer, Encoding.Unicode)
                    Try
                        Select Case type
                            Case &H12 ' PRELOGIN: version 11.0, encryption not supported, no instance, no MARS
                                w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2, 0, 0})
                            Case &H10 ' LOGIN7
                                Token(w, &HE3, {1}, BVarChar("SMessage"), BVarChar("master"))
                                Token(w, &HE3, {7, 5}, Collation, {0})
                                Token(w, &HE3, {4}, BVarChar("4096"), BVarChar("4096"))
                                Token(w, &HAD, {1, &H74, 0, 0, 4}, BVarChar("SMessage stand-in"), {11, 0, 0, 0})
                                Done(w, 0, 0, 0)
                            Case &H1 ' SQL batch
                                Dim skip = BitConverter.ToInt32(message, 0)
                                Execute(db, Encoding.Unicode.GetString(message, skip, message.Length - skip), New List(Of KeyValuePair(Of String, Object)), w)
                            Case &H3 ' RPC
                                Rpc(db, message, w)
                            Case &HE ' transaction manager request
                                TransactionRequest(db, message, transactionId, w)
                            Case Else
                                Throw New NotSupportedException("TDS packet type " & type)
                        End Select
                    Catch ex As Exception
                        ' Every failure goes out as error number 50000 at severity 16, carrying
                        ' SQLite's or .NET's message text, whatever the cause; SQL Server would
                        ' send its own error number and wording.
                        answer.SetLength(0)
                        SendError(w, ex.Message)
                    End Try
                    w.Flush()
                    Send(stream, answer.ToArray())
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub

    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not Fill(stream, header) Then Return Nothing
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            If Not Fill(stream, data) Then Return Nothing
            body.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return body.ToArray()
    End Function

    Private Function Fill(ByVal stream As Stream, ByVal buffer As Byte()) As Boolean
        Dim count = 0
        While count < buffer.Length
            Dim read = stream.Read(buffer, count, buffer.Length - count)
            If read = 0 Then Return False
            count += read
        End While
        Return True
    End Function

    ''' <summary>Sends a reply as tabular-result packets of at most 4096 bytes.</summary>
    Private Sub Send(ByVal stream As Stream, ByVal data As Byte())
        Dim offset = 0
        Do
            Dim size = Math.Min(4088, data.Length - offset)
            Dim status As Byte = If(offset + size = data.Length, 1, 0)
            stream.Write(New Byte() {4, status, (size + 8) >> 8, (size + 8) And 255, 0, 0, 1, 0}, 0, 8)
            stream.Write(data, offset, size)
            offset += size
        Loop Until offset = data.Length
    End Sub

    Private Sub Token(ByVal w As BinaryWriter, ByVal kind As Byte, ByVal ParamArray parts As Byte()())
        w.Write(kind)
        w.Write(CUShort(parts.Sum(Function(part) part.Length)))
        For Each part In parts
            w.Write(part)
        Next
    End Sub

    Private Function BVarChar(ByVal text As String) As Byte()
        Return {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

    Private Sub Done(ByVal w As BinaryWriter, ByVal status As Integer, ByVal command As Integer, ByVal count As Long)
        w.Write(CByte(&HFD))
        w.Write(CUShort(status))
        w.Write(CUShort(command))
        w.Write(count)
    End Sub

    Private Sub SendError(ByVal w As BinaryWriter, ByVal message As String)
        Token(w, &HAA, BitConverter.GetBytes(50000), {1, 16}, BitConverter.GetBytes(CUShort(message.Length)),
              Encoding.Unicode.GetBytes(message), BVarChar("SMessage"), BVarChar(""), BitConverter.GetBytes(1))
        Done(w, 2, 0, 0)
    End Sub

    ''' <summary>sp_executesql: the statement, its declarations, then the named values.</summary>
    Private Sub Rpc(ByVal db As SqliteConnection, ByVal message As Byte(), ByVal w As BinaryWriter)
        Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
        r.ReadBytes(r.ReadInt32() - 4)
        Dim nameLength = r.ReadUInt16()
        Dim procedure = If(nameLength = &HFFFF, CStr(r.ReadUInt16()), Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2)))
        If procedure <> "10" And procedure <> "sp_executesql" Then Throw New NotSupportedException("RPC " & procedure)
        r.ReadUInt16()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            r.ReadByte()
            values.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
        End While
        Execute(db, CStr(values(0).Value), values.Skip(2), w)
    End Sub

    ''' <summary>Reads one parameter value: nvarchar or nchar (also as max), or datetime.</summary>
    Private Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type = r.ReadByte()
        If type = &H6F Then
            r.ReadByte()
            If r.ReadByte() = 0 Then Return DBNull.Value
            Dim days = r.ReadInt32()
            Return New Date(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(r.ReadUInt32() / 0.3))
        ElseIf type <> &HE7 And type <> &HEF Then
            Throw New NotSupportedException("parameter type " & type)
        End If
        Dim maximum = r.ReadUInt16()
        r.ReadBytes(5)
        If maximum <> &HFFFF Then
            Dim size = r.ReadUInt16()
            Return If(size = &HFFFF, DBNull.Value, Encoding.Unicode.GetString(r.ReadBytes(size)))
        End If
        If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
        Dim text As New MemoryStream
        Do
            Dim chunk = r.ReadInt32()
            If chunk = 0 Then Return Encoding.Unicode.GetString(text.ToArray())
            text.Write(r.ReadBytes(chunk), 0, chunk)
        Loop
    End Function

    Private Sub TransactionRequest(ByVal db As SqliteConnection, ByVal message As Byte(), ByRef id As Long, ByVal w As BinaryWriter)
        Dim request = BitConverter.ToUInt16(message, BitConverter.ToInt32(message, 0))
        If request = 5 Then id += 1
        Dim descriptor = BitConverter.GetBytes(id)
        Select Case request
            Case 5 ' begin
                Run(db, "BEGIN")
                Token(w, &HE3, {8, 8}, descriptor, {0})
            Case 7, 8 ' commit, rollback
                Try
                    Run(db, If(request = 7, "COMMIT", "ROLLBACK"))
                Catch ex As SqliteException When request = 8 ' nothing left to roll back
                End Try
                Token(w, &HE3, {request + 2, 0, 8}, descriptor)
            Case Else
                Throw New NotSupportedException("transaction request " & request)
        End Select
        Done(w, 0, 0, 0)
    End Sub

    ''' <summary>N'' literals, CONVERT(NCHAR(8), column, 112) and an INT IDENTITY(1,1) key in SQLite's terms.</summary>
    Private Function Translate(ByVal sql As String) As String
        sql = Regex.Replace(sql, "(?<![\w'])N'", "'", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "CONVERT\s*\(\s*NCHAR\s*\(\s*8\s*\)\s*,\s*([\w.]+)\s*,\s*112\s*\)", "strftime('%Y%m%d',$1)", RegexOptions.IgnoreCase)
        Return Regex.Replace(sql, "\bINT\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>Runs a batch in SQLite and writes every result set, then the final DONE.</summary>
    Private Sub Execute(ByVal db As SqliteConnection, ByVal sql As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)), ByVal w As BinaryWriter)
        Using command As New SqliteCommand(Translate(sql), db)
            For Each value In values
                ' Date parameters are stored as text in this fixed format, so SQLite compares and
                ' sorts them as strings; SQL Server keeps them as datetime values.
                command.Parameters.AddWithValue(value.Key, If(TypeOf value.Value Is Date, Format(value.Value, "yyyy-MM-dd HH:mm:ss.fff"), value.Value))
            Next
            Using reader = command.ExecuteReader()
                Do
                    If reader.FieldCount > 0 Then WriteRows(reader, w)
                Loop While reader.NextResult()
                Done(w, If(reader.RecordsAffected < 0, 0, &H10), 0, Math.Max(reader.RecordsAffected, 0))
            End Using
        End Using
    End Sub

    ''' <summary>Column types: bigint, datetime or nvarchar(max), from the values themselves.</summary>
    Private Sub WriteRows(ByVal reader As SqliteDataReader, ByVal w As BinaryWriter)
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim row(reader.FieldCount - 1) As Object
            reader.GetValues(row)
            rows.Add(row)
        End While
        Dim kinds(reader.FieldCount - 1) As TypeCode
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For i = 0 To reader.FieldCount - 1
            Dim column = i
            Dim first = rows.FirstOrDefault(Function(row) Not IsDBNull(row(column)))
            ' A column is typed by its first non-null value, not by its declared type. A SQLite
            ' integer such as COUNT(*) therefore arrives as bigint and reaches the client as
            ' Int64, where SQL Server's COUNT(*) gives int.
            kinds(i) = Type.GetTypeCode(If(first Is Nothing, reader.GetFieldType(i), first(i).GetType()))
            w.Write(0)
            w.Write(CUShort(1))
            Select Case kinds(i)
                Case TypeCode.Boolean, TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                    kinds(i) = TypeCode.Int64
                    w.Write(New Byte() {&H26, 8})
                Case TypeCode.DateTime
                    w.Write(New Byte() {&H6F, 8})
                Case Else
                    kinds(i) = TypeCode.String
                    w.Write(CByte(&HE7))
                    w.Write(UShort.MaxValue)
                    w.Write(Collation)
            End Select
            w.Write(BVarChar(reader.GetName(i)))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i = 0 To row.Length - 1
                Dim value = row(i)
                If kinds(i) = TypeCode.String Then
                    If IsDBNull(value) Then
                        w.Write(ULong.MaxValue)
                        Continue For
                    End If
                    Dim text = Encoding.Unicode.GetBytes(CStr(value))
                    w.Write(CULng(text.Length))
                    If text.Length > 0 Then w.Write(text.Length) : w.Write(text)
                    w.Write(0)
                ElseIf IsDBNull(value) Then
                    w.Write(CByte(0))
                Else
                    w.Write(CByte(8))
                    If kinds(i) = TypeCode.Int64 Then w.Write(CLng(value))
                    If kinds(i) = TypeCode.DateTime Then
                        w.Write((CDate(value).Date - New Date(1900, 1, 1)).Days)
                        w.Write(CUInt(Math.Round(CDate(value).TimeOfDay.TotalMilliseconds * 0.3)))
                    End If
                End If
            Next
        Next
        Done(w, &H11, &HC1, rows.Count)
    End Sub
End Module
