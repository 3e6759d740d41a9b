Namespace Passwordstate

    Public Class Upgrade

        ' Appends a time-stamped line to the upgrade log in ~/upgrades.
        Public Shared Sub UpdateUpgradeLogFile(ByVal LogText As String)
            Dim LogFile As String = HttpContext.Current.Server.MapPath("~/upgrades/UpgradeLog.txt")
            System.IO.File.AppendAllText(LogFile, Common.GetCurrentDateTime().ToString("yyyy-MM-dd HH:mm:ss") & " - " & LogText & Environment.NewLine)
        End Sub

    End Class

End Namespace
