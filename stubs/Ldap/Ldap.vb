' Stand-in for the Active Directory domain controller that the upgrade page checks the backup
' account against. It is a plain LDAP server on 127.0.0.1 that takes a simple bind as
' "domain\user", checks the password with LogonUser (the native stand-in, which uses the local
' accounts of this machine) and answers (SAMAccountName=user) searches for local accounts.
Module Ldap

    <DllImport("advapi32.DLL", EntryPoint:="LogonUser", SetLastError:=True)>
    Function LogonUser(ByVal lpszUserName As String, ByVal lpszDomain As String, ByVal lpszPassword As String, ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Integer
    End Function

    Const LOGON32_LOGON_NETWORK As Integer = 3
    Const Success As Integer = 0, OperationsError As Integer = 1, InvalidCredentials As Integer = 49

    Sub Main(ByVal args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    ' Answers the LDAP messages of one connection until an unbind or the end of the stream.
    Sub Serve(ByVal client As TcpClient)
        Dim stream As NetworkStream = client.GetStream()
        ' An idle connection is closed after 200 ms. Mono's LDAP client leaves its connection to
        ' the finalizer, whose abort of the client's reader thread can end the process; the close
        ' lets that thread finish first.
        stream.ReadTimeout = 200
        Dim bound As Boolean = False
        Try
            Do
                Dim message() As Byte = ReadMessage(stream)
                If message Is Nothing Then Exit Do
                Dim pos As Integer = 0, tag As Integer
                Dim id() As Byte = Parse(message, pos, tag)
                Dim op() As Byte = Parse(message, pos, tag)
                If tag = &H60 Then          ' BindRequest
                    bound = Bind(op)
                    Send(stream, id, Tlv(&H61, Result(If(bound, Success, InvalidCredentials))))
                ElseIf tag = &H63 Then      ' SearchRequest
                    If Not bound Then
                        Send(stream, id, Tlv(&H65, Result(OperationsError)))
                    Else
                        Dim account As String = FindAccount(op)
                        If account IsNot Nothing Then
                            ' SearchResultEntry: DN and the one attribute cn.
                            Send(stream, id, Tlv(&H64, Str("CN=" & account).Concat(Tlv(&H30, Tlv(&H30, Str("cn").Concat(Tlv(&H31, Str(account))).ToArray()))).ToArray()))
                        End If
                        Send(stream, id, Tlv(&H65, Result(Success)))
                    End If
                ElseIf tag = &H42 Then      ' UnbindRequest
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            ' A dropped connection or a message this stand-in can't read: close the connection.
        End Try
        client.Close()
    End Sub

    ' Simple bind: name "domain\user", password checked by LogonUser.
    Function Bind(ByVal op() As Byte) As Boolean
        Dim pos As Integer = 0, tag As Integer
        Parse(op, pos, tag)                                         ' version
        Dim name As String = Encoding.UTF8.GetString(Parse(op, pos, tag))
        Dim password As String = Encoding.UTF8.GetString(Parse(op, pos, tag))
        If tag <> &H80 Then Return False                            ' only simple authentication
        Dim parts() As String = name.Split("\"c)
        Dim token As IntPtr
        SyncLock GetType(Ldap)                                      ' the native stand-in is not thread-safe
            Return LogonUser(parts(parts.Length - 1), If(parts.Length > 1, parts(0), ""), password, LOGON32_LOGON_NETWORK, 0, token) <> 0
        End SyncLock
    End Function

    ' The local account named by an equality filter on SAMAccountName, or Nothing.
    Function FindAccount(ByVal op() As Byte) As String
        Dim pos As Integer = 0, tag As Integer
        For i As Integer = 1 To 6                                   ' base, scope, deref, size, time, typesOnly
            Parse(op, pos, tag)
        Next
        Dim filter() As Byte = Parse(op, pos, tag)
        If tag <> &HA3 Then Return Nothing                          ' equalityMatch
        pos = 0
        Dim attribute As String = Encoding.UTF8.GetString(Parse(filter, pos, tag))
        Dim value As String = Encoding.UTF8.GetString(Parse(filter, pos, tag))
        If Not String.Equals(attribute, "SAMAccountName", StringComparison.OrdinalIgnoreCase) Then Return Nothing
        For Each line As String In File.ReadAllLines("/etc/passwd")
            Dim user As String = line.Split(":"c)(0)
            If String.Equals(user, value, StringComparison.OrdinalIgnoreCase) Then Return user
        Next
        Return Nothing
    End Function

    ' Reads one LDAPMessage and returns the inside of its SEQUENCE, or Nothing at the end of the stream.
    Function ReadMessage(ByVal stream As Stream) As Byte()
        If stream.ReadByte() < 0 Then Return Nothing
        Dim length As Integer = ReadByte(stream)
        If length > 127 Then
            Dim count As Integer = length - 128
            length = 0
            For i As Integer = 1 To count
                length = length * 256 + ReadByte(stream)
            Next
        End If
        Dim content(length - 1) As Byte
        Dim done As Integer = 0
        While done < length
            Dim n As Integer = stream.Read(content, done, length - done)
            If n = 0 Then Throw New IOException("connection closed")
            done += n
        End While
        Return content
    End Function

    Function ReadByte(ByVal stream As Stream) As Integer
        Dim b As Integer = stream.ReadByte()
        If b < 0 Then Throw New IOException("connection closed")
        Return b
    End Function

    ' Reads the BER element at pos: returns its content, sets its tag and moves pos past it.
    Function Parse(ByVal data() As Byte, ByRef pos As Integer, ByRef tag As Integer) As Byte()
        tag = data(pos)
        Dim length As Integer = data(pos + 1)
        pos += 2
        If length > 127 Then
            Dim count As Integer = length - 128
            length = 0
            For i As Integer = 1 To count
                length = length * 256 + data(pos)
                pos += 1
            Next
        End If
        Dim content(length - 1) As Byte
        Array.Copy(data, pos, content, 0, length)
        pos += length
        Return content
    End Function

    ' A BER element: tag, length (short form, or long form with four bytes), content.
    Function Tlv(ByVal tag As Integer, ByVal content() As Byte) As Byte()
        Dim length() As Byte
        If content.Length < 128 Then
            length = {CByte(content.Length)}
        Else
            length = {&H84, CByte(content.Length >> 24 And 255), CByte(content.Length >> 16 And 255), CByte(content.Length >> 8 And 255), CByte(content.Length And 255)}
        End If
        Return {CByte(tag)}.Concat(length).Concat(content).ToArray()
    End Function

    Function Str(ByVal text As String) As Byte()
        Return Tlv(&H4, Encoding.UTF8.GetBytes(text))
    End Function

    ' LDAPResult: resultCode, empty matchedDN, empty diagnosticMessage.
    Function Result(ByVal code As Integer) As Byte()
        Return Tlv(&HA, {CByte(code)}).Concat(Str("")).Concat(Str("")).ToArray()
    End Function

    Sub Send(ByVal stream As Stream, ByVal id() As Byte, ByVal op() As Byte)
        Dim message() As Byte = Tlv(&H30, Tlv(&H2, id).Concat(op).ToArray())
        stream.Write(message, 0, message.Length)
    End Sub

End Module
