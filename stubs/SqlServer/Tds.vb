' Stand-in for SQL Server: one client connection speaking TDS 7.4 (prelogin, login, SQL batches,
' sp_executesql calls, attention) and answering from the SQLite file.
Class TdsConnection

    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}   ' Latin1, case-insensitive
    Private Shared ReadOnly Epoch As New DateTime(1900, 1, 1)
    Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _buffer As New MemoryStream()   ' the reply being built
    Private ReadOnly _w As BinaryWriter
    Private _packetSize As Integer = 4096
    Private _db As SqliteConnection
    Private _in As Byte()                            ' the request being read
    Private _pos As Integer

    Public Sub New(ByVal client As TcpClient)
        _client = client
        _stream = client.GetStream()
        _w = New BinaryWriter(_buffer)
    End Sub

    Public Sub Run()
        Try
            Dim type As Integer
            While ReadMessage(type)
                Try
                    Select Case type
                        Case &H12 : PreLogin()
                        Case &H10 : Login()
                        Case 1 : Batch()
                        Case 3 : Rpc()
                        Case 6 : Done(&HFD, &H20, 0, 0)   ' attention: acknowledge, nothing runs
                        Case Else : Throw New NotSupportedException("TDS message type " & type & " is not supported.")
                    End Select
                Catch ex As Exception
                    _buffer.SetLength(0)
                    SqlError(50000, Regex.Replace(ex.Message, "^SQLite error\r?\n", ""))
                    Done(&HFD, 2, 0, 0)
                End Try
                Send()
            End While
        Catch ex As Exception   ' the client went away or sent something unreadable: drop the connection
        Finally
            If _db IsNot Nothing Then _db.Dispose()
            _client.Close()
        End Try
    End Sub

    ' ---- requests ----

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION = NOT_SUP (the client then talks in the clear), INSTOPT, MARS off.
        _w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                             13, 0, 0, 0, 0, 0, 2, 0, 0})
    End Sub

    Private Sub Login()
        Dim size As Integer = BitConverter.ToInt32(_in, 8)
        If size >= 512 Then _packetSize = size
        Dim database As String = Encoding.Unicode.GetString(_in, BitConverter.ToUInt16(_in, 68), 2 * BitConverter.ToUInt16(_in, 70))
        EnvChange(1, If(database = "", "master", database), "master")
        _w.Write(New Byte() {&HE3, 8, 0, 7, 5}) : _w.Write(Collation) : _w.Write(CByte(0))   ' ENVCHANGE collation
        Dim name As String = "SqlServer stand-in"
        _w.Write(CByte(&HAD)) : _w.Write(CUShort(10 + 2 * name.Length)) : _w.Write(CByte(1))
        _w.Write(New Byte() {&H74, 0, 0, 4}) : BVarChar(name) : _w.Write(New Byte() {13, 0, 0, 0})
        EnvChange(4, _packetSize.ToString(), "4096")
        Done(&HFD, 0, 0, 0)
        _db = Program.OpenDb()
    End Sub

    Private Sub Batch()
        Dim start As Integer = BitConverter.ToInt32(_in, 0)   ' skip ALL_HEADERS
        Dim sql As String = Encoding.Unicode.GetString(_in, start, _in.Length - start)
        Dim ok As Boolean = Execute(sql, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), &HFD)
        Done(&HFD, If(ok, 0, 2), 0, 0)
    End Sub

    Private Sub Rpc()
        _pos = BitConverter.ToInt32(_in, 0)
        Dim nameLength As Integer = U16()
        Dim proc As String = If(nameLength = &HFFFF, CStr(U16()), Chars(nameLength))
        _pos += 2
        Dim values As New List(Of Object)
        Dim params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        While _pos < _in.Length
            Dim name As String = Chars(U8())
            _pos += 1
            Dim value As Object = ReadValue()
            If values.Count >= 2 Then params(name) = value
            values.Add(value)
        End While
        If proc <> "10" AndAlso Not proc.ToLowerInvariant().EndsWith("sp_executesql") Then
            Throw New NotSupportedException("Could not find stored procedure '" & proc & "'.")
        End If
        Dim ok As Boolean = Execute(CStr(values(0)), params, &HFF)
        _w.Write(CByte(&H79)) : _w.Write(0)
        Done(&HFE, If(ok, 0, 2), 0, 0)
    End Sub

    ' Runs a batch's statements, writing result sets and DONE tokens; False when it wrote errors.
    Private Function Execute(ByVal sql As String, ByVal params As Dictionary(Of String, Object), ByVal doneToken As Integer) As Boolean
        Dim backup As Match = SqlText.BackupTarget(sql)
        If backup IsNot Nothing Then
            Return BackupDatabase(If(backup.Groups(1).Success, CStr(params(backup.Groups(1).Value)), backup.Groups(2).Value.Replace("''", "'")), doneToken)
        End If
        For Each statement As String In SqlText.Split(sql)
            Using command As New SqliteCommand(SqlText.Translate(statement), _db)
                For Each param As KeyValuePair(Of String, Object) In params
                    command.Parameters.AddWithValue(param.Key, ToSqlite(param.Value))
                Next
                Using reader As SqliteDataReader = command.ExecuteReader()
                    If reader.FieldCount > 0 Then
                        Done(doneToken, &H11, &HC1, ResultSet(reader))
                    Else
                        Dim code As Integer = SqlText.CommandCode(statement)
                        Done(doneToken, If(code = 0, 1, &H11), code, reader.RecordsAffected)
                    End If
                End Using
            End Using
        Next
        Return True
    End Function

    ' BACKUP DATABASE: a complete copy of the SQLite file at the given path, replaced if it exists.
    Private Function BackupDatabase(ByVal disk As String, ByVal doneToken As Integer) As Boolean
        Dim target As String = disk.Replace("\"c, "/"c)
        If Not Directory.Exists(Path.GetDirectoryName(Path.GetFullPath(target))) Then
            SqlError(3201, "Cannot open backup device '" & disk & "'. Operating system error 3(The system cannot find the path specified.).")
            SqlError(3013, "BACKUP DATABASE is terminating abnormally.")
            Return False
        End If
        File.Delete(target)
        Using command As New SqliteCommand("VACUUM INTO @target", _db)
            command.Parameters.AddWithValue("@target", target)
            command.ExecuteNonQuery()
        End Using
        Done(doneToken, 1, 0, 0)
        Return True
    End Function

    Private Shared Function ToSqlite(ByVal value As Object) As Object
        If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss.fff", Invariant)
        If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
        If TypeOf value Is Guid Then Return value.ToString()
        If TypeOf value Is Decimal Then Return CDbl(value)
        Return value
    End Function

    ' ---- result sets ----

    ' Column kinds: I int, L bigint, B bit, D datetime, F float, S nvarchar(4000), M nvarchar(max), X varbinary(max).
    Private Function ResultSet(ByVal reader As SqliteDataReader) As Integer
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim row(reader.FieldCount - 1) As Object
            reader.GetValues(row)
            rows.Add(row)
        End While
        Dim kinds(reader.FieldCount - 1) As Char
        _w.Write(CByte(&H81)) : _w.Write(CUShort(kinds.Length))
        For i As Integer = 0 To kinds.Length - 1
            kinds(i) = ColumnKind(reader.GetDataTypeName(i), rows, i)
            _w.Write(0) : _w.Write(CUShort(1))
            Select Case kinds(i)
                Case "I"c : _w.Write(New Byte() {&H26, 4})
                Case "L"c : _w.Write(New Byte() {&H26, 8})
                Case "B"c : _w.Write(New Byte() {&H68, 1})
                Case "D"c : _w.Write(New Byte() {&H6F, 8})
                Case "F"c : _w.Write(New Byte() {&H6D, 8})
                Case "S"c : _w.Write(CByte(&HE7)) : _w.Write(CUShort(8000)) : _w.Write(Collation)
                Case "M"c : _w.Write(CByte(&HE7)) : _w.Write(UShort.MaxValue) : _w.Write(Collation)
                Case "X"c : _w.Write(CByte(&HA5)) : _w.Write(UShort.MaxValue)
            End Select
            BVarChar(reader.GetName(i))
        Next
        For Each row As Object() In rows
            _w.Write(CByte(&HD1))
            For i As Integer = 0 To kinds.Length - 1
                WriteValue(kinds(i), row(i))
            Next
        Next
        Return rows.Count
    End Function

    ' From the declared column type, or for expressions from the values.
    Private Shared Function ColumnKind(ByVal declared As String, ByVal rows As List(Of Object()), ByVal i As Integer) As Char
        Dim t As String = declared.ToUpperInvariant()
        Dim kind As Char = "S"c
        If t.Contains("INT") Then
            kind = If(t.Contains("BIGINT"), "L"c, "I"c)
        ElseIf t.Contains("BIT") OrElse t.Contains("BOOL") Then
            kind = "B"c
        ElseIf t.Contains("DATE") OrElse t.Contains("TIME") Then
            kind = "D"c
        ElseIf t.Contains("CHAR") OrElse t.Contains("TEXT") Then
            kind = If(t.Contains("MAX") OrElse t.Contains("TEXT"), "M"c, "S"c)
        Else
            Dim sample As Object() = rows.Find(Function(row) Not IsDBNull(row(i)))
            Select Case If(sample Is Nothing, "", sample(i).GetType().Name)
                Case "Int64", "Int32" : kind = "I"c
                Case "Double" : kind = "F"c
                Case "Boolean" : kind = "B"c
                Case "DateTime" : kind = "D"c
                Case "Byte[]" : kind = "X"c
            End Select
        End If
        For Each row As Object() In rows
            Dim v As Object = row(i)
            If kind = "I"c AndAlso TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) Then kind = "L"c
            If kind = "S"c AndAlso Not IsDBNull(v) AndAlso Convert.ToString(v, Invariant).Length > 4000 Then kind = "M"c
        Next
        Return kind
    End Function

    Private Sub WriteValue(ByVal kind As Char, ByVal v As Object)
        If IsDBNull(v) Then
            Select Case kind
                Case "S"c : _w.Write(UShort.MaxValue)
                Case "M"c, "X"c : _w.Write(ULong.MaxValue)
                Case Else : _w.Write(CByte(0))
            End Select
            Return
        End If
        Select Case kind
            Case "I"c : _w.Write(CByte(4)) : _w.Write(Convert.ToInt32(v))
            Case "L"c : _w.Write(CByte(8)) : _w.Write(Convert.ToInt64(v))
            Case "B"c : _w.Write(CByte(1)) : _w.Write(Convert.ToBoolean(v))
            Case "F"c : _w.Write(CByte(8)) : _w.Write(Convert.ToDouble(v, Invariant))
            Case "D"c
                Dim d As DateTime = Convert.ToDateTime(v, Invariant)
                Dim days As Integer = (d.Date - Epoch).Days
                Dim ticks As Long = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If ticks = 25920000 Then days += 1 : ticks = 0
                _w.Write(CByte(8)) : _w.Write(days) : _w.Write(CInt(ticks))
            Case "S"c
                Dim bytes As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(v, Invariant))
                _w.Write(CUShort(bytes.Length)) : _w.Write(bytes)
            Case Else
                Dim bytes As Byte() = If(TypeOf v Is Byte(), v, Encoding.Unicode.GetBytes(Convert.ToString(v, Invariant)))
                _w.Write(CULng(bytes.Length))
                If bytes.Length > 0 Then _w.Write(bytes.Length) : _w.Write(bytes)
                _w.Write(0)
        End Select
    End Sub

    ' ---- parameters ----

    ' One RPC parameter: its TYPE_INFO, then its value.
    Private Function ReadValue() As Object
        Dim type As Integer = U8()
        Dim scale As Integer = 0
        Dim length As Integer
        Select Case type
            Case &H26, &H68, &H6D, &H6F, &H24 : U8() : length = U8()
            Case &H28 : length = U8()
            Case &H2A : scale = U8() : length = U8()
            Case &H6A, &H6C : U8() : U8() : scale = U8() : length = U8()
            Case &HE7, &HA7, &HAF, &HEF, &HA5, &HAD
                Dim maxLength As Integer = U16()
                Dim binary As Boolean = (type = &HA5 OrElse type = &HAD)
                If Not binary Then _pos += 5   ' collation
                Dim data As Byte()
                If maxLength = &HFFFF Then
                    data = ReadPlp()
                Else
                    length = U16()
                    data = If(length = &HFFFF, Nothing, Take(length))
                End If
                If data Is Nothing Then Return DBNull.Value
                If binary Then Return data
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode, Encoding.GetEncoding(1252)).GetString(data)
            Case Else
                Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported.")
        End Select
        If length = 0 Then Return DBNull.Value
        Dim b As Byte() = Take(length)
        Select Case type
            Case &H26
                If length = 1 Then Return CInt(b(0))
                If length = 2 Then Return CInt(BitConverter.ToInt16(b, 0))
                If length = 4 Then Return BitConverter.ToInt32(b, 0)
                Return BitConverter.ToInt64(b, 0)
            Case &H68 : Return b(0) <> 0
            Case &H6D : Return If(length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H6F
                If length = 4 Then Return Epoch.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return Epoch.AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
            Case &H24 : Return New Guid(b)
            Case &H28, &H2A
                Dim days As Integer = CInt(b(length - 3)) Or CInt(b(length - 2)) << 8 Or CInt(b(length - 1)) << 16
                Dim time As Long = 0
                For i As Integer = length - 4 To 0 Step -1
                    time = time * 256 + b(i)
                Next
                Return New DateTime(1, 1, 1).AddDays(days).AddTicks(time * CLng(10 ^ (7 - scale)))
            Case Else   ' decimal, numeric
                Dim value As Decimal = 0
                For i As Integer = length - 1 To 1 Step -1
                    value = value * 256 + b(i)
                Next
                value /= CDec(10 ^ scale)
                Return If(b(0) = 1, value, -value)
        End Select
    End Function

    Private Function ReadPlp() As Byte()
        Dim total As ULong = BitConverter.ToUInt64(_in, _pos)
        _pos += 8
        If total = ULong.MaxValue Then Return Nothing
        Dim data As New MemoryStream()
        Do
            Dim chunk As Integer = BitConverter.ToInt32(_in, _pos)
            _pos += 4
            If chunk = 0 Then Exit Do
            data.Write(_in, _pos, chunk)
            _pos += chunk
        Loop
        Return data.ToArray()
    End Function

    Private Function U8() As Integer
        _pos += 1
        Return _in(_pos - 1)
    End Function

    Private Function U16() As Integer
        _pos += 2
        Return BitConverter.ToUInt16(_in, _pos - 2)
    End Function

    Private Function Take(ByVal count As Integer) As Byte()
        Dim bytes(count - 1) As Byte
        Array.Copy(_in, _pos, bytes, 0, count)
        _pos += count
        Return bytes
    End Function

    Private Function Chars(ByVal count As Integer) As String
        Return Encoding.Unicode.GetString(Take(2 * count))
    End Function

    ' ---- tokens and packets ----

    Private Sub BVarChar(ByVal s As String)
        _w.Write(CByte(s.Length)) : _w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub EnvChange(ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String)
        _w.Write(CByte(&HE3)) : _w.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length))) : _w.Write(CByte(type))
        BVarChar(newValue) : BVarChar(oldValue)
    End Sub

    Private Sub Done(ByVal token As Integer, ByVal status As Integer, ByVal command As Integer, ByVal count As Long)
        _w.Write(CByte(token)) : _w.Write(CUShort(status)) : _w.Write(CUShort(command)) : _w.Write(count)
    End Sub

    Private Sub SqlError(ByVal number As Integer, ByVal message As String)
        Dim server As String = "SqlServer"
        _w.Write(CByte(&HAA)) : _w.Write(CUShort(14 + 2 * (message.Length + server.Length)))
        _w.Write(number) : _w.Write(CByte(1)) : _w.Write(CByte(16))
        _w.Write(CUShort(message.Length)) : _w.Write(Encoding.Unicode.GetBytes(message))
        BVarChar(server) : BVarChar("") : _w.Write(1)
    End Sub

    Private Function ReadMessage(ByRef type As Integer) As Boolean
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFully(header) Then Return False
            type = header(0)
            Dim body(CInt(header(2)) * 256 + header(3) - 9) As Byte
            If Not ReadFully(body) Then Return False
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        _in = message.ToArray()
        _pos = 0
        Return True
    End Function

    Private Function ReadFully(ByVal bytes As Byte()) As Boolean
        Dim offset As Integer = 0
        While offset < bytes.Length
            Dim n As Integer = _stream.Read(bytes, offset, bytes.Length - offset)
            If n = 0 Then Return False
            offset += n
        End While
        Return True
    End Function

    ' Sends the reply built in _buffer as packets of the agreed size.
    Private Sub Send()
        Dim data As Byte() = _buffer.ToArray()
        _buffer.SetLength(0)
        Dim offset As Integer = 0
        Dim id As Integer = 1
        Do
            Dim n As Integer = Math.Min(_packetSize - 8, data.Length - offset)
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = If(offset + n = data.Length, 1, 0)
            packet(2) = (n + 8) >> 8
            packet(3) = (n + 8) And &HFF
            packet(6) = id And &HFF
            Array.Copy(data, offset, packet, 8, n)
            _stream.Write(packet, 0, packet.Length)
            offset += n
            id += 1
        Loop While offset < data.Length
    End Sub

End Class
