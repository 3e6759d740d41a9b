Namespace Passwordstate

    Public Class Backup

        Public Shared Function QueryBackupSettings() As DataTable
            Return Common.QueryTable("SELECT * FROM [BackupSettings]")
        End Function

    End Class

End Namespace
