' The page in its host, reached as a browser's requests reach it, and the state that the page and
' the stand-ins keep (the database, the files, the services' states).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Site
    Public Shared ReadOnly State As String = If(Environment.GetEnvironmentVariable("STATE"), "/srv/upgrade-test")
    Public Shared ReadOnly Root As String = State & "/site"
    Public Shared ReadOnly Backups As String = State & "/backups"
    Public Const PageUrl As String = "http://127.0.0.1:8080/upgrades/step1.aspx"
    Public Const Account As String = "pstest"
    Public Const AccountPassword As String = "Test-Pass1"

    Private ReadOnly _client As HttpClient
    Public Html As String
    Public Response As HttpResponseMessage

    Public Sub New(Optional user As String = "PSDOMAIN\admin", Optional password As String = "admin")
        _client = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()})
        _client.Timeout = TimeSpan.FromMinutes(5)
        _client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(user & ":" & password)))
    End Sub

    Public Function Open(Optional query As String = "") As Site
        Return Answer(_client.GetAsync(PageUrl & query).Result)
    End Function

    ' Posts the form back as the page's __doPostBack(button) does.
    Public Function PostBack(button As String) As Site
        Dim fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", button}, {"__EVENTARGUMENT", ""}}
        For Each m As Match In Regex.Matches(Html, "<input [^>]*>|<textarea [^>]*>[^<]*")
            Dim name As String = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            If name <> "" AndAlso Not fields.ContainsKey(name) Then fields(name) = Field(name)
        Next
        Return Answer(_client.PostAsync(PageUrl, New FormUrlEncodedContent(fields)).Result)
    End Function

    Private Function Answer(response As HttpResponseMessage) As Site
        Me.Response = response
        Html = response.Content.ReadAsStringAsync().Result
        Return Me
    End Function

    ' The value of a form field as the page rendered it.
    Public Function Field(name As String) As String
        Dim m As Match = Regex.Match(Html, "<textarea [^>]*name=""" & Regex.Escape(name) & """[^>]*>\r?\n?([^<]*)")
        If Not m.Success Then
            Dim tag As String = Regex.Match(Html, "<input [^>]*name=""" & Regex.Escape(name) & """[^>]*>").Value
            m = Regex.Match(tag, "value=""([^""]*)""")
        End If
        Return WebUtility.HtmlDecode(m.Groups(1).Value)
    End Function

    Public ReadOnly Property Location As String
        Get
            Return If(Response.Headers.Location Is Nothing, "", Response.Headers.Location.ToString())
        End Get
    End Property

    Public ReadOnly Property StartEnabled As Boolean
        Get
            Return Html.Contains("onclick=""stopWindowsService(); return false;""")
        End Get
    End Property

    ' Runs SQL on the stand-in's data, with name, value pairs for its parameters.
    Public Shared Function Sql(text As String, ParamArray nameValues() As Object) As List(Of Object())
        Using connection As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & State & "/data/passwordstate.db")
            connection.Open()
            Dim command = connection.CreateCommand()
            command.CommandText = text
            For i As Integer = 0 To nameValues.Length - 1 Step 2
                command.Parameters.AddWithValue(nameValues(i), nameValues(i + 1))
            Next
            Dim rows As New List(Of Object())
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim row(reader.FieldCount - 1) As Object
                    reader.GetValues(row)
                    rows.Add(row)
                End While
            End Using
            Return rows
        End Using
    End Function

    ' The backup settings the tests start from: the tests' local account, in a domain that the AD
    ' domains table does not hold (the account check has tests of its own), backups before upgrades.
    Public Shared Sub BackupSettings(Optional path As String = Nothing, Optional user As String = "LOCAL\" & Account, Optional password As String = AccountPassword, Optional excludeDB As Boolean = False, Optional perform As Boolean = True, Optional keep As Integer = 2)
        Sql("DELETE FROM BackupSettings")
        Sql("INSERT INTO BackupSettings VALUES (@path, @keep, @user, @password, @exclude, @perform)", "@path", If(path, Backups), "@keep", keep, "@user", user, "@password", password, "@exclude", excludeDB, "@perform", perform)
    End Sub

    Public Shared Property Service(name As String) As String
        Get
            Return File.ReadAllText(State & "/services/" & name).Trim()
        End Get
        Set(value As String)
            File.WriteAllText(State & "/services/" & name, value)
            File.SetUnixFileMode(State & "/services/" & name, CType(&O666, UnixFileMode))
        End Set
    End Property

    Public Shared Function UpgradeLog() As String
        Dim log As String = Root & "/upgrades/UpgradeLog.txt"
        Return If(File.Exists(log), File.ReadAllText(log), "")
    End Function

    Public Shared Function Run(file As String, args As String) As String
        Dim p = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo(file, args) With {.RedirectStandardOutput = True})
        Dim output As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

    ' Makes the tests' local account, which the logon and LDAP stand-ins check.
    Shared Sub New()
        Run("useradd", "-M " & Account)
        Run("bash", "-c ""echo '" & Account & ":" & AccountPassword & "' | chpasswd""")
    End Sub
End Class
