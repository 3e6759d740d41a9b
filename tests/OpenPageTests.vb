' Opening the page, and Cancel: the backup settings, the role check, the HA notice.
Public Class OpenPageTests

    Public Sub New()
        Site.BackupSettings()
        Site.Sql("UPDATE SystemSettings SET PassiveNode = 0")
    End Sub

    <Fact>
    Public Sub AdministratorGetsTheBackupSettingsAndStart()
        Dim page = New Site().Open()
        Assert.Equal(HttpStatusCode.OK, page.Response.StatusCode)
        Assert.Equal(Site.Backups, page.Field("BackupFilePath"))
        Assert.Equal("2", page.Field("BackupsToKeep"))
        Assert.Equal("LOCAL\" & Site.Account, page.Field("BackupUserName"))
        Assert.Equal("False", page.Field("ExcludeDBBackup"))
        Assert.Equal("True", page.Field("PerformBackupBeforeUpgrade"))
        Assert.Matches("^Passwordstate\d{14}$", page.Field("BackupFileName"))
        Assert.True(page.StartEnabled)
        Assert.DoesNotContain("window.alert", page.Html)
        ' The client script, with UpgradeValid's client ID written into it, and the HA notice hidden.
        Assert.Contains("var message = document.getElementById('UpgradeValid').value;", page.Html)
        Assert.DoesNotContain("HAInstanceDiv", page.Html)
    End Sub

    <Fact>
    Public Sub UserWithoutTheRoleIsRedirected()
        Dim page = New Site("PSDOMAIN\auditor", "auditor").Open()
        Assert.Equal("/error/nonsecurityadmin.aspx", page.Location)
    End Sub

    <Fact>
    Public Sub NoSettingsRowIsRecordNotFound()
        Site.Sql("DELETE FROM BackupSettings")
        Assert.Equal("/error/recordnotfound.aspx", New Site().Open().Location)
    End Sub

    <Fact>
    Public Sub BlankBackupPasswordAlertsAndDisablesStart()
        Site.BackupSettings(password:="")
        Dim page = New Site().Open()
        Assert.Contains("the Backup File Path, UserName or Password is blank in the database", page.Html)
        Assert.False(page.StartEnabled)
        Assert.Contains("stLink2_Disabled", page.Html)
    End Sub

    <Fact>
    Public Sub CancelGoesBackToDefault()
        Assert.Equal("/upgrades/default.aspx", New Site().Open().PostBack("CancelButton").Location)
    End Sub

    <Fact>
    Public Sub SecondaryNodeShowsTheNoticeAndCancelsToDefaultHA()
        Dim page = New Site().Open("?NavFrom=DefaultHA")
        Assert.Contains("HAInstanceDiv", page.Html)
        Assert.Equal("/upgrades/defaultha.aspx", page.PostBack("CancelButton").Location)
    End Sub

End Class
