' The download of the new build from the maker's site, through the proxy setting.
Public Class DownloadTests

    Private ReadOnly Zip As String = Site.Root & "/upgrades/passwordstate_upgrade.zip"

    Public Sub New()
        Site.BackupSettings()
        Site.Sql("UPDATE SystemSettings SET ProxyServer = 'http://127.0.0.1:3128'")
        File.Delete(Zip)
    End Sub

    <Fact>
    Public Sub DownloadFetchesTheBuild()
        Dim page = New Site().Open().PostBack("DownloadButton")
        Assert.Contains("startExtraction();", page.Html)
        Using archive = IO.Compression.ZipFile.OpenRead(Zip)
            Assert.Contains(archive.Entries, Function(e) e.FullName = "passwordstate/version.txt")
        End Using
        Assert.Contains("Downloading of file passwordstate_upgrade.zip completed.", Site.UpgradeLog())
    End Sub

    <Fact>
    Public Sub ZipAlreadyThereIsNotFetchedAgain()
        File.WriteAllText(Zip, "already here")
        Assert.Contains("startExtraction();", New Site().Open().PostBack("DownloadButton").Html)
        Assert.Equal("already here", File.ReadAllText(Zip))
    End Sub

    <Fact>
    Public Sub ClosedProxyGoesToTheDownloadError()
        Site.Sql("UPDATE SystemSettings SET ProxyServer = 'http://127.0.0.1:9'")
        Try
            Dim page = New Site().Open().PostBack("DownloadButton")
            Assert.Equal("/error/downloaderror.aspx", page.Location)
            Assert.Contains("Connection refused) - Method = DownloadButton_Click", Site.UpgradeLog())
            Assert.False(File.Exists(Zip))
        Finally
            Site.Sql("UPDATE SystemSettings SET ProxyServer = 'http://127.0.0.1:3128'")
        End Try
    End Sub

End Class
