' The backup account's check against its AD domain (the LDAP stand-in) when the page opens. tests/run
' runs these on a host of their own: Mono's LDAP client aborts its reader thread when the page
' disposes the connection, and a later thread abort in the same host can then end the process.
Public Class AccountCheckTests

    <Fact>
    Public Sub RightPasswordLeavesStartEnabled()
        Site.BackupSettings(user:="PSDOMAIN\" & Site.Account)
        Dim page = New Site().Open()
        Assert.DoesNotContain("window.alert", page.Html)
        Assert.True(page.StartEnabled)
    End Sub

    <Fact>
    Public Sub WrongPasswordAlertsAndDisablesStart()
        Site.BackupSettings(user:="PSDOMAIN\" & Site.Account, password:="wrong")
        Site.Sql("DELETE FROM DebugInfo")
        Dim page = New Site().Open()
        Assert.Contains("the UserName or Password for the backup/upgrade account you\u0027ve specified", page.Html)
        Assert.False(page.StartEnabled)
        Assert.StartsWith("Failed to validate backup account", Site.Sql("SELECT Detail FROM DebugInfo").Single()(0).ToString())
    End Sub

    <Fact>
    Public Sub DomainNotInTheTableIsNotChecked()
        Site.BackupSettings(user:="OTHER\" & Site.Account, password:="wrong")
        Dim page = New Site().Open()
        Assert.DoesNotContain("window.alert", page.Html)
        Assert.True(page.StartEnabled)
    End Sub

End Class
