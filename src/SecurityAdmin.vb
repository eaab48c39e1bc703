''' <summary>
''' Role checks for the signed-in user, held in Session("UserID").
''' </summary>
Public Class SecurityAdmin

    ''' <summary>
    ''' True only when the SecurityAdmins table gives the signed-in user the role. False when nobody is
    ''' signed in.
    ''' </summary>
    Public Shared Function QueryIfSecurityAdminRole(ByVal RoleName As String) As Boolean

        Dim userID As Object = HttpContext.Current.Session("UserID")
        If userID Is Nothing OrElse userID.ToString() = "" Then
            Return False
        End If

        Return CInt(Database.QueryValue("SELECT COUNT(*) FROM SecurityAdmins WHERE UserID = @UserID AND Role = @Role", "@UserID", userID.ToString(), "@Role", RoleName)) > 0

    End Function

End Class
