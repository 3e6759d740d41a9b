' Start Upgrade in headless Chromium: the page's client script runs the chain of steps.
Public Class BrowserTests

    Public Sub New()
        Site.Sql("UPDATE SystemSettings SET PassiveNode = 0, ProxyServer = 'http://127.0.0.1:3128'")
        Site.Sql("DELETE FROM BackupStatus")
        Site.Service("Passwordstate Service") = "Running"
        Site.Service("Passwordstate-Gateway") = "Running"
        File.Delete(Site.Root & "/version.txt")
        File.Delete(Site.Root & "/upgrades/passwordstate_upgrade.zip")
        File.Delete(Site.Root & "/upgrades/UpgradeLog.txt")
        For Each backup In Directory.GetFiles(Site.Backups)
            File.Delete(backup)
        Next
    End Sub

    ' Signs in, opens the page, clicks Start Upgrade and waits until the chain ends.
    Private Shared Function StartUpgrade(ending As String) As String
        Dim options As New ChromeOptions() With {.BinaryLocation = "/usr/bin/chromium"}
        options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-quic", "--no-first-run", "--disable-background-networking", "--disable-component-update", "--disable-sync", "--user-data-dir=" & Directory.CreateTempSubdirectory().FullName)
        Using browser As New ChromeDriver(ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver"), options, TimeSpan.FromMinutes(5))
            browser.Navigate().GoToUrl(Site.PageUrl.Replace("http://", "http://PSDOMAIN%5Cadmin:admin@"))
            browser.FindElement(By.Id("StartUpgradeButton")).Click()
            Dim progress As String = ""
            For i As Integer = 1 To 300
                Threading.Thread.Sleep(1000)
                progress = browser.FindElement(By.Id("UpgradeProgress")).GetAttribute("value")
                If progress.Contains(ending) Then Exit For
            Next
            Assert.Contains(ending, browser.FindElement(By.Id("StatusLabel")).Text)
            Assert.False(browser.FindElement(By.Id("loadingImage1")).Displayed)
            Return progress
        End Using
    End Function

    <Fact>
    Public Sub StartUpgradeRunsTheWholeUpgrade()
        Site.BackupSettings()
        Dim progress As String = StartUpgrade("The upgrade is complete.")
        Assert.Contains("Backing up the database...", progress)
        Assert.Contains("Stopping of the Passwordstate Windows Service completed.", Site.UpgradeLog())
        Assert.Equal("Running", Site.Service("Passwordstate Service"))
        Assert.Equal("Running", Site.Service("Passwordstate-Gateway"))
        Assert.Equal({".bak", ".zip"}, Directory.GetFiles(Site.Backups).Select(Function(f) Path.GetExtension(f)).OrderBy(Function(f) f))
        Assert.Equal(1L, Site.Sql("SELECT BackupStatus FROM BackupStatus").Single()(0))
        Assert.True(File.Exists(Site.Root & "/version.txt"))
        Assert.False(File.Exists(Site.Root & "/upgrades/passwordstate_upgrade.zip"))
    End Sub

    <Fact>
    Public Sub FailingStepStopsTheChain()
        ' The account's domain is not in the AD domains table, so the page opens with Start enabled,
        ' and the wrong password fails the first step.
        Site.BackupSettings(password:="wrong")
        Dim progress As String = StartUpgrade("There was an issue stopping one of the Passwordstate Windows Services.")
        Assert.DoesNotContain("Backing up the web files...", progress)
        Assert.Equal("Running", Site.Service("Passwordstate Service"))
        Assert.Empty(Directory.GetFiles(Site.Backups))
    End Sub

End Class
