' Stand-in for SQL Server: one client connection, speaking TDS 7.4 (PRELOGIN, LOGIN7, SQL batch,
' RPC sp_executesql) with the SET FMTONLY and SET NO_BROWSETABLE options that SqlCommandBuilder uses.
Public Class Session
    Private Const TYPE_INTN As Byte = &H26, TYPE_BITN As Byte = &H68, TYPE_DATETIMEN As Byte = &H6F
    Private Const TYPE_FLTN As Byte = &H6D, TYPE_NVARCHAR As Byte = &HE7, TYPE_NTEXT As Byte = &H63
    Private Const DONE_MORE As Short = 1, DONE_ERROR As Short = 2, DONE_COUNT As Short = &H10
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly SetOption As New Regex("\bSET\s+(\w+)\s+(ON|OFF)\b\s*;?", RegexOptions.IgnoreCase)
    Private Shared ReadOnly BaseDate As New DateTime(1900, 1, 1)

    Private ReadOnly _client As TcpClient
    Private ReadOnly _database As Database
    Private _stream As NetworkStream
    Private _packetSize As Integer = 4096
    Private _fmtOnly, _browse As Boolean

    Public Sub New(ByVal client As TcpClient, ByVal database As Database)
        _client = client
        _database = database
    End Sub

    Public Sub Run()
        Try
            Using _client
                _stream = _client.GetStream()
                Do
                    Dim type As Byte
                    Dim data As Byte() = ReadMessage(type)
                    Dim reply As New Tokens()
                    Select Case type
                        Case &H12 : Send(PreloginReply())
                            Continue Do
                        Case &H10 : Login(data, reply)
                        Case 1 : Batch(data, reply)
                        Case 3 : Rpc(data, reply)
                        ' An attention message only gets a DONE with the attention bit &H20.
                        ' Nothing is cancelled, since the previous request was answered in full
                        ' before this message was read.
                        Case 6 : reply.Done(&H20, 0, 0, &HFD)
                    End Select
                    Send(reply.ToArray())
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim data As New MemoryStream()
        Do
            Dim header(7) As Byte
            _stream.ReadExactly(header)
            type = header(0)
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            _stream.ReadExactly(body)
            data.Write(body)
            If (header(1) And 1) <> 0 Then Return data.ToArray()
        Loop
    End Function

    Private Sub Send(ByVal payload As Byte())
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim count As Integer = Math.Min(_packetSize - 8, payload.Length - offset)
            Dim last As Boolean = offset + count >= payload.Length
            _stream.Write({4, If(last, CByte(1), CByte(0)), CByte((count + 8) >> 8), CByte((count + 8) And &HFF), 0, 0, packetId, 0})
            _stream.Write(payload, offset, count)
            offset += count
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>VERSION, ENCRYPTION = NOT_SUP (no TLS), INSTOPT, THREADID, MARS off.</summary>
    Private Shared Function PreloginReply() As Byte()
        Dim values As Byte()() = {New Byte() {11, 0, 8, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim options As New MemoryStream()
        Dim data As New MemoryStream()
        Dim offset As Integer = values.Length * 5 + 1
        For i As Integer = 0 To values.Length - 1
            options.Write({CByte(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(values(i).Length)})
            data.Write(values(i))
            offset += values(i).Length
        Next
        options.WriteByte(&HFF)
        options.Write(data.ToArray())
        Return options.ToArray()
    End Function

    Private Sub Login(ByVal data As Byte(), ByVal reply As Tokens)
        _packetSize = BitConverter.ToInt32(data, 8)
        ' The database named in the login is ignored, and the reply always reports a switch to
        ' edoka.
        reply.EnvChange(1, Tokens.BVarchar("edoka"), Tokens.BVarchar("master"))
        reply.EnvChange(7, Tokens.BVarbyte(Collation), Tokens.BVarbyte({}))
        reply.EnvChange(4, Tokens.BVarchar(CStr(_packetSize)), Tokens.BVarchar(CStr(_packetSize)))
        Dim ack As New MemoryStream()
        ack.Write({1, &H74, 0, 0, 4})
        ack.Write(Tokens.BVarchar("Microsoft SQL Server"))
        ack.Write({11, 0, 8, 0})
        reply.Token(&HAD, ack.ToArray())
        reply.Done(0, 0, 0, &HFD)
    End Sub

    Private Sub Batch(ByVal data As Byte(), ByVal reply As Tokens)
        Dim start As Integer = BitConverter.ToInt32(data, 0)
        Execute(Encoding.Unicode.GetString(data, start, data.Length - start), New List(Of SqliteParameter), reply, &HFD)
        reply.FinishBatch()
    End Sub

    Private Sub Rpc(ByVal data As Byte(), ByVal reply As Tokens)
        Dim reader As New BinaryReader(New MemoryStream(data))
        reader.BaseStream.Position = reader.ReadInt32()
        Dim nameLength As Integer = reader.ReadUInt16()
        Dim procedure As String = If(nameLength = &HFFFF, CStr(reader.ReadUInt16()), Encoding.Unicode.GetString(reader.ReadBytes(nameLength * 2)))
        reader.ReadUInt16()
        Dim parameters As New List(Of SqliteParameter)
        While reader.BaseStream.Position < data.Length
            Dim name As String = Encoding.Unicode.GetString(reader.ReadBytes(reader.ReadByte() * 2))
            reader.ReadByte()
            parameters.Add(New SqliteParameter(name, If(ReadValue(reader), DBNull.Value)))
        End While
        ' Only sp_executesql, called by its TDS number 10 or by its name, is run here; any other
        ' procedure, which SQL Server would execute, gets an error token.
        If procedure = "10" OrElse procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            ' As in SQL Server, SET options inside sp_executesql last only until it returns.
            Dim fmtOnly As Boolean = _fmtOnly, browse As Boolean = _browse
            ' The second sp_executesql argument, the parameter declarations, is skipped. The
            ' values keep the types they arrived in and are not converted to the declared types as
            ' SQL Server would convert them.
            Execute(CStr(parameters(0).Value), parameters.GetRange(2, parameters.Count - 2), reply, &HFF)
            _fmtOnly = fmtOnly
            _browse = browse
            reply.Done(If(reply.Failed, DONE_ERROR, 0S), 0, 0, &HFE)
        Else
            reply.ErrorToken("Procedure " & procedure & " is not supported by the stand-in.")
            reply.Done(DONE_ERROR, 0, 0, &HFE)
        End If
    End Sub

    ''' <summary>A parameter value in the TDS types the client sends, as stored in SQLite.</summary>
    Private Shared Function ReadValue(ByVal reader As BinaryReader) As Object
        Dim type As Byte = reader.ReadByte()
        Select Case type
            Case TYPE_INTN, TYPE_BITN, TYPE_DATETIMEN, TYPE_FLTN
                reader.ReadByte()
                Dim bytes As Byte() = reader.ReadBytes(reader.ReadByte())
                If bytes.Length = 0 Then Return Nothing
                Select Case type
                    Case TYPE_INTN
                        Return If(bytes.Length = 8, BitConverter.ToInt64(bytes, 0), If(bytes.Length = 4, BitConverter.ToInt32(bytes, 0), If(bytes.Length = 2, BitConverter.ToInt16(bytes, 0), CLng(bytes(0)))))
                    Case TYPE_BITN
                        Return If(bytes(0) <> 0, 1L, 0L)
                    Case TYPE_DATETIMEN
                        Dim value As DateTime = If(bytes.Length = 8,
                            BaseDate.AddDays(BitConverter.ToInt32(bytes, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(bytes, 4) * 10 / 3.0)),
                            BaseDate.AddDays(BitConverter.ToUInt16(bytes, 0)).AddMinutes(BitConverter.ToUInt16(bytes, 2)))
                        Return value.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
                    Case Else
                        Return If(bytes.Length = 8, BitConverter.ToDouble(bytes, 0), CDbl(BitConverter.ToSingle(bytes, 0)))
                End Select
            Case TYPE_NVARCHAR
                Dim maxLength As Integer = reader.ReadUInt16()
                reader.ReadBytes(5)
                If maxLength <> &HFFFF Then
                    Dim length As Integer = reader.ReadUInt16()
                    Return If(length = &HFFFF, Nothing, Encoding.Unicode.GetString(reader.ReadBytes(length)))
                End If
                If reader.ReadUInt64() = UInt64.MaxValue Then Return Nothing
                Dim text As New MemoryStream()
                Do
                    Dim chunk As Integer = reader.ReadInt32()
                    If chunk = 0 Then Return Encoding.Unicode.GetString(text.ToArray())
                    text.Write(reader.ReadBytes(chunk))
                Loop
            Case TYPE_NTEXT
                reader.ReadInt32()
                reader.ReadBytes(5)
                Dim length As Integer = reader.ReadInt32()
                Return If(length = -1, Nothing, Encoding.Unicode.GetString(reader.ReadBytes(length)))
            Case Else
                Throw New NotSupportedException("TDS type 0x" & type.ToString("X2") & " is not supported by the stand-in.")
        End Select
    End Function

    ''' <summary>
    ''' Runs the statements between the SET options in order; an error ends the batch.
    ''' </summary>
    Private Sub Execute(ByVal sql As String, ByVal parameters As List(Of SqliteParameter), ByVal reply As Tokens, ByVal doneToken As Byte)
        Try
            Dim position As Integer = 0
            For Each setting As Match In SetOption.Matches(sql)
                Statement(sql.Substring(position, setting.Index - position), parameters, reply, doneToken)
                Dim isOn As Boolean = setting.Groups(2).Value.Equals("ON", StringComparison.OrdinalIgnoreCase)
                ' Only these two options have an effect. Any other SET option, such as NOCOUNT, is
                ' cut out of the SQL and ignored, so row counts are still sent when SQL Server
                ' would suppress them.
                Select Case setting.Groups(1).Value.ToUpperInvariant()
                    Case "FMTONLY" : _fmtOnly = isOn
                    Case "NO_BROWSETABLE" : _browse = isOn
                End Select
                position = setting.Index + setting.Length
            Next
            Statement(sql.Substring(position), parameters, reply, doneToken)
        Catch ex As Exception
            reply.ErrorToken(ex.Message)
            reply.Done(DONE_ERROR, 0, 0, doneToken)
        End Try
    End Sub

    Private Sub Statement(ByVal sql As String, ByVal parameters As List(Of SqliteParameter), ByVal reply As Tokens, ByVal doneToken As Byte)
        sql = sql.Trim().TrimEnd(";"c)
        If sql = "" Then Return
        Dim isSelect As Boolean = sql.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase)
        If _fmtOnly AndAlso Not isSelect Then
            reply.Done(DONE_MORE, 0, 0, doneToken)
            Return
        End If
        SyncLock _database
            Using command As New SqliteCommand(Database.ToSqlite(sql), _database.Connection)
                For Each parameter As SqliteParameter In parameters
                    command.Parameters.AddWithValue(parameter.ParameterName, parameter.Value)
                Next
                Using reader As SqliteDataReader = command.ExecuteReader()
                    If reader.FieldCount = 0 Then
                        reply.Done(DONE_MORE Or DONE_COUNT, &HC3, reader.RecordsAffected, doneToken)
                        Return
                    End If
                    Result(reader, reply, doneToken)
                End Using
            End Using
        End SyncLock
    End Sub

    ''' <summary>COLMETADATA, in browse mode TABNAME and COLINFO, then the rows and their count.</summary>
    Private Sub Result(ByVal reader As SqliteDataReader, ByVal reply As Tokens, ByVal doneToken As Byte)
        Dim schema As DataTable = reader.GetSchemaTable()
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        End While
        Dim types(reader.FieldCount - 1) As Byte
        Dim sizes(reader.FieldCount - 1) As Byte
        Dim meta As New MemoryStream()
        meta.Write(BitConverter.GetBytes(CShort(reader.FieldCount)))
        For i As Integer = 0 To reader.FieldCount - 1
            Dim declared As String = If(TryCast(schema.Rows(i)("DataTypeName"), String), "").ToUpperInvariant()
            If declared = "" Then
                Dim column As Integer = i
                Dim sample As Object = rows.Select(Function(r) r(column)).FirstOrDefault(Function(v) Not IsDBNull(v))
                declared = If(TypeOf sample Is Long, "BIGINT", If(TypeOf sample Is Double, "FLOAT", "NVARCHAR"))
            End If
            meta.Write({0, 0, 0, 0, 9, 0})
            If declared.Contains("BIT") Then
                types(i) = TYPE_BITN : meta.Write({TYPE_BITN, 1})
            ElseIf declared.Contains("INT") Then
                ' Only a type named exactly INT is described as 4 bytes. SMALLINT, TINYINT and
                ' BIGINT all go out as 8-byte integers, where SQL Server reports each at its own
                ' size.
                sizes(i) = If(declared = "INT", CByte(4), CByte(8))
                types(i) = TYPE_INTN : meta.Write({TYPE_INTN, sizes(i)})
            ElseIf declared.Contains("DATE") OrElse declared.Contains("TIME") Then
                types(i) = TYPE_DATETIMEN : meta.Write({TYPE_DATETIMEN, 8})
            ElseIf declared.Contains("FLOAT") OrElse declared.Contains("REAL") OrElse declared.Contains("DOUBLE") Then
                types(i) = TYPE_FLTN : meta.Write({TYPE_FLTN, 8})
            Else
                ' Every other column is described as nvarchar with a maximum of 8000 bytes,
                ' whatever length or text type it was declared with; SQL Server reports the
                ' declared type and length.
                types(i) = TYPE_NVARCHAR : meta.Write({TYPE_NVARCHAR, &H40, &H1F}) : meta.Write(Collation)
            End If
            meta.Write(Tokens.BVarchar(reader.GetName(i)))
        Next
        reply.Token(&H81, meta.ToArray(), withLength:=False)
        If _browse Then Browse(schema, reply)
        If Not _fmtOnly Then
            For Each values As Object() In rows
                Dim row As New MemoryStream()
                For i As Integer = 0 To values.Length - 1
                    WriteValue(row, types(i), sizes(i), values(i))
                Next
                reply.Token(&HD1, row.ToArray(), withLength:=False)
            Next
        End If
        reply.Done(DONE_MORE Or DONE_COUNT, &HC1, If(_fmtOnly, 0, rows.Count), doneToken)
    End Sub

    ''' <summary>The base table of each column and its key columns, as SqlCommandBuilder needs them.</summary>
    Private Shared Sub Browse(ByVal schema As DataTable, ByVal reply As Tokens)
        Dim tables As New List(Of String)
        Dim info As New MemoryStream()
        For i As Integer = 0 To schema.Rows.Count - 1
            Dim column As DataRow = schema.Rows(i)
            Dim table As String = If(TryCast(column("BaseTableName"), String), "")
            If table <> "" AndAlso Not tables.Contains(table) Then tables.Add(table)
            Dim baseName As String = If(TryCast(column("BaseColumnName"), String), "")
            Dim status As Integer = If(table = "", 4, 0) Or If(column("IsKey") Is DBNull.Value OrElse Not CBool(column("IsKey")), 0, 8)
            Dim different As Boolean = baseName <> "" AndAlso baseName <> CStr(column("ColumnName"))
            info.Write({CByte(i + 1), CByte(tables.IndexOf(table) + 1), CByte(status Or If(different, &H20, 0))})
            If different Then info.Write(Tokens.BVarchar(baseName))
        Next
        Dim names As New MemoryStream()
        For Each table As String In tables
            names.WriteByte(1)
            names.Write(Tokens.UsVarchar(table))
        Next
        reply.Token(&HA4, names.ToArray())
        reply.Token(&HA5, info.ToArray())
    End Sub

    Private Shared Sub WriteValue(ByVal row As MemoryStream, ByVal type As Byte, ByVal size As Byte, ByVal value As Object)
        If IsDBNull(value) Then
            If type = TYPE_NVARCHAR Then row.Write({&HFF, &HFF}) Else row.WriteByte(0)
            Return
        End If
        Select Case type
            Case TYPE_BITN
                Dim text As String = TryCast(value, String)
                row.Write({1, If(If(text IsNot Nothing, Boolean.Parse(text), Convert.ToInt64(value) <> 0), CByte(1), CByte(0))})
            Case TYPE_INTN
                Dim number As Long = Convert.ToInt64(value, CultureInfo.InvariantCulture)
                row.WriteByte(size)
                row.Write(If(size = 4, BitConverter.GetBytes(CInt(number)), BitConverter.GetBytes(number)))
            Case TYPE_DATETIMEN
                Dim time As DateTime = DateTime.Parse(CStr(value), CultureInfo.InvariantCulture)
                Dim ticks As Long = CLng(Math.Round(time.TimeOfDay.TotalMilliseconds * 0.3))
                row.WriteByte(8)
                row.Write(BitConverter.GetBytes(CInt((time.Date - BaseDate).TotalDays)))
                row.Write(BitConverter.GetBytes(CUInt(ticks)))
            Case TYPE_FLTN
                row.WriteByte(8) : row.Write(BitConverter.GetBytes(Convert.ToDouble(value, CultureInfo.InvariantCulture)))
            Case Else
                Dim bytes As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture))
                row.Write(BitConverter.GetBytes(CUShort(bytes.Length)))
                row.Write(bytes)
        End Select
    End Sub
End Class
