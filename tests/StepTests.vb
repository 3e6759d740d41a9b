' The upgrade's steps, each through its step button's postback, as the backup account.
Public Class StepTests

    Private ReadOnly Zip As String = Site.Root & "/upgrades/passwordstate_upgrade.zip"
    Private ReadOnly NewBuild As String = Site.Root & "/upgrades/passwordstate"

    Public Sub New()
        Site.BackupSettings()
        Site.Sql("UPDATE SystemSettings SET PassiveNode = 0")
        Site.Sql("DELETE FROM BackupStatus")
        Site.Service("Passwordstate Service") = "Running"
        Site.Service("Passwordstate-Gateway") = "Running"
        If Directory.Exists(Site.Backups) Then Directory.Delete(Site.Backups, True)
        Directory.CreateDirectory(Site.Backups)
        Site.Run("chmod", "777 " & Site.Backups)
        File.Delete(Zip)
        If Directory.Exists(NewBuild) Then Directory.Delete(NewBuild, True)
    End Sub

    Private Shared Function Status() As List(Of Object())
        Return Site.Sql("SELECT BackupStatus, BackupDetail, DBBackupName FROM BackupStatus")
    End Function

    <Fact>
    Public Sub StopStopsBothServicesThenBacksUp()
        Dim page = New Site().Open().PostBack("StopWindowsServiceButton")
        Assert.Equal("Stopped", Site.Service("Passwordstate Service"))
        Assert.Equal("Stopped", Site.Service("Passwordstate-Gateway"))
        Assert.Contains("startBackup();", page.Html)
        Assert.Contains("Stopping of the Passwordstate Windows Service completed.", Site.UpgradeLog())
    End Sub

    <Fact>
    Public Sub StopOnTheSecondaryNodeGoesToTheDownload()
        Assert.Contains("startDownload();", New Site().Open("?NavFrom=DefaultHA").PostBack("StopWindowsServiceButton").Html)
    End Sub

    <Fact>
    Public Sub StopOrStartWithoutTheServiceGivesThePagesMessage()
        File.Delete(Site.State & "/services/Passwordstate Service")
        Try
            Dim page = New Site().Open().PostBack("StopWindowsServiceButton")
            Assert.StartsWith("There was an error trying to stop the Passwordstate Windows Service.", page.Field("UpgradeValid"))
            Assert.Contains("UpgradeError();", page.Html)
            Assert.DoesNotContain("startBackup();", page.Html)
            Directory.CreateDirectory(NewBuild)
            page = New Site().Open().PostBack("CopyNewBuildButton")
            Assert.StartsWith("There was an error trying to start the Passwordstate Windows Service.", page.Field("UpgradeValid"))
            Assert.Contains("UpgradeError();", page.Html)
            Assert.DoesNotContain("UpgradeComplete();", page.Html)
        Finally
            Site.Service("Passwordstate Service") = "Running"
        End Try
    End Sub

    <Fact>
    Public Sub StartingAgainAfterAFailedStopRunsOnPastTheExtraction()
        ' The secondary node makes no backup, so no web backup step sets UpgradeValid back to OK.
        File.Delete(Site.State & "/services/Passwordstate Service")
        Dim page = New Site().Open("?NavFrom=DefaultHA").PostBack("StopWindowsServiceButton")
        Assert.Contains("UpgradeError();", page.Html)
        Site.Service("Passwordstate Service") = "Running"
        Assert.Contains("startDownload();", page.PostBack("StopWindowsServiceButton").Html)
        Dim source As String = Directory.CreateTempSubdirectory().FullName
        Directory.CreateDirectory(source & "/passwordstate")
        IO.Compression.ZipFile.CreateFromDirectory(source, Zip)
        Assert.Contains("CopyNewBuild();", page.PostBack("ExtractBuildButton").Html)
    End Sub

    <Fact>
    Public Sub WebBackupZipsTheSiteAsTheBackupAccount()
        Dim page = New Site().Open().PostBack("BackupWebButton")
        Dim backup As String = Site.Backups & "/" & page.Field("BackupFileName") & ".zip"
        Assert.Contains("startDBBackup();", page.Html)
        Assert.Equal(Site.Account, Site.Run("stat", "-c %U " & backup).Trim())
        Using archive = IO.Compression.ZipFile.OpenRead(backup)
            Assert.Contains(archive.Entries, Function(e) e.FullName = "site/web.config")
        End Using
    End Sub

    <Fact>
    Public Sub WebBackupWithoutTheDatabaseGoesToRemoveOldFiles()
        Site.BackupSettings(excludeDB:=True)
        Assert.Contains("RemoveOldFilesButton();", New Site().Open().PostBack("BackupWebButton").Html)
    End Sub

    <Fact>
    Public Sub WebBackupFailuresAreRecorded()
        ' A wrong password for the backup account
        Site.BackupSettings(password:="wrong")
        Dim page = New Site().Open().PostBack("BackupWebButton")
        Assert.StartsWith("File copy failed", page.Field("UpgradeValid"))
        Assert.Contains("UpgradeError();", page.Html)
        ' A folder the backup account cannot write
        Dim locked As String = Site.State & "/locked"
        Directory.CreateDirectory(locked)
        Site.Run("chmod", "755 " & locked)
        Site.BackupSettings(path:=locked)
        page = New Site().Open().PostBack("BackupWebButton")
        Assert.Contains("UpgradeError();", page.Html)
        Dim rows = Status()
        Assert.Equal(2, rows.Count)
        Assert.All(rows, Sub(r) Assert.Equal(0L, r(0)))
        Assert.Contains("Error = File copy failed", rows(0)(1).ToString())
        Assert.Contains("denied", rows(1)(1).ToString())
        ' The impersonation ends with the request: the next step logs on again.
        Site.BackupSettings()
        Assert.Contains("startDBBackup();", New Site().Open().PostBack("BackupWebButton").Html)
    End Sub

    <Fact>
    Public Sub DatabaseBackupWritesTheBak()
        Dim page = New Site().Open().PostBack("BackupDBButton")
        Assert.Contains("RemoveOldFilesButton();", page.Html)
        Dim bak As String = Site.Backups & "/" & page.Field("BackupFileName") & ".bak"
        Assert.StartsWith("SQLite format 3", File.ReadAllText(bak))
    End Sub

    <Fact>
    Public Sub DatabaseBackupToAMissingFolderIsRecorded()
        Site.BackupSettings(path:=Site.State & "/missing")
        Dim page = New Site().Open().PostBack("BackupDBButton")
        Assert.StartsWith("Cannot open backup device", page.Field("UpgradeValid"))
        Assert.Contains("UpgradeError();", page.Html)
        Assert.Equal(0L, Status().Single()(0))
    End Sub

    <Fact>
    Public Sub RemoveOldFilesRecordsTheBackupAndKeepsTheNewest()
        For Each backupYear As String In {"2020", "2021", "2022"}
            Dim name As String = "Passwordstate" & backupYear & "0101000000"
            Site.Sql("INSERT INTO BackupStatus (BackupDate, DBBackupName, WebBackupName, BackupDetail, BackupStatus) VALUES (@date, @db, @web, 'old', 1)", "@date", backupYear & "-01-01 00:00:00.000", "@db", name & ".bak", "@web", name & ".zip")
            File.WriteAllText(Site.Backups & "/" & name & ".zip", "")
            File.WriteAllText(Site.Backups & "/" & name & ".bak", "")
        Next
        File.WriteAllText(Site.Backups & "/other.txt", "")
        Dim page = New Site().Open()
        File.WriteAllText(Site.Backups & "/" & page.Field("BackupFileName") & ".zip", "")
        page.PostBack("RemoveOldFilesButton")
        Assert.Contains("startDownload();", page.Html)
        Assert.Contains("Successful manual backup performed by Site Administrator (PSDOMAIN\admin)", Status().Last()(1).ToString())
        Dim left = Directory.GetFiles(Site.Backups).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal)
        Assert.Equal({"Passwordstate20220101000000.bak", "Passwordstate20220101000000.zip", page.Field("BackupFileName") & ".zip", "other.txt"}, left)
    End Sub

    <Fact>
    Public Sub ExtractUnpacksTheBuild()
        Dim source As String = Directory.CreateTempSubdirectory().FullName
        Directory.CreateDirectory(source & "/passwordstate")
        File.WriteAllText(source & "/passwordstate/new.txt", "new")
        IO.Compression.ZipFile.CreateFromDirectory(source, Zip)
        Dim page = New Site().Open().PostBack("ExtractBuildButton")
        Assert.Equal("new", File.ReadAllText(NewBuild & "/new.txt"))
        Assert.Contains("CopyNewBuild();", page.Html)
    End Sub

    <Fact>
    Public Sub ExtractOfACorruptZipSaysSo()
        ' A download cut short
        Dim source As String = Directory.CreateTempSubdirectory().FullName
        File.WriteAllText(source & "/new.txt", New String("x"c, 1000))
        IO.Compression.ZipFile.CreateFromDirectory(source, Zip & ".whole")
        File.WriteAllBytes(Zip, File.ReadAllBytes(Zip & ".whole").Take(100).ToArray())
        File.Delete(Zip & ".whole")
        Dim page = New Site().Open().PostBack("ExtractBuildButton")
        Assert.StartsWith("It appears the file /upgrades/passwordstate_upgrade.zip is corrupt.", page.Field("UpgradeValid"))
        Assert.Contains("UpgradeError();", page.Html)
    End Sub

    <Fact>
    Public Sub CopyPutsTheBuildInPlaceAndStartsTheServices()
        Directory.CreateDirectory(NewBuild & "/help")
        File.WriteAllText(NewBuild & "/help/copied.html", "copied")
        File.WriteAllText(NewBuild & "/default.aspx", "new page")
        Site.Run("chmod", "-R 777 " & NewBuild)
        File.WriteAllText(Site.Root & "/default.aspx", "old page")
        Site.Run("chmod", "666 " & Site.Root & "/default.aspx")
        File.WriteAllText(Zip, "zip")
        Site.Service("Passwordstate Service") = "Stopped"
        Site.Service("Passwordstate-Gateway") = "Stopped"
        Dim page = New Site().Open().PostBack("CopyNewBuildButton")
        Assert.Contains("UpgradeComplete();", page.Html)
        Assert.Equal("copied", File.ReadAllText(Site.Root & "/help/copied.html"))
        Assert.Equal("new page", File.ReadAllText(Site.Root & "/default.aspx"))
        Assert.Equal("Running", Site.Service("Passwordstate Service"))
        Assert.Equal("Running", Site.Service("Passwordstate-Gateway"))
        Assert.False(File.Exists(Zip))
        Assert.Empty(Directory.GetFileSystemEntries(NewBuild))
        Assert.Contains("Preparing for upgrade has completed successfully.", Site.UpgradeLog())
    End Sub

End Class
