' Stand-in for SQL Server, which can't be had here. It speaks the part of TDS 7.4 that the site's
' System.Data.SqlClient uses (PRELOGIN without encryption, LOGIN7, SQL batches and sp_executesql
' RPC calls) and hands every statement to SQLite through Mono.Data.Sqlite: one database file per
' Initial Catalog, made at start from src/App_Data/<catalog>.sql. Listens on 127.0.0.1 only.
' Usage: mono SqlServerStandIn.exe <port> <folder of the .sql files> <folder for database files>

Module SqlServerStandIn
    Private schemaFolder As String
    Private dataFolder As String
    Private ReadOnly databaseLock As New Object()
    Private ReadOnly collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(args() As String)
        schemaFolder = Path.GetFullPath(args(1))
        dataFolder = Path.GetFullPath(args(2))
        Directory.CreateDirectory(dataFolder)
        ' Every database file is deleted at start, so each run begins from the .sql schemas alone
        ' and nothing written survives a restart, unlike SQL Server.
        For Each sFile In Directory.GetFiles(dataFolder, "*.db")
            File.Delete(sFile)
        Next
        SqliteFunction.RegisterFunction(GetType(GetDateFunction))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    ''' <summary>T-SQL getdate(), in the text form that the datetime columns hold.</summary>
    <SqliteFunction(Name:="getdate", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Public Class GetDateFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
        End Function
    End Class

    Private Sub Serve(client As TcpClient)
        Dim connection As SqliteConnection = Nothing
        Try
            Using stream As NetworkStream = client.GetStream()
                Do
                    Dim messageType As Byte
                    Dim payload As Byte() = ReadMessage(stream, messageType)
                    If payload Is Nothing Then
                        Exit Do
                    End If
                    Select Case messageType
                        Case &H12
                            Send(stream, PreloginReply())
                        Case &H10
                            ' The login name and password in LOGIN7 are never read, so any
                            ' credentials are accepted, where SQL Server refuses unknown ones.
                            Dim sDatabase As String = LoginDatabase(payload)
                            connection = OpenDatabase(sDatabase)
                            Send(stream, LoginReply(sDatabase))
                        Case &H1
                            Dim iStart As Integer = BitConverter.ToInt32(payload, 0)
                            ' The batch text goes to SQLite as it stands, with no translation from
                            ' T-SQL, so syntax SQLite lacks, such as SELECT TOP, gives an error
                            ' instead of running as on SQL Server.
                            Send(stream, Execute(connection, Encoding.Unicode.GetString(payload, iStart, payload.Length - iStart), New Dictionary(Of String, Object), False))
                        Case &H3
                            Dim parameters As New Dictionary(Of String, Object)
                            Dim sSQL As String = ReadRpc(payload, parameters)
                            Send(stream, Execute(connection, sSQL, parameters, True))
                        Case Else
                            ' Transaction manager requests (type 14), which SqlClient sends to
                            ' begin, commit or roll back a transaction, get only a DONE token
                            ' here, so no transaction is opened and each statement takes effect at
                            ' once, unlike SQL Server.
                            Send(stream, DoneToken(&HFD, If(messageType = &H6, &H20, 0), 0))
                    End Select
                Loop
            End Using
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            If connection IsNot Nothing Then
                connection.Dispose()
            End If
            client.Close()
        End Try
    End Sub

    ''' <summary>The payloads of one message's packets joined, or Nothing once the client is gone.</summary>
    Private Function ReadMessage(stream As Stream, ByRef messageType As Byte) As Byte()
        Dim message As New MemoryStream()
        Do
            Dim header As Byte() = ReadExactly(stream, 8)
            If header Is Nothing Then
                Return Nothing
            End If
            messageType = header(0)
            Dim iLength As Integer = header(2) * 256 + header(3)
            Dim body As Byte() = ReadExactly(stream, iLength - 8)
            If body Is Nothing Then
                Return Nothing
            End If
            message.Write(body, 0, body.Length)
            If (header(1) And 1) = 1 Then
                Return message.ToArray()
            End If
        Loop
    End Function

    Private Function ReadExactly(stream As Stream, iCount As Integer) As Byte()
        Dim buffer(iCount - 1) As Byte
        Dim iRead As Integer = 0
        While iRead < iCount
            Dim n As Integer = stream.Read(buffer, iRead, iCount - iRead)
            If n = 0 Then
                Return Nothing
            End If
            iRead += n
        End While
        Return buffer
    End Function

    ''' <summary>Sends a reply as tabular result packets of at most 4096 bytes.</summary>
    Private Sub Send(stream As Stream, data As Byte())
        Dim iOffset As Integer = 0
        Dim packetID As Byte = 1
        Do
            Dim iSize As Integer = Math.Min(4088, data.Length - iOffset)
            Dim bLast As Boolean = iOffset + iSize >= data.Length
            Dim packet(iSize + 7) As Byte
            packet(0) = &H4
            packet(1) = If(bLast, CByte(1), CByte(0))
            packet(2) = CByte((iSize + 8) \ 256)
            packet(3) = CByte((iSize + 8) Mod 256)
            packet(6) = packetID
            Array.Copy(data, iOffset, packet, 8, iSize)
            stream.Write(packet, 0, packet.Length)
            iOffset += iSize
            packetID = CByte((packetID + 1) Mod 256)
            If bLast Then
                Exit Do
            End If
        Loop
    End Sub

    Private Function PreloginReply() As Byte()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID and MARS, then the terminator.
        Dim options As Byte()() = {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim reply As New MemoryStream()
        Dim iOffset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            reply.Write(New Byte() {CByte(i), CByte(iOffset \ 256), CByte(iOffset Mod 256), 0, CByte(options(i).Length)}, 0, 5)
            iOffset += options(i).Length
        Next
        reply.WriteByte(&HFF)
        For Each optionData In options
            reply.Write(optionData, 0, optionData.Length)
        Next
        Return reply.ToArray()
    End Function

    ''' <summary>The Initial Catalog named in a LOGIN7 message.</summary>
    Private Function LoginDatabase(payload As Byte()) As String
        Dim iOffset As Integer = BitConverter.ToUInt16(payload, 68)
        Dim iLength As Integer = BitConverter.ToUInt16(payload, 70)
        Return Encoding.Unicode.GetString(payload, iOffset, iLength * 2)
    End Function

    Private Function LoginReply(sDatabase As String) As Byte()
        Dim reply As New MemoryStream()
        Dim w As New BinaryWriter(reply, Encoding.Unicode)
        WriteEnvChange(w, 1, BVarchar(sDatabase), BVarchar("master"))
        WriteEnvChange(w, 7, New Byte() {5}.Concat(collation).ToArray(), New Byte() {0})
        WriteEnvChange(w, 4, BVarchar("8000"), BVarchar("4096"))
        Dim progName As Byte() = BVarchar("SQL Server stand-in")
        w.Write(CByte(&HAD))
        w.Write(CUShort(1 + 4 + progName.Length + 4))
        w.Write(CByte(1))
        w.Write(New Byte() {&H74, 0, 0, 4})
        w.Write(progName)
        w.Write(New Byte() {15, 0, 7, 208})
        w.Write(DoneToken(&HFD, 0, 0))
        Return reply.ToArray()
    End Function

    Private Sub WriteEnvChange(w As BinaryWriter, iType As Byte, newValue As Byte(), oldValue As Byte())
        w.Write(CByte(&HE3))
        w.Write(CUShort(1 + newValue.Length + oldValue.Length))
        w.Write(iType)
        w.Write(newValue)
        w.Write(oldValue)
    End Sub

    Private Function BVarchar(sText As String) As Byte()
        Return New Byte() {CByte(sText.Length)}.Concat(Encoding.Unicode.GetBytes(sText)).ToArray()
    End Function

    Private Function DoneToken(token As Byte, iStatus As Integer, lCount As Long) As Byte()
        Dim data(12) As Byte
        data(0) = token
        BitConverter.GetBytes(CUShort(iStatus)).CopyTo(data, 1)
        BitConverter.GetBytes(lCount).CopyTo(data, 5)
        Return data
    End Function

    ''' <summary>
    ''' Reads an sp_executesql call: the first parameter is the statement, the second declares the
    ''' others, whose values are put in parameters by name.
    ''' </summary>
    Private Function ReadRpc(payload As Byte(), parameters As Dictionary(Of String, Object)) As String
        Dim r As New BinaryReader(New MemoryStream(payload), Encoding.Unicode)
        ' The procedure name or id is skipped unread, so every RPC runs as sp_executesql, and a
        ' stored procedure call has its first parameter taken as the statement, where SQL Server
        ' runs the named procedure.
        r.BaseStream.Position = r.ReadInt32()
        Dim iNameLength As Integer = r.ReadUInt16()
        If iNameLength = &HFFFF Then
            r.ReadUInt16()
        Else
            r.ReadBytes(iNameLength * 2)
        End If
        r.ReadUInt16()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.BaseStream.Position < r.BaseStream.Length
            Dim sName As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            ' The status byte marking output parameters is ignored and no RETURNVALUE token is
            ' sent, so output parameters get no value back, unlike SQL Server.
            r.ReadByte()
            values.Add(New KeyValuePair(Of String, Object)(sName, ReadValue(r)))
        End While
        For i As Integer = 2 To values.Count - 1
            parameters(values(i).Key) = values(i).Value
        Next
        Return CStr(values(0).Value)
    End Function

    ''' <summary>Reads one TYPE_INFO and the value after it; a null value is DBNull.</summary>
    Private Function ReadValue(r As BinaryReader) As Object
        Dim dataType As Byte = r.ReadByte()
        Select Case dataType
            Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR, NCHAR, VARCHAR, CHAR
                Dim iMax As Integer = r.ReadUInt16()
                r.ReadBytes(5)
                Dim bytes As Byte()
                If iMax = &HFFFF Then
                    bytes = ReadPlp(r)
                Else
                    Dim iLength As Integer = r.ReadUInt16()
                    bytes = If(iLength = &HFFFF, Nothing, r.ReadBytes(iLength))
                End If
                If bytes Is Nothing Then
                    Return DBNull.Value
                End If
                Return If(dataType = &HE7 OrElse dataType = &HEF, Encoding.Unicode.GetString(bytes), Encoding.UTF8.GetString(bytes))
            Case &H30, &H34, &H38, &H7F ' TINYINT, SMALLINT, INT, BIGINT
                Return IntegerValue(r.ReadBytes(If(dataType = &H30, 1, If(dataType = &H34, 2, If(dataType = &H38, 4, 8)))))
            Case &H28 ' DATEN
                Dim date3 As Byte() = r.ReadBytes(r.ReadByte())
                If date3.Length = 0 Then
                    Return DBNull.Value
                End If
                Return New Date(1, 1, 1).AddDays(date3(0) + date3(1) * 256 + date3(2) * 65536)
            Case &H2A ' DATETIME2N
                Dim iScale As Integer = r.ReadByte()
                Dim bytes As Byte() = r.ReadBytes(r.ReadByte())
                If bytes.Length = 0 Then
                    Return DBNull.Value
                End If
                Dim lTime As Long = 0
                For i As Integer = bytes.Length - 4 To 0 Step -1
                    lTime = lTime * 256 + bytes(i)
                Next
                Dim iDays As Integer = bytes(bytes.Length - 3) + bytes(bytes.Length - 2) * 256 + bytes(bytes.Length - 1) * 65536
                Return New Date(1, 1, 1).AddDays(iDays).AddTicks(CLng(lTime * 10 ^ (7 - iScale)))
        End Select
        ' The rest carry a one-byte maximum length (and precision and scale for decimals), then a
        ' one-byte value length.
        r.ReadByte()
        If dataType = &H6A OrElse dataType = &H6C Then
            r.ReadByte()
            Dim iScale As Byte = r.ReadByte()
            Dim number As Byte() = r.ReadBytes(r.ReadByte())
            If number.Length = 0 Then
                Return DBNull.Value
            End If
            Dim magnitude(15) As Byte
            Array.Copy(number, 1, magnitude, 0, number.Length - 1)
            Return New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), number(0) = 0, iScale)
        End If
        Dim value As Byte() = r.ReadBytes(r.ReadByte())
        If value.Length = 0 Then
            Return DBNull.Value
        End If
        Select Case dataType
            Case &H26 ' INTN
                Return IntegerValue(value)
            Case &H68 ' BITN
                Return value(0) <> 0
            Case &H6D ' FLTN
                Return If(value.Length = 4, CDbl(BitConverter.ToSingle(value, 0)), BitConverter.ToDouble(value, 0))
            Case &H6E ' MONEYN
                If value.Length = 4 Then
                    Return BitConverter.ToInt32(value, 0) / 10000D
                End If
                Return ((CLng(BitConverter.ToInt32(value, 0)) << 32) Or BitConverter.ToUInt32(value, 4)) / 10000D
            Case &H6F ' DATETIMEN
                If value.Length = 4 Then
                    Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(value, 0)).AddMinutes(BitConverter.ToUInt16(value, 2))
                End If
                Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(value, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(value, 4) / 0.3))
            Case &H24 ' GUID
                Return New Guid(value).ToString()
            Case Else
                Throw New NotSupportedException("TDS type " & dataType)
        End Select
    End Function

    Private Function IntegerValue(bytes As Byte()) As Long
        Select Case bytes.Length
            Case 1
                Return bytes(0)
            Case 2
                Return BitConverter.ToInt16(bytes, 0)
            Case 4
                Return BitConverter.ToInt32(bytes, 0)
            Case Else
                Return BitConverter.ToInt64(bytes, 0)
        End Select
    End Function

    Private Function ReadPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then
            Return Nothing
        End If
        Dim data As New MemoryStream()
        Do
            Dim iChunk As Integer = r.ReadInt32()
            If iChunk = 0 Then
                Return data.ToArray()
            End If
            Dim chunk As Byte() = r.ReadBytes(iChunk)
            data.Write(chunk, 0, chunk.Length)
        Loop
    End Function

    ''' <summary>The catalog's database file, made from its .sql file the first time it is asked for.</summary>
    Private Function OpenDatabase(sDatabase As String) As SqliteConnection
        SyncLock databaseLock
            Dim sFile As String = Path.Combine(dataFolder, sDatabase & ".db")
            Dim bNew As Boolean = Not File.Exists(sFile)
            Dim connection As New SqliteConnection("Data Source=" & sFile & ";Version=3")
            connection.Open()
            Dim sSchema As String = Path.Combine(schemaFolder, sDatabase & ".sql")
            If bNew AndAlso File.Exists(sSchema) Then
                ' Only "int identity(seed, step) primary key" is rewritten, and the seed and step
                ' are dropped, so ids start at 1 and rise by 1 whatever the schema says.
                Dim sSQL As String = Regex.Replace(File.ReadAllText(sSchema), "\bint\s+identity\s*\(\s*\d+\s*,\s*\d+\s*\)\s+primary\s+key", "integer primary key autoincrement", RegexOptions.IgnoreCase)
                Using command As New SqliteCommand(sSQL, connection)
                    command.ExecuteNonQuery()
                End Using
            End If
            Return connection
        End SyncLock
    End Function

    ''' <summary>Runs the statements and encodes each result set, row count or error as TDS tokens.</summary>
    Private Function Execute(connection As SqliteConnection, sSQL As String, parameters As Dictionary(Of String, Object), bRpc As Boolean) As Byte()
        Dim reply As New MemoryStream()
        Dim w As New BinaryWriter(reply, Encoding.Unicode)
        Try
            SyncLock databaseLock
                Using command As New SqliteCommand(sSQL, connection)
                    For Each parameter In parameters
                        Dim value As Object = parameter.Value
                        If TypeOf value Is Date Then
                            value = CDate(value).ToString("yyyy-MM-dd HH:mm:ss.fff")
                        ElseIf TypeOf value Is Decimal Then
                            ' Decimal parameters reach SQLite as Double, so they lose the exact
                            ' precision SQL Server keeps.
                            value = CDbl(value)
                        End If
                        command.Parameters.AddWithValue(parameter.Key, value)
                    Next
                    Using reader As SqliteDataReader = command.ExecuteReader()
                        Do
                            If reader.FieldCount > 0 Then
                                WriteResultSet(w, reader, bRpc)
                            End If
                        Loop While reader.NextResult()
                        If reader.FieldCount = 0 OrElse reader.RecordsAffected > 0 Then
                            w.Write(DoneToken(If(bRpc, &HFF, &HFD), &H11, Math.Max(reader.RecordsAffected, 0)))
                        End If
                    End Using
                End Using
            End SyncLock
            If bRpc Then
                w.Write(CByte(&H79))
                w.Write(0)
                w.Write(DoneToken(&HFE, 0, 0))
            Else
                w.Write(DoneToken(&HFD, 0, 0))
            End If
        Catch ex As Exception
            reply.SetLength(0)
            WriteError(w, ex.Message)
            w.Write(DoneToken(If(bRpc, &HFE, &HFD), 2, 0))
        End Try
        Return reply.ToArray()
    End Function

    ''' <summary>
    ''' Every error goes out as number 50000, severity 16, with SQLite's message, so a test of
    ''' SqlException.Number for a particular SQL Server error, such as 2627 for a duplicate key,
    ''' never matches.
    ''' </summary>
    Private Sub WriteError(w As BinaryWriter, sMessage As String)
        Dim body As New MemoryStream()
        Dim b As New BinaryWriter(body, Encoding.Unicode)
        b.Write(50000)
        b.Write(CByte(1))
        b.Write(CByte(16))
        b.Write(CUShort(sMessage.Length))
        b.Write(Encoding.Unicode.GetBytes(sMessage))
        b.Write(BVarchar("stand-in"))
        b.Write(CByte(0))
        b.Write(1)
        w.Write(CByte(&HAA))
        w.Write(CUShort(body.Length))
        w.Write(body.ToArray())
    End Sub

    ''' <summary>
    ''' Column types follow the declared ones: int, money or decimal, datetime, float, bit and
    ''' otherwise nvarchar; a computed column takes the type of its first value.
    ''' </summary>
    Private Sub WriteResultSet(w As BinaryWriter, reader As SqliteDataReader, bRpc As Boolean)
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            For i As Integer = 0 To reader.FieldCount - 1
                values(i) = If(reader.IsDBNull(i), DBNull.Value, reader.GetValue(i))
            Next
            rows.Add(values)
        End While
        Dim kinds(reader.FieldCount - 1) As String
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For i As Integer = 0 To reader.FieldCount - 1
            Dim sDeclared As String = ColumnKind(reader, i, rows)
            kinds(i) = sDeclared
            w.Write(0)
            w.Write(CUShort(&H9))
            Select Case sDeclared
                Case "int"
                    ' Every integer column is sent as an 8-byte bigint, so SqlDataReader.GetInt32
                    ' throws InvalidCastException where a SQL Server int column would not.
                    w.Write(New Byte() {&H26, 8})
                Case "decimal"
                    ' Every decimal or money column is declared with precision 38 and scale 4,
                    ' whatever scale the column has on SQL Server.
                    w.Write(New Byte() {&H6A, 17, 38, 4})
                Case "datetime"
                    w.Write(New Byte() {&H6F, 8})
                Case "float"
                    w.Write(New Byte() {&H6D, 8})
                Case "bit"
                    w.Write(New Byte() {&H68, 1})
                Case Else
                    w.Write(CByte(&HE7))
                    w.Write(CUShort(8000))
                    w.Write(collation)
            End Select
            w.Write(BVarchar(reader.GetName(i)))
        Next
        For Each values In rows
            w.Write(CByte(&HD1))
            For i As Integer = 0 To values.Length - 1
                WriteColumnValue(w, kinds(i), values(i))
            Next
        Next
        w.Write(DoneToken(If(bRpc, &HFF, &HFD), &H11, rows.Count))
    End Sub

    Private Function ColumnKind(reader As SqliteDataReader, i As Integer, rows As List(Of Object())) As String
        Dim sType As String = ""
        Try
            sType = reader.GetDataTypeName(i).ToLower()
        Catch ex As Exception
        End Try
        If sType.Contains("char") OrElse sType.Contains("text") Then
            Return "nvarchar"
        ElseIf sType.Contains("int") Then
            Return "int"
        ElseIf sType.Contains("money") OrElse sType.Contains("dec") OrElse sType.Contains("numeric") Then
            Return "decimal"
        ElseIf sType.Contains("date") OrElse sType.Contains("time") Then
            Return "datetime"
        ElseIf sType.Contains("float") OrElse sType.Contains("real") OrElse sType.Contains("double") Then
            Return "float"
        ElseIf sType.Contains("bit") OrElse sType.Contains("bool") Then
            Return "bit"
        End If
        For Each values In rows
            If TypeOf values(i) Is Long OrElse TypeOf values(i) Is Integer Then
                Return "int"
            ElseIf TypeOf values(i) Is Double Then
                Return "float"
            ElseIf Not IsDBNull(values(i)) Then
                Exit For
            End If
        Next
        Return "nvarchar"
    End Function

    Private Sub WriteColumnValue(w As BinaryWriter, sKind As String, value As Object)
        If IsDBNull(value) OrElse value Is Nothing Then
            If sKind = "nvarchar" Then
                w.Write(CUShort(&HFFFF))
            Else
                w.Write(CByte(0))
            End If
            Return
        End If
        Select Case sKind
            Case "int"
                w.Write(CByte(8))
                w.Write(CLng(value))
            Case "decimal"
                Dim d As Decimal = Math.Round(CDec(value), 4)
                Dim bits As Integer() = Decimal.GetBits(Decimal.Truncate(Math.Abs(d) * 10000D))
                w.Write(CByte(17))
                w.Write(If(d < 0, CByte(0), CByte(1)))
                w.Write(bits(0))
                w.Write(bits(1))
                w.Write(bits(2))
                w.Write(0)
            Case "datetime"
                Dim dt As Date = If(TypeOf value Is Date, CDate(value), Date.Parse(CStr(value), Globalization.CultureInfo.InvariantCulture))
                w.Write(CByte(8))
                w.Write(CInt((dt.Date - New Date(1900, 1, 1)).TotalDays))
                w.Write(CUInt(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3)))
            Case "float"
                w.Write(CByte(8))
                w.Write(CDbl(value))
            Case "bit"
                w.Write(CByte(1))
                w.Write(If(CBool(value), CByte(1), CByte(0)))
            Case Else
                Dim sText As String = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
                ' Text longer than 4000 characters arrives cut short, where SQL Server returns an
                ' nvarchar(max) value whole.
                If sText.Length > 4000 Then
                    sText = sText.Substring(0, 4000)
                End If
                w.Write(CUShort(sText.Length * 2))
                w.Write(Encoding.Unicode.GetBytes(sText))
        End Select
    End Sub
End Module
