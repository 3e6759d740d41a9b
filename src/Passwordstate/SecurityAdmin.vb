Namespace Passwordstate

    Public Class SecurityAdmin

        ' Whether the signed-in user holds this security administrator role.
        Public Shared Function QueryIfSecurityAdminRole(ByVal RoleName As String) As Boolean
            Dim dt_Roles As DataTable = Common.QueryTable("SELECT * FROM [SecurityAdminRoles] WHERE UserID = @UserID AND RoleName = @RoleName", "@UserID", HttpContext.Current.Session("UserID").ToString(), "@RoleName", RoleName)
            Return dt_Roles.Rows.Count > 0
        End Function

    End Class

End Namespace
