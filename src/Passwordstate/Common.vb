Namespace Passwordstate

    Public Class Common

        ' Runs a query on the Passwordstate database and returns its rows; the values are given as
        ' name, value pairs.
        Friend Shared Function QueryTable(ByVal str_Query As String, ByVal ParamArray nameValues() As Object) As DataTable
            Dim dt As New DataTable
            Using db_Connection As New SqlConnection(ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                Dim db_Command As New SqlCommand(str_Query, db_Connection)
                For i As Integer = 0 To nameValues.Length - 1 Step 2
                    db_Command.Parameters.AddWithValue(nameValues(i), nameValues(i + 1))
                Next
                Using adapter As New SqlDataAdapter(db_Command)
                    adapter.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

        Public Shared Sub QuerySessionStatus(ByVal PageURL As String)
            Dim context As HttpContext = HttpContext.Current

            If context.Session("UserID") IsNot Nothing Then
                Exit Sub
            End If

            ' The signed-in user, as IIS's Windows authentication names it (DOMAIN\user)
            Dim dt_User As DataTable = QueryTable("SELECT * FROM [Users] WHERE UserID = @UserID", "@UserID", context.Request.ServerVariables("LOGON_USER"))
            If dt_User.Rows.Count = 0 Then
                context.Session("FunctionCall") = "Page = " & PageURL & ", Method = " & System.Reflection.MethodBase.GetCurrentMethod().Name.ToString()
                context.Response.Redirect("/error/recordnotfound.aspx", True)
            End If

            context.Session("UserID") = dt_User.Rows(0)("UserID").ToString()
            context.Session("FirstName") = dt_User.Rows(0)("FirstName").ToString()
            context.Session("Surname") = dt_User.Rows(0)("Surname").ToString()

            For Each dr As DataRow In QueryTable("SELECT * FROM [SystemSettings]").Rows
                context.Session("ProxyServer") = dr("ProxyServer").ToString()
                context.Session("ProxyUserName") = dr("ProxyUserName").ToString()
                context.Session("ProxyPassword") = dr("ProxyPassword").ToString()
                context.Session("PassiveNode") = dr("PassiveNode")
            Next
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            For Each dr As DataRow In QueryTable("SELECT * FROM [SystemSettings]").Rows
                If dr("CSSStyling").ToString() <> "" Then
                    Return "<style type=""text/css"">" & dr("CSSStyling").ToString() & "</style>"
                End If
            Next
            Return ""
        End Function

        Public Shared Function GetCurrentDateTime() As DateTime
            Return DateTime.Now
        End Function

        Public Shared Sub AddDebugInfoDataNoRedirect(ByVal Title As String, ByVal Detail As String, ByVal DebugType As String)
            Using db_Connection As New SqlConnection(ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                Dim db_Command As New SqlCommand("INSERT INTO [DebugInfo] (DebugDate, Title, Detail, DebugType) VALUES (@DebugDate, @Title, @Detail, @DebugType)", db_Connection)
                db_Command.Parameters.AddWithValue("@DebugDate", GetCurrentDateTime())
                db_Command.Parameters.AddWithValue("@Title", Title)
                db_Command.Parameters.AddWithValue("@Detail", Detail)
                db_Command.Parameters.AddWithValue("@DebugType", DebugType)
                db_Connection.Open()
                db_Command.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
