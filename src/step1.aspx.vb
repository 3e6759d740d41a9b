Imports System.IO
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.Configuration
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ServiceProcess
Imports System.DirectoryServices
Imports Passwordstate

Public Class upgrades_step1
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents HAInstanceDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Image3 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents RadTabStrip1 As Global.Telerik.Web.UI.RadTabStrip
    Protected WithEvents UpgradeProgress As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents UpgradePage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents RadMultiPage1 As Global.Telerik.Web.UI.RadMultiPage
    Protected WithEvents StatusLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents loadingImage1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents CancelButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents StartUpgradeButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents BackupFilePath As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents BackupsToKeep As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents BackupUserName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents BackupFileName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ExcludeDBBackup As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents PerformBackupBeforeUpgrade As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DownloadButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ExtractBuildButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents BackupWebButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents BackupDBButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents RemoveOldFilesButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents DeleteOldBuildButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents CopyNewBuildButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents StopWindowsServiceButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents UpgradeValid As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Public Const LOGON32_LOGON_INTERACTIVE As Integer = 2

    Public Const LOGON32_LOGON_NETWORK As Integer = 3
    Public Const LOGON32_LOGON_BATCH As Integer = 4
    Public Const LOGON32_LOGON_SERVICE As Integer = 5
    Public Const LOGON32_LOGON_UNLOCK As Integer = 7
    Public Const LOGON32_LOGON_NETWORK_CLEARTEXT As Integer = 8
    Public Const LOGON32_LOGON_NEW_CREDENTIALS As Integer = 9
    Public Const LOGON32_PROVIDER_DEFAULT As Integer = 0
    Public Const LOGON32_PROVIDER_WINNT35 As Integer = 1
    Public Const LOGON32_PROVIDER_WINNT40 As Integer = 2
    Public Const LOGON32_PROVIDER_WINNT50 As Integer = 3

    <DllImport("advapi32.DLL", EntryPoint:="LogonUser", SetLastError:=True)>
    Public Shared Function LogonUser(ByVal lpszUserName As String, ByVal lpszDomain As String, ByVal lpszPassword As String, ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Integer
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            If Not SecurityAdmin.QueryIfSecurityAdminRole("PS Backups and Upgrades") Then
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            Session("InactivityTimeout") = 1440
            Session.Timeout = Session("InactivityTimeout")

            BackupFileName.Text = "Passwordstate" & Common.GetCurrentDateTime().ToString("yyyyMMddHHmmss")
            PopulateHiddenFields()

            Dim navFrom As String = Request.QueryString("NavFrom")

            If navFrom = "DefaultHA" Then
                Session("SecondaryNode") = True
            Else

                If Session("PassiveNode") = False Then
                    HAInstanceDiv.Visible = False
                    Session("SecondaryNode") = False
                Else
                    HAInstanceDiv.Visible = True
                    Session("SecondaryNode") = True
                End If

            End If

            Server.ScriptTimeout = 3600
            Dim _runtimeSection = New HttpRuntimeSection()
            _runtimeSection.MaxRequestLength = 1024000
            _runtimeSection.ExecutionTimeout = TimeSpan.FromMinutes(60)

            ' Check if Backup/Upgrade account is specified
            ValidateBackupAccountDetails()
        Else
            Server.ScriptTimeout = 3600
            Dim _runtimeSection = New HttpRuntimeSection()
            _runtimeSection.MaxRequestLength = 1024000
            _runtimeSection.ExecutionTimeout = TimeSpan.FromMinutes(60)
        End If

    End Sub

    Public Sub PopulateHiddenFields()
        ' Query the Backup and Modify page, for the values entered by the user
        Dim dt_BackupSettings As DataTable = New DataTable
        dt_BackupSettings = Backup.QueryBackupSettings()

        If dt_BackupSettings.Rows.Count = 0 Then
            System.Web.HttpContext.Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & System.Reflection.MethodBase.GetCurrentMethod().Name.ToString()
            Response.Redirect("/error/recordnotfound.aspx", False)
        Else
            For Each dr As DataRow In dt_BackupSettings.Rows
                BackupsToKeep.Text = dr("BackupsToKeep").ToString()
                BackupFilePath.Text = dr("BackupFilePath").ToString()
                BackupUserName.Text = dr("BackupUserName").ToString()
                Session("BackupPassword") = dr("BackupPassword").ToString()
                ExcludeDBBackup.Text = dr("ExcludeDBBackup").ToString()
                PerformBackupBeforeUpgrade.Text = dr("PerformBackupBeforeUpgrade").ToString()

                If (dr("BackupFilePath").ToString() = "" Or dr("BackupUserName").ToString() = "" Or dr("BackupPassword").ToString() = "") Then
                    If (dr("PerformBackupBeforeUpgrade").ToString() = "False") Then
                        Continue For
                    End If
                    RadAjaxManager1.Alert("Please note that either the Backup File Path, UserName or Password is blank in the database. Please go back to the 'Backup Settings' and specify valid settings for these fields.")
                    StartUpgradeButton.Enabled = False
                    StartUpgradeButton.OnClientClick = Nothing
                    StartUpgradeButton.CssClass = "stLink2_Disabled"
                End If
            Next
        End If
        dt_BackupSettings.Dispose()
    End Sub

    Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Dim secondaryNode As Boolean = Session("SecondaryNode")

        If secondaryNode = False Then
            Response.Redirect("default.aspx")
        Else
            Response.Redirect("defaultha.aspx")
        End If
    End Sub

    Protected Sub BackupWebButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupWebButton.Click
        Dim BackupSourceFolder As String = Server.MapPath("~")

        UpgradeValid.Text = "OK"
        Upgrade.UpdateUpgradeLogFile("Compressing and backing up of web files started.")

        Try

            ' Backup website files into secure location
            Dim secondaryNode As Boolean = Session("SecondaryNode")

            If secondaryNode = False Then
                Dim destination_path As String = BackupFilePath.Text & "\" & BackupFileName.Text & ".zip"
                Dim exceptions = New List(Of String)()
                CreateArchive(BackupSourceFolder, exceptions, destination_path)
            End If


            If UpgradeValid.Text = "OK" Then
                Upgrade.UpdateUpgradeLogFile("Compressing and backing up of web files completed.")

                Dim js As String = ""

                ' If we need to exclude database backup, then go onto remove old backups, if not, then carry on with database backup
                If LCase(ExcludeDBBackup.Text) = "true" Then
                    js = "RemoveOldFilesButton();"
                Else
                    js = "startDBBackup();"
                End If

                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

            End If

        Catch ex As Exception

            ' Write record to the database BackupStatus table, to indicate the backup Failed
            RecordFailedBackup(ex.Message)

        End Try

    End Sub

    Public Sub CreateArchive(folder As String, exceptions As IList(Of String), archiveName As String)

        Try

            Dim fullPath As String = Path.GetFullPath(folder)
            Dim zipPath As String = Path.Combine(fullPath, archiveName)
            Dim ImpersonationToken As IntPtr = New IntPtr(0)
            Dim SplitAccountName() As String = BackupUserName.Text.Split("\")
            Dim SystemDomain As String = SplitAccountName(0)
            Dim SystemAccount As String = SplitAccountName(1)
            Dim newImpersonationcontext As WindowsImpersonationContext = Nothing
            Dim identity As WindowsIdentity = Nothing

            If LogonUser(SystemAccount, SystemDomain, Session("BackupPassword"), LOGON32_LOGON_BATCH, LOGON32_PROVIDER_DEFAULT, ImpersonationToken) Then

                identity = New WindowsIdentity(ImpersonationToken)
                newImpersonationcontext = identity.Impersonate()

                ZipHelper.CreateFromDirectory(folder, zipPath, IO.Compression.CompressionLevel.Fastest, True, System.Text.Encoding.UTF8)

            Else
                RecordFailedBackup("File copy failed - please check if the Backup Path, UserName and Password are correct, and that the account you specified has permissions to write to this directory.")
            End If

            If Not identity Is Nothing Then
                identity.Dispose()
            End If
            If Not newImpersonationcontext Is Nothing Then
                newImpersonationcontext.Dispose()
            End If

        Catch ex As Exception

            ' Write record to the database BackupStatus table, to indicate the backup Failed
            RecordFailedBackup(ex.Message)
            Exit Sub

        Finally

        End Try

    End Sub

    Private Shared Function Excluded(file As String, exceptions As IList(Of String)) As Boolean
        Dim someExcludedFolders = (From x In exceptions
        Where x.StartsWith("\") OrElse x.StartsWith("/")).ToList()

        If exceptions.Contains(Path.GetExtension(file)) Then
            Return True
        End If

        For Each folder In someExcludedFolders

            If Path.GetDirectoryName(file).Contains(folder) Then
                Return True
            End If

        Next

        Return False
    End Function

    Protected Sub BackupDBButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupDBButton.Click
        Dim DatabaseBackupFullPath As String
        Dim RecordsAffected As Integer = 0

        DatabaseBackupFullPath = BackupFilePath.Text & "\" & BackupFileName.Text & ".bak"
        Dim str_Query As String = ""

        ' This query is simply using the '@DatabaseName' variable in there, so we do not need to hardcode the actual database name.
        str_Query = "DECLARE @DatabaseName nvarchar(400) "
        str_Query += "SET @DatabaseName = db_name() "
        str_Query += "BACKUP DATABASE @DatabaseName TO DISK = @DBFileName WITH FORMAT"

        Upgrade.UpdateUpgradeLogFile("Backing up of database started.")

        Try

            ' Backup database into secure location
            Dim secondaryNode As Boolean = Session("SecondaryNode")

            If secondaryNode = False Then
                Dim db_Connection As SqlConnection = New SqlConnection(ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                Dim db_Command As SqlCommand = New SqlCommand(str_Query, db_Connection)
                db_Command.Parameters.AddWithValue("@DBFileName", DatabaseBackupFullPath)
                db_Command.CommandTimeout = 0

                Using db_Connection
                    db_Connection.Open()
                    RecordsAffected = db_Command.ExecuteNonQuery()

                End Using
            End If


            If UpgradeValid.Text = "OK" Then
                Upgrade.UpdateUpgradeLogFile("Backing up of database completed.")

                Dim js As String = "RemoveOldFilesButton();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)
            End If

        Catch ex As Exception

            ' Write record to the database BackupStatus table, to indicate the backup Failed
            RecordFailedBackup(ex.Message)

        End Try

    End Sub

    Public Sub RecordFailedBackup(ByVal ErrorMessage As String)
        Dim str_Query As String = ""
        Dim RecordsAffected As Integer = 0

        UpgradeValid.Text = ErrorMessage
        Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & ErrorMessage)

        ' Write record to the database BackupStatus table, to indicate the backup Failed
        If Session("SecondaryNode") = False Then
            Using connExternal As OleDb.OleDbConnection = New OleDb.OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                str_Query = "INSERT INTO [BackupStatus] (BackupDate, DBBackupName, WebBackupName, BackupDetail, BackupStatus) "
                str_Query += "VALUES (?, ?, ?, ?, ?)"

                Dim cmd_External As New OleDb.OleDbCommand(str_Query, connExternal)
                cmd_External.Parameters.AddWithValue("BackupDate", Common.GetCurrentDateTime())
                cmd_External.Parameters.AddWithValue("DBBackupName", BackupFileName.Text & ".bak")
                cmd_External.Parameters.AddWithValue("WebBackupName", BackupFileName.Text & ".zip")
                cmd_External.Parameters.AddWithValue("BackupDetail", "Failed manual backup performed by " & Session("FirstName") & " " & Session("Surname") & " (" & Session("UserID") & "). Error = " & ErrorMessage)
                cmd_External.Parameters.AddWithValue("BackupStatus", False)

                connExternal.Open()
                RecordsAffected = cmd_External.ExecuteNonQuery()
                connExternal.Close()
            End Using
        End If

        Dim js As String = "UpgradeError();"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)
    End Sub

    Protected Sub RemoveOldFilesButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveOldFilesButton.Click

        Dim str_Query As String = ""
        Dim RecordsAffected As Integer = 0

        ' Write record to the database BackupStatus table, to indicate the backup was a success
        If Session("SecondaryNode") = False Then
            Using connExternal As OleDb.OleDbConnection = New OleDb.OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                str_Query = "INSERT INTO [BackupStatus] (BackupDate, DBBackupName, WebBackupName, BackupDetail, BackupStatus) "
                str_Query += "VALUES (?, ?, ?, ?, ?)"

                Dim cmd_External As New OleDb.OleDbCommand(str_Query, connExternal)
                cmd_External.Parameters.AddWithValue("BackupDate", Common.GetCurrentDateTime())
                cmd_External.Parameters.AddWithValue("DBBackupName", BackupFileName.Text & ".bak")
                cmd_External.Parameters.AddWithValue("WebBackupName", BackupFileName.Text & ".zip")
                cmd_External.Parameters.AddWithValue("BackupDetail", "Successful manual backup performed by " & Session("FirstName") & " " & Session("Surname") & " (" & Session("UserID") & ") to path " & BackupFilePath.Text & ".")
                cmd_External.Parameters.AddWithValue("BackupStatus", True)

                connExternal.Open()
                RecordsAffected = cmd_External.ExecuteNonQuery()
                connExternal.Close()
            End Using

            ' Remove old backups
            RemoveOldBackups()
        End If

    End Sub

    Public Sub RemoveOldBackups()

        Dim InputStrings As String() = BackupUserName.Text.Split("\")
        Dim SystemDomain As String = InputStrings(0)
        Dim SystemAccount As String = InputStrings(1)
        Dim newImpersonationcontext As WindowsImpersonationContext

        ' Remove old Passwordstate backups
        Upgrade.UpdateUpgradeLogFile("Removing old backups started.")

        Try

            ' Query for latest x backups (defined in the user's preferences), and return name of Passwordstate Backup and Passwordstate Database Backup (both files)
            Dim str_Path As String = ""
            Dim str_Query As String = ""

            Dim oDataSource As SqlDataSource
            Dim soDataSourceView As DataView
            Dim oArgs As DataSourceSelectArguments = New DataSourceSelectArguments(Nothing)
            Dim dt_UsersBackups As DataTable = Nothing

            oDataSource = New SqlDataSource()
            oDataSource.ConnectionString = ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString

            str_Query = "SELECT TOP " & CInt(BackupsToKeep.Text) & " * FROM [BackupStatus] WHERE BackupStatus = 1 ORDER BY BackupDate DESC"
            oDataSource.SelectCommand = str_Query

            soDataSourceView = oDataSource.Select(oArgs)

            dt_UsersBackups = New DataTable
            dt_UsersBackups.Columns.Add("BackupStatusID").DataType = GetType(Integer)
            dt_UsersBackups.Columns.Add("DBBackupName")
            dt_UsersBackups.Columns.Add("WebBackupName")

            For Each dr As DataRowView In soDataSourceView
                dt_UsersBackups.Rows.Add(dr("BackupStatusID"), dr("DBBackupName"), dr("WebBackupName"))
            Next

            ' Impersonate user specified in /admin/settings
            Dim ImpersonationToken As IntPtr = New IntPtr(0)
            Dim identity As WindowsIdentity = Nothing
            newImpersonationcontext = Nothing

            If LogonUser(SystemAccount, SystemDomain, Session("BackupPassword"), LOGON32_LOGON_BATCH, LOGON32_PROVIDER_DEFAULT, ImpersonationToken) Then

                identity = New WindowsIdentity(ImpersonationToken)
                newImpersonationcontext = identity.Impersonate()

                str_Path = BackupFilePath.Text & "\"
                Dim diSource As New IO.DirectoryInfo(str_Path)
                Dim aryFiles As IO.FileInfo() = diSource.GetFiles

                For Each fiFile As IO.FileInfo In aryFiles

                    ' Only process files who's name starts with Passwordstate
                    If Left(fiFile.Name, 13) = "Passwordstate" Then
                        If Not BackupExists(dt_UsersBackups, fiFile.Name) Then
                            ' Delete this file
                            Dim FullPathToBackupFile As String

                            FullPathToBackupFile = BackupFilePath.Text & "\" & fiFile.Name

                            If File.Exists(FullPathToBackupFile) Then
                                File.Delete(FullPathToBackupFile)
                            End If
                        End If
                    End If
                Next
            End If

            If Not newImpersonationcontext Is Nothing Then
                ' Revert credentials
                newImpersonationcontext.Undo()
            End If

            Upgrade.UpdateUpgradeLogFile("Removing old backups completed.")

            Dim js As String = "startDownload();"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

        Catch ex As Exception

            ' Write record to the database BackupStatus table, to indicate the backup Failed
            RecordFailedBackup(ex.Message)
            Exit Sub
        End Try

    End Sub

    Public Function BackupExists(ByVal dataTable As DataTable, ByVal BackupFileName As String) As Boolean
        Dim found As Boolean = False

        For Each dr As DataRow In dataTable.Rows
            If BackupFileName = dr("WebBackupName").ToString() Or BackupFileName = dr("DBBackupName").ToString() Then
                found = True
            End If
        Next

        Return found
    End Function

    Protected Sub StopWindowsServiceButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StopWindowsServiceButton.Click
        ' Stop Windows Service for Passwordstate
        Dim js As String = ""
        UpgradeValid.Text = "OK"
        Upgrade.UpdateUpgradeLogFile("Stopping of the Passwordstate Windows Service started.")

        Try
            Dim SplitAccountName() As String = BackupUserName.Text.Split("\")
            Dim SystemDomain As String = SplitAccountName(0)
            Dim SystemAccount As String = SplitAccountName(1)
            Dim ImpersonationToken As IntPtr = IntPtr.Zero
            Dim newImpersonationcontext As WindowsImpersonationContext = Nothing
            Dim identity As WindowsIdentity = Nothing

            ' Impersonate user specified in /admin/settings
            If LogonUser(SystemAccount, SystemDomain, Session("BackupPassword"), LOGON32_LOGON_NETWORK, LOGON32_PROVIDER_DEFAULT, ImpersonationToken) Then

                identity = New WindowsIdentity(ImpersonationToken)
                newImpersonationcontext = identity.Impersonate()

                ' Stop service
                StopWindowService("Passwordstate Service")

                ' Stop service
                StopWindowServiceNoException("Passwordstate-Gateway")
            Else
                UpgradeValid.Text = "There was an issue stopping one of the Passwordstate Windows Services."
                Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)

                js = "UpgradeError();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

            End If

            If Not newImpersonationcontext Is Nothing Then
                ' Revert credentials
                newImpersonationcontext.Undo()
            End If

            Upgrade.UpdateUpgradeLogFile("Stopping of the Passwordstate Windows Service completed.")

            Dim secondaryNode As Boolean = Session("SecondaryNode")

            If secondaryNode = False Then
                js = "startBackup();"
            Else
                js = "startDownload();"
            End If

            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

        Catch ex As Exception

            If ex.Message.IndexOf("Cannot open Passwordstate Service") <> -1 Then
                UpgradeValid.Text = "There was an error trying to stop the Passwordstate Windows Service. It's possible the account you've specified for Backups and Upgrades doesn't have the permissions to stop this Windows Service."
            Else
                UpgradeValid.Text = ex.Message.ToString() & " - Method = StopWindowsServiceButton_Click"
            End If

            Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)

            js = "UpgradeError();"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

        End Try

    End Sub

    Protected Sub DownloadButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DownloadButton.Click
        Dim SystemDomain As String
        Dim SplitAccountName() As String
        Dim SystemAccount As String
        Dim ProxyServer As String = Session("ProxyServer").ToString()
        Dim objProxy As System.Net.WebProxy = Nothing
        Dim ImpersonationToken As IntPtr = New IntPtr(0)
        Dim FolderPath As String = Server.MapPath("~")
        Dim startupScript As String = ""
        Dim newImpersonationcontext As WindowsImpersonationContext = Nothing
        Dim identity As WindowsIdentity = Nothing

        ' Impersonate user specified in /admin/settings
        SplitAccountName = BackupUserName.Text.Split("\")
        SystemDomain = SplitAccountName(0)
        SystemAccount = SplitAccountName(1)

        Upgrade.UpdateUpgradeLogFile("Downloading of file passwordstate_upgrade.zip started.")

        Try

            If LogonUser(SystemAccount, SystemDomain, Session("BackupPassword"), LOGON32_LOGON_BATCH, LOGON32_PROVIDER_DEFAULT, ImpersonationToken) Then

                identity = New WindowsIdentity(ImpersonationToken)
                newImpersonationcontext = identity.Impersonate()

                Dim str_Path As String = FolderPath & "\upgrades\passwordstate\"
                DeleteFilesInFolder(str_Path, False)

                If ProxyServer <> "" Then
                    objProxy = New System.Net.WebProxy(ProxyServer, True)
                    objProxy.UseDefaultCredentials = True
                    If Session("ProxyUserName").ToString() <> "" Then
                        objProxy.Credentials = New System.Net.NetworkCredential(Session("ProxyUserName").ToString(), Session("ProxyPassword").ToString())
                    End If
                End If

                Dim wfw As New WebDownload
                wfw.Timeout = 3600000
                If ProxyServer <> "" Then
                    wfw.Proxy = objProxy
                End If
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                If Not File.Exists(FolderPath & "\upgrades\passwordstate_upgrade.zip") Then

                    Dim zipUrl = "https://www.cybenex.example/getupgradefile.aspx"
                    wfw.DownloadFile(zipUrl, FolderPath & "\upgrades\passwordstate_upgrade.zip")

                    ' Check if the file now exists
                    If Not File.Exists(FolderPath & "\upgrades\passwordstate_upgrade.zip") Then
                        UpgradeValid.Text = "The file 'passwordstate_upgrade.zip' does not exist in the /upgrades folder, so the upgrade cannot continue."
                        Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
                        startupScript = "UpgradeError();"
                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", startupScript.ToString(), True)
                    End If
                End If
            Else
                UpgradeValid.Text = "Authentication Failed = Please check if the UserName and Password you have specified for Backups and Upgrades is correct."
                Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
                startupScript = "UpgradeError();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", startupScript.ToString(), True)

            End If

            If Not newImpersonationcontext Is Nothing Then
                ' Revert credentials
                newImpersonationcontext.Undo()
            End If

            Upgrade.UpdateUpgradeLogFile("Downloading of file passwordstate_upgrade.zip completed.")

            startupScript = "startExtraction();"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", startupScript.ToString(), True)

        Catch ex As Exception

            If ex.Message = "An exception occurred during a WebClient request." Then

                ' It appears the backend component could not access the internet
                UpgradeValid.Text = "An issue has been detected downloading the latest build from CybeNex' web site. It's possible you may need to check or enable Proxy Server settings under the Administration -> Passwordstate Administration -> System Settings area."

            Else

                UpgradeValid.Text = ex.Message.ToString() & " - Method = DownloadButton_Click"

            End If

            Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)

            Response.Redirect("/error/downloaderror.aspx", True)

        End Try

    End Sub

    Protected Sub ExtractBuildButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExtractBuildButton.Click
        Dim SystemDomain As String
        Dim SplitAccountName() As String
        Dim SystemAccount As String
        Dim js As String = ""
        Dim FolderPath As String = Server.MapPath("~")
        Dim ZipFile As String = FolderPath & "\upgrades\passwordstate_upgrade.zip"
        Dim DestinationPath As String = FolderPath & "\upgrades\"
        Dim ImpersonationToken As IntPtr = New IntPtr(0)
        Dim newImpersonationcontext As WindowsImpersonationContext = Nothing
        Dim identity As WindowsIdentity = Nothing


        ' Impersonate user specified in /admin/settings
        SplitAccountName = BackupUserName.Text.Split("\")
        SystemDomain = SplitAccountName(0)
        SystemAccount = SplitAccountName(1)

        Upgrade.UpdateUpgradeLogFile("Extracting of files in file passwordstate_upgrade.zip started.")

        Try

            ' Extract files from file passwordstate_upgrade.zip into the /upgrades/passwordstate folder
            If LogonUser(SystemAccount, SystemDomain, Session("BackupPassword"), LOGON32_LOGON_BATCH, LOGON32_PROVIDER_DEFAULT, ImpersonationToken) Then
                identity = New WindowsIdentity(ImpersonationToken)
                newImpersonationcontext = identity.Impersonate()

                System.IO.Compression.ZipFile.ExtractToDirectory(ZipFile, DestinationPath)

            Else
                UpgradeValid.Text = "Authentication Failed = Please check if the UserName and Password you have specified for Backups and Upgrades is correct."
                Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
                js = "UpgradeError();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)
            End If

            If Not newImpersonationcontext Is Nothing Then
                ' Revert credentials
                newImpersonationcontext.Undo()
            End If

            ' Check for erroneous build
            If UpgradeValid.Text = "OK" Then
                Upgrade.UpdateUpgradeLogFile("Extracting of files in file passwordstate_upgrade.zip completed.")

                js = "CopyNewBuild();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)
            End If


        Catch ex As Exception
            Dim errorMsg As String = ex.Message.ToString() & " - Method = ExtractBuildButton_Click"

            If errorMsg.ToLower().Contains("end of central directory") Then
                errorMsg = "It appears the file /upgrades/passwordstate_upgrade.zip is corrupt. Please delete this file and then restart the upgrade process again - Passwordstate will attempt to download this file again."
            End If
            UpgradeValid.Text = errorMsg

            Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)

            js = "UpgradeError();"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

        End Try

    End Sub

    Protected Sub CopyNewBuildButton_Click(sender As Object, e As EventArgs) Handles CopyNewBuildButton.Click
        Dim FolderPath As String = Server.MapPath("~")
        Dim ZipFile As String = FolderPath & "\upgrades\passwordstate_upgrade.zip"
        Dim CopyFromPath As String = FolderPath & "\upgrades\passwordstate\"
        Dim js As String = ""

        Upgrade.UpdateUpgradeLogFile("Copying of new files started.")

        Try
            ' Copy all new backed up files into the web folder
            Dim source As DirectoryInfo = New DirectoryInfo(CopyFromPath)
            Dim target As DirectoryInfo = New DirectoryInfo(FolderPath)

            CopyNewFiles(source, target)
            Upgrade.UpdateUpgradeLogFile("Finished copying of new files.")

            StartWindowsService()
            Upgrade.UpdateUpgradeLogFile("Finished starting the Passwordstate Windows Service.")

            DeleteFile(ZipFile)
            Upgrade.UpdateUpgradeLogFile("Finished deleting the Passwordstate_Upgrade.zip file.")

            DeleteFilesInFolder(CopyFromPath, False)
            Upgrade.UpdateUpgradeLogFile("Finished deleting all temp files in the folder /upgrades/passwordstate.")


            If UpgradeValid.Text = "OK" Then
                Upgrade.UpdateUpgradeLogFile("Preparing for upgrade has completed successfully.")

                js = "UpgradeComplete();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)
            End If


        Catch ex As Exception
            UpgradeValid.Text = ex.Message.ToString() & " - Method = CopyNewBuildButton_Click"

            Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)

            js = "UpgradeError();"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

        End Try
    End Sub

    Public Sub CopyNewFiles(ByVal source As DirectoryInfo, ByVal target As DirectoryInfo)
        Dim InputStrings As String() = BackupUserName.Text.Split("\")
        Dim SystemDomain As String = InputStrings(0)
        Dim SystemAccount As String = InputStrings(1)
        Dim js As String
        Dim ImpersonationToken As IntPtr = New IntPtr(0)
        Dim newImpersonationcontext As WindowsImpersonationContext = Nothing
        Dim identity As WindowsIdentity = Nothing

        Try

            ' Impersonate user specified in /admin/settings
            If LogonUser(SystemAccount, SystemDomain, Session("BackupPassword"), LOGON32_LOGON_BATCH, LOGON32_PROVIDER_DEFAULT, ImpersonationToken) Then

                identity = New WindowsIdentity(ImpersonationToken)
                newImpersonationcontext = identity.Impersonate()

                For Each sourceFile As System.IO.FileInfo In source.GetFiles()
                    Try
                        sourceFile.CopyTo(Path.Combine(target.ToString(), sourceFile.Name), True)
                    Catch ex As System.Exception
                        If (sourceFile.Name).ToString.Contains("SQLite.Interop.dll") Then 'Ignore File locked exception for - SQLite.Interop.dll
                        Else

                            UpgradeValid.Text = ex.Message.ToString() & " - Method = CopyNewFiles"
                            Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
                            js = "UpgradeError();"
                            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)
                        End If
                    End Try

                Next

                For Each subDir As DirectoryInfo In source.GetDirectories()
                    Dim NextTarget As DirectoryInfo = target.CreateSubdirectory(subDir.Name)
                    CopyNewFiles(subDir, NextTarget)
                Next
            Else
                UpgradeValid.Text = "Authentication Failed = Please check if the UserName and Password you have specified for Backups and Upgrades is correct."
                Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
                js = "UpgradeError();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)
            End If

            If Not newImpersonationcontext Is Nothing Then
                ' Revert credentials
                newImpersonationcontext.Undo()
            End If


        Catch ex As Exception

            UpgradeValid.Text = ex.Message.ToString() & " - Method = CopyNewFiles"
            Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
            js = "UpgradeError();"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

        End Try
    End Sub

    Public Sub DeleteFilesInFolder(ByVal FolderPath As String, ByVal DeleteFolderAsWell As Boolean)
        Dim InputStrings As String() = BackupUserName.Text.Split("\")
        Dim SystemDomain As String = InputStrings(0)
        Dim SystemAccount As String = InputStrings(1)
        Dim ImpersonationToken As IntPtr = New IntPtr(0)
        Dim newImpersonationcontext As WindowsImpersonationContext = Nothing
        Dim identity As WindowsIdentity = Nothing

        Try
            ' Impersonate user specified in /admin/settings
            If LogonUser(SystemAccount, SystemDomain, Session("BackupPassword"), LOGON32_LOGON_BATCH, LOGON32_PROVIDER_DEFAULT, ImpersonationToken) Then

                identity = New WindowsIdentity(ImpersonationToken)
                newImpersonationcontext = identity.Impersonate()

                If IO.Directory.Exists(FolderPath) Then
                    Dim DirInfo As New System.IO.DirectoryInfo(FolderPath)
                    Dim FileObject As System.IO.FileInfo
                    For Each FileObject In DirInfo.GetFiles()
                        FileObject.Delete()
                    Next

                    For Each dir As System.IO.DirectoryInfo In DirInfo.GetDirectories()
                        dir.Delete(True)
                    Next

                    If (DeleteFolderAsWell) Then
                        If IO.Directory.Exists(FolderPath) Then
                            System.IO.Directory.Delete(FolderPath)
                        End If
                    End If

                End If
            Else
                UpgradeValid.Text = "Authentication Failed = Please check if the UserName and Password you have specified for Backups and Upgrades is correct."
                Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
                Dim js As String = "UpgradeError();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)
            End If

            If Not newImpersonationcontext Is Nothing Then
                ' Revert credentials
                newImpersonationcontext.Undo()
            End If


        Catch ex As Exception

            UpgradeValid.Text = ex.Message.ToString() & " - Method = DeleteFilesInFolder"
            Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
            Dim js As String = "UpgradeError();"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

        End Try

    End Sub

    Public Sub DeleteFile(ByVal FilePath As String)
        Dim InputStrings As String() = BackupUserName.Text.Split("\")
        Dim SystemDomain As String = InputStrings(0)
        Dim SystemAccount As String = InputStrings(1)
        Dim ImpersonationToken As IntPtr = New IntPtr(0)
        Dim newImpersonationcontext As WindowsImpersonationContext = Nothing
        Dim identity As WindowsIdentity = Nothing

        Try
            ' Impersonate user specified in /admin/settings
            If LogonUser(SystemAccount, SystemDomain, Session("BackupPassword"), LOGON32_LOGON_BATCH, LOGON32_PROVIDER_DEFAULT, ImpersonationToken) Then
                identity = New WindowsIdentity(ImpersonationToken)
                newImpersonationcontext = identity.Impersonate()

                If System.IO.File.Exists(FilePath) Then
                    System.IO.File.Delete(FilePath)
                End If
            Else
                UpgradeValid.Text = "Authentication Failed = Please check if the UserName and Password you have specified for Backups and Upgrades is correct."
                Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
                Dim js As String = "UpgradeError();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)
            End If

            If Not newImpersonationcontext Is Nothing Then
                ' Revert credentials
                newImpersonationcontext.Undo()
            End If


        Catch ex As Exception

            UpgradeValid.Text = ex.Message.ToString() & " - Method = DeleteFile"
            Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
            Dim js As String = "UpgradeError();"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

        End Try

    End Sub

    Public Sub StartWindowsService()

        ' Start Windows Service for Passwordstate
        Dim js As String = ""
        Upgrade.UpdateUpgradeLogFile("Starting of the Passwordstate Windows Service started.")

        Try

            Dim SplitAccountName() As String = BackupUserName.Text.Split("\")
            Dim SystemDomain As String = SplitAccountName(0)
            Dim SystemAccount As String = SplitAccountName(1)
            Dim ImpersonationToken As IntPtr = IntPtr.Zero
            Dim newImpersonationcontext As WindowsImpersonationContext = Nothing
            Dim identity As WindowsIdentity = Nothing

            ' Impersonate user specified in /admin/settings
            If LogonUser(SystemAccount, SystemDomain, Session("BackupPassword"), LOGON32_LOGON_NETWORK, LOGON32_PROVIDER_DEFAULT, ImpersonationToken) Then
                identity = New WindowsIdentity(ImpersonationToken)
                newImpersonationcontext = identity.Impersonate()

                ' Start service
                StartWindowServiceNoException("Passwordstate-Gateway")

                ' Start service
                StartWindowService("Passwordstate Service")
            Else
                UpgradeValid.Text = "There was an issue starting the Passwordstate Windows Service."
                Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)
                js = "UpgradeError();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)
            End If

            If Not newImpersonationcontext Is Nothing Then
                ' Revert credentials
                newImpersonationcontext.Undo()
            End If

            Upgrade.UpdateUpgradeLogFile("Starting of the Passwordstate Windows Service completed.")

        Catch ex As Exception

            If ex.Message.IndexOf("Cannot open Passwordstate Service") <> -1 Then
                UpgradeValid.Text = "There was an error trying to start the Passwordstate Windows Service. It's possible the account you've specified for Backups and Upgrades doesn't have the permissions to start this Windows Service."
            Else
                UpgradeValid.Text = ex.Message.ToString() & " - Method = StartWindowsService"
            End If

            Upgrade.UpdateUpgradeLogFile("The following error occurred during preparing for an upgrade - " & UpgradeValid.Text)

            js = "UpgradeError();"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavascript", js.ToString(), True)

        End Try

    End Sub

    ' Method to start a Windows Service
    Private Sub StartWindowService(nameOfService As String)
        Dim sc As New ServiceController(nameOfService)
        If Not sc Is Nothing Then
            Try
                If sc.Status <> ServiceControllerStatus.Running AndAlso sc.Status <> ServiceControllerStatus.StartPending Then
                    sc.Start()
                End If
            Catch ex As Exception
                Throw
            End Try
        End If
    End Sub

    ' Method to stop a Windows Service
    Private Sub StopWindowService(nameOfService As String)
        Dim sc As New ServiceController(nameOfService)
        If Not sc Is Nothing Then
            Try
                If sc.Status = ServiceControllerStatus.Running AndAlso sc.CanStop Then
                    sc.[Stop]()
                    sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
                End If
            Catch ex As Exception
                Throw
            End Try
        End If
    End Sub

    ' Method to start a Windows Service
    Private Sub StartWindowServiceNoException(nameOfService As String)
        Dim sc As New ServiceController(nameOfService)
        If Not sc Is Nothing Then
            Try
                If sc.Status <> ServiceControllerStatus.Running AndAlso sc.Status <> ServiceControllerStatus.StartPending Then
                    sc.Start()
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ' Method to stop a Windows Service
    Private Sub StopWindowServiceNoException(nameOfService As String)
        Dim sc As New ServiceController(nameOfService)
        If Not sc Is Nothing Then
            Try
                If sc.Status = ServiceControllerStatus.Running AndAlso sc.CanStop Then
                    sc.[Stop]()
                    sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Sub ValidateBackupAccountDetails()

        If BackupUserName.Text = "" Or Session("BackupPassword") = "" Then
            RadAjaxManager1.Alert("It appears you have not configured an account in Passwordstate to perform the backup/upgrade. Please do this on the screen 'Administration -> Passwordstate Administration -> Backups and Upgrades' prior to attempting the upgrade.")
            StartUpgradeButton.Enabled = False
            StartUpgradeButton.OnClientClick = Nothing
            StartUpgradeButton.CssClass = "stLink2_Disabled"

        ElseIf BackupUserName.Text.Contains("\") Then

            ' We only want to validate accounts that have a NetBIOS\Account, not those with the UPN format.
            Dim ADDomainNetBIOS As String = ""
            Dim SplitAccount() As String = BackupUserName.Text.Split("\")
            ADDomainNetBIOS = SplitAccount(0)

            If AuthenticateAccount(ADDomainNetBIOS) = False Then
                RadAjaxManager1.Alert("It appears the UserName or Password for the backup/upgrade account you've specified on the screen 'Administration -> Passwordstate Administration -> Backups and Upgrades' is incorrect. Please confirm the details of this account prior to attempting the upgrade.")
                StartUpgradeButton.Enabled = False
                StartUpgradeButton.OnClientClick = Nothing
                StartUpgradeButton.CssClass = "stLink2_Disabled"
            End If
        End If

    End Sub

    Public Function AuthenticateAccount(ByVal ADDomainNetBIOS As String) As Boolean
        Dim strPath As String = ""
        Dim str_DomainController As String = ""
        Dim AuthType As Integer = 1
        Dim ValidAccount As Boolean = False

        Try
            ' Strip off the domain from the User Account
            Dim SplitAccount() As String = BackupUserName.Text.Split("\")
            Dim NetAccountName As String = SplitAccount(1)
            Dim dt_ADDomains As New DataTable

            ' Get the domain from the NetBIOS name
            dt_ADDomains = Passwordstate.ActiveDirectory.QueryADDomainByNetBIOSName(ADDomainNetBIOS)
            For Each dr As DataRow In dt_ADDomains.Rows
                str_DomainController = dr("FQDN").ToString()
                ' Check if LDAP is enabled for this domain
                If dr("LDAP").ToString() = "False" Then
                    ' Change the Authtype to 2 to indicate ldaps
                    AuthType = 2
                    str_DomainController += ":636"
                End If
            Next
            dt_ADDomains.Dispose()

            ' Authenticate account
            If str_DomainController <> "" Then
                ' We have a domain, so we will attempt to authenticate the account's username and password
                Dim lower_BackupUserName As String = LCase(BackupUserName.Text)

                strPath = "LDAP://" & str_DomainController
                Dim de As DirectoryEntry = New DirectoryEntry(strPath, lower_BackupUserName, Session("BackupPassword"), AuthType)

                Using (de)
                    Dim search As System.DirectoryServices.DirectorySearcher = New System.DirectoryServices.DirectorySearcher(de)
                    search.Filter = "(SAMAccountName=" & NetAccountName & ")"
                    search.PropertiesToLoad.Add("cn")

                    Dim result As SearchResult = search.FindOne()

                    If (result Is Nothing) Then
                        ValidAccount = False
                    Else
                        ValidAccount = True
                    End If

                    result = Nothing
                    search.Dispose()
                    search = Nothing
                End Using

            Else
                ValidAccount = True
            End If

        Catch ex As Exception
            Common.AddDebugInfoDataNoRedirect("General Error", "Failed to validate backup account with the following error: " & ex.Message.ToString(), "Error")

            ValidAccount = False
        End Try

        Return ValidAccount

    End Function

End Class
