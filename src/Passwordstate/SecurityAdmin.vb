Namespace Passwordstate

    Public Class SecurityAdmin

        ''' <summary>
        ''' True when the signed-in user (REMOTE_USER) holds the role in [SecurityAdministratorRoles].
        ''' </summary>
        Public Shared Function QueryIfSecurityAdminRole(ByVal roleName As String) As Boolean
            Dim userName = HttpContext.Current.Request.ServerVariables("REMOTE_USER")
            Return Common.Query("SELECT COUNT(*) FROM [SecurityAdministratorRoles] WHERE [UserName] = @p0 AND [RoleName] = @p1", userName, roleName).Rows(0)(0) > 0
        End Function

    End Class

End Namespace
