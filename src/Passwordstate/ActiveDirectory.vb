Namespace Passwordstate

    Public Class ActiveDirectory

        ' The AD domain's row (FQDN, LDAP) for its NetBIOS name.
        Public Shared Function QueryADDomainByNetBIOSName(ByVal NetBIOSName As String) As DataTable
            Return Common.QueryTable("SELECT * FROM [ADDomains] WHERE NetBIOSName = @NetBIOSName", "@NetBIOSName", NetBIOSName)
        End Function

    End Class

End Namespace
