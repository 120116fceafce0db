' A stand-in for SQL Server, for running and testing the library where no SQL Server can be had; it
' is not SQL Server. It listens on 127.0.0.1, speaks as much TDS as System.Data.SqlClient uses (no
' encryption) and hands all SQL to one in-memory SQLite database through Microsoft.Data.Sqlite. The
' .sql files it starts with are split on GO lines; CREATE PROCEDURE is kept by name with its
' parameters and body, which run on SQLite when a client calls the procedure.
Public Class SqlServerStandIn
    Private ReadOnly db As New SqliteConnection("Data Source=:memory:")
    Private ReadOnly procedures As New Dictionary(Of String, (Params As String(), Body As String))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly listener As TcpListener

    ''' <summary>The port it listens on; a port of 0 asks for a free one.</summary>
    Public ReadOnly Property Port As Integer

    ''' <summary>Runs the .sql files, then listens. A failing batch throws.</summary>
    Public Sub New(files As IEnumerable(Of String), Optional port As Integer = 1433)
        db.Open()
        RunStatements("PRAGMA foreign_keys = ON", Nothing, New Tokens, &HFD)
        For Each name In files
            For Each batch In Regex.Split(File.ReadAllText(name), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Dim out As New Tokens
                RunBatch(batch, out)
                If out.Failure IsNot Nothing Then Throw New InvalidDataException($"{name}: {out.Failure}")
            Next
        Next
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Me.Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim accepting As New Thread(AddressOf Accept) With {.IsBackground = True}
        accepting.Start()
    End Sub

    Private Sub Accept()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim serving As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            serving.Start()
        Loop
    End Sub

    ' Reads each request, which may span packets, and answers it; calls run one at a time.
    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Dim header(7) As Byte
            Try
                Do
                    Dim request As New MemoryStream
                    Do
                        stream.ReadExactly(header)
                        Dim body(header(2) * 256 + header(3) - 9) As Byte
                        stream.ReadExactly(body)
                        request.Write(body)
                    Loop Until (header(1) And 1) = 1
                    request.Position = 0
                    Dim out As New Tokens
                    SyncLock db
                        Answer(header(0), New BinaryReader(request), out)
                    End SyncLock
                    out.Send(stream)
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    Private Sub Answer(type As Byte, request As BinaryReader, out As Tokens)
        Select Case type
            Case &H12 ' pre-login: version 16.0, encryption not supported
                out.W.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
            Case &H10 ' login: database, collation, packet size, then LOGINACK for TDS 7.4
                out.EnvChange(1, "master")
                out.Sized(&HE3, Sub(w) w.Write(New Byte() {7, 5, 9, 4, &HD0, 0, &H34, 0}))
                out.EnvChange(4, "4096")
                out.Sized(&HAD, Sub(w)
                                    w.Write(New Byte() {1, &H74, 0, 0, 4})
                                    Tokens.BVarChar(w, "SQL Server stand-in")
                                    w.Write(New Byte() {16, 0, 0, 0})
                                End Sub)
                out.Done(&HFD, 0, 0)
            Case 1 ' SQL batch, after ALL_HEADERS
                request.BaseStream.Position = request.ReadInt32()
                RunBatch(Encoding.Unicode.GetString(request.ReadBytes(CInt(request.BaseStream.Length))), out)
                out.Done(&HFD, 0, 0)
            Case 3 ' RPC, after ALL_HEADERS: the procedure's name, option flags, then the parameters
                request.BaseStream.Position = request.ReadInt32()
                Dim length = request.ReadUInt16()
                Dim name = If(length = &HFFFF, "#" & request.ReadUInt16(), ReadString(request, length))
                request.ReadUInt16()
                Dim args As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                Do While request.BaseStream.Position < request.BaseStream.Length
                    Dim param = ReadString(request, request.ReadByte())
                    Dim status = request.ReadByte()
                    Dim value = ReadValue(request)
                    ' With the default flag (how SqlClient sends Nothing) it counts as not supplied.
                    If (status And 2) = 0 Then args(param) = value
                Loop
                RunProcedure(name, args, out)
            Case Else ' attention
                out.Done(&HFD, &H20, 0)
        End Select
    End Sub

    Private Shared Function ReadString(request As BinaryReader, length As Integer) As String
        Return Encoding.Unicode.GetString(request.ReadBytes(length * 2))
    End Function

    ' A parameter's TYPE_INFO and value, for the types that SqlClient sends for the library's calls.
    Private Shared Function ReadValue(request As BinaryReader) As Object
        Dim type = request.ReadByte()
        Select Case type
            Case &H26, &H6D, &H6F ' INTN, FLTN, DATETIMN: maximum length, then a length and the value
                request.ReadByte()
                Dim value = request.ReadBytes(request.ReadByte())
                If value.Length = 0 Then Return DBNull.Value
                If type = &H6D Then Return If(value.Length = 4, BitConverter.ToSingle(value), BitConverter.ToDouble(value))
                If type = &H6F Then Return #1/1/1900#.AddDays(BitConverter.ToInt32(value)).AddMilliseconds(Math.Round(BitConverter.ToInt32(value, 4) / 0.3))
                Array.Resize(value, 8)
                Return BitConverter.ToInt64(value)
            Case &HE7 ' NVARCHAR: maximum length and collation; PLP chunks when the maximum is 0xFFFF
                Dim maximum = request.ReadUInt16()
                request.ReadBytes(5)
                If maximum < &HFFFF Then
                    Dim length = request.ReadUInt16()
                    Return If(length = &HFFFF, DBNull.Value, Encoding.Unicode.GetString(request.ReadBytes(length)))
                End If
                If request.ReadInt64() = -1 Then Return DBNull.Value
                Dim text As New MemoryStream
                Do
                    Dim chunk = request.ReadInt32()
                    If chunk = 0 Then Return Encoding.Unicode.GetString(text.ToArray())
                    text.Write(request.ReadBytes(chunk))
                Loop
            Case &H63 ' NTEXT: maximum length and collation, then a four-byte length
                request.ReadInt32()
                request.ReadBytes(5)
                Dim length = request.ReadInt32()
                Return If(length = -1, DBNull.Value, Encoding.Unicode.GetString(request.ReadBytes(length)))
        End Select
        Throw New NotSupportedException($"TDS type 0x{type:X2}")
    End Function

    ' Keeps a CREATE PROCEDURE; runs anything else on SQLite, with IDENTITY keys as rowid aliases that,
    ' as on SQL Server, never hand out a number again.
    Private Sub RunBatch(sql As String, out As Tokens)
        sql = Regex.Replace(sql, "^\s*--.*$", "", RegexOptions.Multiline)
        Dim create = Regex.Match(sql, "^\s*CREATE\s+PROC(?:EDURE)?\s+(\w+)(.*?)\bAS\b(.*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        If create.Success Then
            Dim params = From p As Match In Regex.Matches(create.Groups(2).Value, "@\w+") Select p.Value
            procedures(create.Groups(1).Value) = (params.ToArray(), create.Groups(3).Value)
        Else
            RunStatements(Regex.Replace(sql, "\bINT\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase), Nothing, out, &HFD)
        End If
    End Sub

    ' Runs a kept procedure with its parameters bound by name, or fails as SQL Server does.
    Private Sub RunProcedure(name As String, args As Dictionary(Of String, Object), out As Tokens)
        Dim procedure As (Params As String(), Body As String) = Nothing
        If Not procedures.TryGetValue(name, procedure) Then
            out.Fail(2812, $"Could not find stored procedure '{name}'.")
            out.Done(&HFE, 2, 0)
            Return
        End If
        Dim missing = procedure.Params.FirstOrDefault(Function(p) Not args.ContainsKey(p))
        If missing IsNot Nothing Then
            out.Fail(201, $"Procedure or function '{name}' expects parameter '{missing}', which was not supplied.")
            out.Done(&HFE, 2, 0)
            Return
        End If
        RunStatements(procedure.Body, procedure.Params.ToDictionary(Function(p) p, Function(p) args(p)), out, &HFF)
        out.W.Write(CByte(&H79)) ' RETURNSTATUS 0
        out.W.Write(0)
        out.Done(&HFE, 0, 0)
    End Sub

    ' Runs each statement on SQLite and answers with its rows and count, or its error, then the
    ' token done (DONE in a batch, DONEINPROC in a procedure).
    Private Sub RunStatements(sql As String, args As Dictionary(Of String, Object), out As Tokens, done As Byte)
        For Each statement As Match In Regex.Matches(sql, "(?:[^;']|'[^']*')+")
            If statement.Value.Trim() = "" Then Continue For
            Using command As New SqliteCommand(statement.Value, db)
                If args IsNot Nothing Then
                    For Each arg In args
                        command.Parameters.AddWithValue(arg.Key, arg.Value)
                    Next
                End If
                Try
                    Using reader = command.ExecuteReader()
                        out.Done(done, &H11, If(reader.FieldCount > 0, out.Rows(reader), Math.Max(0, reader.RecordsAffected)))
                    End Using
                Catch ex As Exception
                    Dim number = 50000
                    If TypeOf ex Is SqliteException Then
                        Select Case CType(ex, SqliteException).SqliteExtendedErrorCode
                            Case 1555, 2067 : number = 2627 ' PRIMARY KEY, UNIQUE
                            Case 1299 : number = 515 ' NOT NULL
                            Case 787 : number = 547 ' FOREIGN KEY
                        End Select
                    End If
                    out.Fail(number, ex.Message)
                    out.Done(done, 3, 0)
                End Try
            End Using
        Next
    End Sub
End Class

''' <summary>The tokens of one answer, sent in packets of type 4.</summary>
Friend Class Tokens
    Public ReadOnly W As New BinaryWriter(New MemoryStream)
    ''' <summary>The message of the last error written, if any.</summary>
    Public Failure As String
    Private Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Public Shared Sub BVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ' A token with a two-byte length before its body.
    Public Sub Sized(token As Byte, body As Action(Of BinaryWriter))
        Dim part As New MemoryStream
        body(New BinaryWriter(part))
        W.Write(token)
        W.Write(CUShort(part.Length))
        W.Write(part.ToArray())
    End Sub

    Public Sub EnvChange(type As Byte, value As String)
        Sized(&HE3, Sub(w)
                        w.Write(type)
                        BVarChar(w, value)
                        BVarChar(w, value)
                    End Sub)
    End Sub

    Public Sub Done(token As Byte, status As Integer, count As Long)
        W.Write(token)
        W.Write(CUShort(status))
        W.Write(CUShort(0))
        W.Write(count)
    End Sub

    Public Sub Fail(number As Integer, message As String)
        Failure = message
        Sized(&HAA, Sub(w)
                        w.Write(number)
                        w.Write(New Byte() {1, 16})
                        w.Write(CUShort(message.Length))
                        w.Write(Encoding.Unicode.GetBytes(message))
                        BVarChar(w, "")
                        BVarChar(w, "")
                        w.Write(1)
                    End Sub)
    End Sub

    ''' <summary>
    ''' COLMETADATA and a ROW a row, each column as int, float, datetime or nvarchar by its declared
    ''' type, or by its values where SQLite knows none. Returns the row count.
    ''' </summary>
    Public Function Rows(reader As SqliteDataReader) As Integer
        Dim table As New List(Of Object())
        Dim types(reader.FieldCount - 1) As Byte
        Do While reader.Read()
            Dim row(types.Length - 1) As Object
            reader.GetValues(row)
            table.Add(row)
            For i = 0 To types.Length - 1
                If types(i) = 0 AndAlso Not IsDBNull(row(i)) Then types(i) = TdsType(reader.GetDataTypeName(i))
            Next
        Loop
        W.Write(CByte(&H81))
        W.Write(CUShort(types.Length))
        For i = 0 To types.Length - 1
            If types(i) = 0 Then types(i) = &HE7
            W.Write(0)
            W.Write(CUShort(1))
            W.Write(types(i))
            If types(i) = &H26 Then W.Write(CByte(4))
            If types(i) = &H6D OrElse types(i) = &H6F Then W.Write(CByte(8))
            If types(i) = &HE7 Then
                W.Write(CUShort(8000))
                W.Write(Collation)
            End If
            BVarChar(W, reader.GetName(i))
        Next
        For Each row In table
            W.Write(CByte(&HD1))
            For i = 0 To types.Length - 1
                Dim value = row(i)
                If IsDBNull(value) Then
                    If types(i) = &HE7 Then W.Write(UShort.MaxValue) Else W.Write(CByte(0))
                    Continue For
                End If
                Select Case types(i)
                    Case &H26
                        W.Write(CByte(4))
                        W.Write(CInt(value))
                    Case &H6D
                        W.Write(CByte(8))
                        W.Write(CDbl(value))
                    Case &H6F ' days since 1900 and three-hundredths of a second since midnight
                        Dim moment = Date.Parse(CStr(value), Globalization.CultureInfo.InvariantCulture)
                        W.Write(CByte(8))
                        W.Write((moment.Date - #1/1/1900#).Days)
                        W.Write(CInt(Math.Round(moment.TimeOfDay.TotalMilliseconds * 0.3)))
                    Case Else
                        Dim text = Encoding.Unicode.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                        W.Write(CUShort(text.Length))
                        W.Write(text)
                End Select
            Next
        Next
        Return table.Count
    End Function

    Private Shared Function TdsType(declared As String) As Byte
        declared = declared.ToUpperInvariant()
        If declared.Contains("INT") Then Return &H26
        If declared.Contains("DATE") Then Return &H6F
        If declared.Contains("FLOA") OrElse declared.Contains("REAL") OrElse declared.Contains("DOUB") Then Return &H6D
        Return &HE7
    End Function

    Public Sub Send(stream As Stream)
        Dim data = CType(W.BaseStream, MemoryStream).ToArray()
        Dim offset = 0, id = 1
        Do
            Dim size = Math.Min(4088, data.Length - offset)
            Dim last = If(offset + size = data.Length, 1, 0)
            stream.Write(New Byte() {4, last, (size + 8) >> 8, (size + 8) And 255, 0, 0, id And 255, 0})
            stream.Write(data, offset, size)
            offset += size
            id += 1
        Loop Until offset = data.Length
    End Sub
End Class

Module Program
    ' dotnet run --project stubs/SqlServer -- db/schema.sql [more.sql ...] [--port N]
    Sub Main(args As String())
        Dim files As New List(Of String), port = 1433
        For i = 0 To args.Length - 1
            If args(i) = "--port" Then
                i += 1
                port = CInt(args(i))
            Else
                files.Add(args(i))
            End If
        Next
        Dim server As New SqlServerStandIn(files, port)
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1,{server.Port}")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
