' Stand-in for Microsoft SQL Server, not SQL Server itself. It speaks enough TDS 7.4 for System.Data.SqlClient:
' pre-login without encryption, login with any user and password, SQL batches and sp_executesql calls with
' NVARCHAR parameters, answered with result sets, row counts or errors. The SQL itself goes unchanged to
' SQLite (Mono.Data.Sqlite), one file a database, made on first use from <schema folder>/<database>.sql, whose
' "int IDENTITY(1,1) PRIMARY KEY" columns become SQLite's INTEGER PRIMARY KEY AUTOINCREMENT.
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' Every failure is sent with the same error number and class here. Real SQL Server sends each
''' error's own number and severity, such as 4060 when the database named at login cannot be opened.
''' </summary>
Public Class SqlServer
    Private ReadOnly schemaFolder As String
    Private ReadOnly dataFolder As String
    ' One statement at a time across all connections, so SQLite never answers "database is locked".
    Private Shared ReadOnly Gate As New Object()
    ' Chinese_PRC_CI_AS: LCID 0x0804 with the case-, kana- and width-insensitive flags.
    Private Shared ReadOnly Collation As Byte() = {&H4, &H8, &HD0, &H0, &H0}
    Private Const PacketSize As Integer = 4096

    Public Sub New(schemaFolder As String, dataFolder As String)
        Me.schemaFolder = schemaFolder
        Me.dataFolder = dataFolder
        Directory.CreateDirectory(dataFolder)
    End Sub

    Public Sub Start(port As Integer)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim accept As New Thread(
            Sub()
                Do
                    Dim client = listener.AcceptTcpClient()
                    Call New Thread(Sub() Serve(client)) With {.IsBackground = True}.Start()
                Loop
            End Sub) With {.IsBackground = True}
        accept.Start()
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim db As SqliteConnection = Nothing
        Using client
            Dim stream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    If message Is Nothing Then Exit Do
                    Dim answer As New MemoryStream()
                    Dim w As New BinaryWriter(answer)
                    Try
                        Select Case type
                            Case &H12 ' PRELOGIN
                                WritePreLogin(w)
                            Case &H10 ' LOGIN7
                                Dim database = LoginDatabase(message)
                                db = Open(database)
                                WriteLoginAck(w, database)
                            Case &H1 ' SQL batch
                                Dim r = Body(message)
                                Dim sql = Encoding.Unicode.GetString(r.ReadBytes(CInt(r.BaseStream.Length - r.BaseStream.Position)))
                                WriteDone(w, &HFD, Execute(db, sql, New Dictionary(Of String, Object), w), &H10)
                            Case &H3 ' RPC
                                WriteRpc(w, db, Body(message))
                            Case Else
                                Throw New NotSupportedException("TDS message type " & type & " is not supported by this stand-in.")
                        End Select
                    Catch ex As Exception
                        answer.SetLength(0)
                        WriteError(w, ex.Message)
                        WriteDone(w, &HFD, 0, &H2)
                    End Try
                    Send(stream, answer.ToArray())
                Loop
            Catch ex As IOException
            Finally
                If db IsNot Nothing Then db.Dispose()
            End Try
        End Using
    End Sub

    ' A message is one or more packets: an 8-byte header (type, status with bit 0 for the last packet,
    ' big-endian length including the header, spid, packet id, window) and its data.
    Private Shared Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Do
            Dim header = ReadExactly(stream, 8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim data = ReadExactly(stream, (CInt(header(2)) << 8 Or header(3)) - 8)
            If data Is Nothing Then Return Nothing
            message.Write(data, 0, data.Length)
            If (header(1) And 1) = 1 Then Return message.ToArray()
        Loop
    End Function

    Private Shared Function ReadExactly(stream As Stream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done = 0
        While done < count
            Dim n = stream.Read(buffer, done, count - done)
            If n = 0 Then Return Nothing
            done += n
        End While
        Return buffer
    End Function

    Private Shared Sub Send(stream As Stream, data As Byte())
        Dim offset = 0
        Dim id As Byte = 1
        Do
            Dim size = Math.Min(PacketSize - 8, data.Length - offset)
            Dim last = offset + size = data.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = id
            Array.Copy(data, offset, packet, 8, size)
            stream.Write(packet, 0, packet.Length)
            offset += size
            id = CByte((id + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    ' Batches and RPCs start with ALL_HEADERS: a total length that counts itself, then the headers.
    Private Shared Function Body(message As Byte()) As BinaryReader
        Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
        r.ReadBytes(CInt(r.ReadUInt32()) - 4)
        Return r
    End Function

    Private Shared Sub WritePreLogin(w As BinaryWriter)
        ' Options as (token, big-endian offset, big-endian length), 0xFF, then the data: VERSION, ENCRYPTION
        ' NOT_SUP, INSTOPT matched, MARS off.
        w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                            11, 0, 0, 0, 0, 0, 2, 0, 0})
    End Sub

    Private Shared Function LoginDatabase(login As Byte()) As String
        ' LOGIN7 keeps (offset, length in characters) pairs after its 36 fixed bytes; the database is the ninth.
        Dim offset = BitConverter.ToUInt16(login, 68)
        Dim length = BitConverter.ToUInt16(login, 70)
        Return Encoding.Unicode.GetString(login, offset, length * 2)
    End Function

    Private Function Open(database As String) As SqliteConnection
        Dim schema = Path.Combine(schemaFolder, database & ".sql")
        ' This stub refuses an empty database name. Real SQL Server opens the login's default
        ' database in that case. It also closes the connection after a failed login, whereas Serve
        ' here answers the error and goes on reading with db still Nothing.
        If database = "" OrElse Not File.Exists(schema) Then Throw New Exception("Cannot open database """ & database & """ requested by the login. The login failed.")
        Dim store = Path.Combine(dataFolder, database & ".db")
        SyncLock Gate
            Dim fresh = Not File.Exists(store)
            Dim db As New SqliteConnection("Data Source=" & store)
            db.Open()
            If fresh Then
                Dim ddl = Regex.Replace(File.ReadAllText(schema), "\bint\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
                Using create As New SqliteCommand(ddl, db)
                    create.ExecuteNonQuery()
                End Using
            End If
            Return db
        End SyncLock
    End Function

    Private Shared Sub WriteLoginAck(w As BinaryWriter, database As String)
        Token(w, &HE3, Sub(t)
                           t.Write(CByte(1))
                           BVarchar(t, database)
                           BVarchar(t, "")
                       End Sub)
        Token(w, &HE3, Sub(t)
                           t.Write(CByte(7))
                           t.Write(CByte(5))
                           t.Write(Collation)
                           t.Write(CByte(0))
                       End Sub)
        Token(w, &HE3, Sub(t)
                           t.Write(CByte(4))
                           ' The packet size is always 4096 in this stub, whatever size the client
                           ' asked for in LOGIN7. Real SQL Server grants the requested size within
                           ' its limits and reports that size here.
                           BVarchar(t, PacketSize.ToString())
                           BVarchar(t, PacketSize.ToString())
                       End Sub)
        ' LOGINACK: interface T-SQL, TDS 7.4 (big-endian), program name, version 11.0.
        Token(w, &HAD, Sub(t)
                           t.Write(New Byte() {1, &H74, 0, 0, 4})
                           BVarchar(t, "SQL Server stand-in")
                           t.Write(New Byte() {11, 0, 0, 0})
                       End Sub)
        WriteDone(w, &HFD, 0, 0)
    End Sub

    ' RPC: 0xFFFF and a well-known procedure id (SqlClient sends 10, sp_executesql), option flags, then
    ' parameters: name, status flags, TYPE_INFO and value.
    Private Sub WriteRpc(w As BinaryWriter, db As SqliteConnection, r As BinaryReader)
        If r.ReadUInt16() <> &HFFFF OrElse r.ReadUInt16() <> 10 Then Throw New NotSupportedException("Only sp_executesql is supported by this stand-in.")
        r.ReadUInt16()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name = New String(r.ReadChars(r.ReadByte()))
            r.ReadByte()
            Dim type = r.ReadByte()
            If type <> &HE7 Then Throw New NotSupportedException("Parameter " & name & " has TDS type " & type & "; this stand-in takes NVARCHAR only.")
            Dim maxLength = r.ReadUInt16()
            r.ReadBytes(5)
            If maxLength = &HFFFF Then Throw New NotSupportedException("Parameter " & name & " is NVARCHAR(MAX); this stand-in takes NVARCHAR(4000) at most.")
            Dim length = r.ReadUInt16()
            values.Add(New KeyValuePair(Of String, Object)(name, If(length = &HFFFF, DBNull.Value, CObj(Encoding.Unicode.GetString(r.ReadBytes(length))))))
        End While
        Dim parameters As New Dictionary(Of String, Object)
        For Each p In values.Skip(2)
            parameters(p.Key) = p.Value
        Next
        Dim count = Execute(db, CStr(values(0).Value), parameters, w)
        WriteDone(w, &HFF, count, &H11)
        w.Write(CByte(&H79))
        w.Write(0)
        WriteDone(w, &HFE, 0, 0)
    End Sub

    ' Runs one statement; a query is written as COLMETADATA and ROW tokens. Returns the rows read or changed.
    Private Shared Function Execute(db As SqliteConnection, sql As String, parameters As Dictionary(Of String, Object), w As BinaryWriter) As Integer
        SyncLock Gate
            Using command As New SqliteCommand(sql, db)
                For Each p In parameters
                    command.Parameters.AddWithValue(p.Key, p.Value)
                Next
                ' Only this reader's first result set is sent back, since NextResult is never
                ' called. Real SQL Server answers a batch with a result set for each query in it.
                Using reader = command.ExecuteReader()
                    If reader.FieldCount = 0 Then Return reader.RecordsAffected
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
                        kinds(i) = Kind(reader.GetDataTypeName(i), rows, i)
                        w.Write(0)
                        w.Write(CUShort(1))
                        Select Case kinds(i)
                            Case TypeCode.Int32 : w.Write(New Byte() {&H26, 4})
                            Case TypeCode.Double : w.Write(New Byte() {&H6D, 8})
                            Case Else
                                w.Write(CByte(&HE7))
                                w.Write(CUShort(8000))
                                w.Write(Collation)
                        End Select
                        BVarchar(w, reader.GetName(i))
                    Next
                    For Each row In rows
                        w.Write(CByte(&HD1))
                        For i = 0 To row.Length - 1
                            Dim value = row(i)
                            If kinds(i) = TypeCode.String Then
                                If IsDBNull(value) Then
                                    w.Write(CUShort(&HFFFF))
                                Else
                                    Dim bytes = Encoding.Unicode.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                                    w.Write(CUShort(bytes.Length))
                                    w.Write(bytes)
                                End If
                            ElseIf IsDBNull(value) Then
                                w.Write(CByte(0))
                            ElseIf kinds(i) = TypeCode.Int32 Then
                                w.Write(CByte(4))
                                w.Write(Convert.ToInt32(value))
                            Else
                                w.Write(CByte(8))
                                w.Write(Convert.ToDouble(value))
                            End If
                        Next
                    Next
                    Return rows.Count
                End Using
            End Using
        End SyncLock
    End Function

    ' int for integer columns, float for real ones, nvarchar for the rest; a column with no declared type
    ' (an expression) takes the type of its first value.
    Private Shared Function Kind(declared As String, rows As List(Of Object()), column As Integer) As TypeCode
        declared = declared.ToUpperInvariant()
        If declared = "" Then
            Dim first = rows.Select(Function(row) row(column)).FirstOrDefault(Function(v) Not IsDBNull(v))
            If TypeOf first Is Long OrElse TypeOf first Is Integer Then Return TypeCode.Int32
            If TypeOf first Is Double Then Return TypeCode.Double
            Return TypeCode.String
        End If
        If declared.Contains("INT") Then Return TypeCode.Int32
        ' DECIMAL and NUMERIC columns go out as float here, so SqlClient reads them as Double.
        ' Real SQL Server sends them as decimal, which SqlClient reads as Decimal.
        If {"REAL", "FLOA", "DOUB", "DECIMAL", "NUMERIC"}.Any(Function(t) declared.Contains(t)) Then Return TypeCode.Double
        Return TypeCode.String
    End Function

    Private Shared Sub WriteError(w As BinaryWriter, message As String)
        ' ERROR: number 50000, state 1, class 16, message, server, procedure, line.
        Token(w, &HAA, Sub(t)
                           t.Write(50000)
                           t.Write(New Byte() {1, 16})
                           t.Write(CUShort(message.Length))
                           t.Write(Encoding.Unicode.GetBytes(message))
                           BVarchar(t, "127.0.0.1")
                           BVarchar(t, "")
                           t.Write(1)
                       End Sub)
    End Sub

    ' DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF): status (0x1 more, 0x2 error, 0x10 count valid),
    ' current command and row count.
    Private Shared Sub WriteDone(w As BinaryWriter, token As Byte, count As Integer, status As UShort)
        w.Write(token)
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(CLng(count))
    End Sub

    Private Shared Sub Token(w As BinaryWriter, type As Byte, body As Action(Of BinaryWriter))
        Dim data As New MemoryStream()
        body(New BinaryWriter(data))
        w.Write(type)
        w.Write(CUShort(data.Length))
        w.Write(data.ToArray())
    End Sub

    Private Shared Sub BVarchar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub
End Class
