''' <summary>
''' Records what users do in the Auditing table.
''' </summary>
Public Class Audit

    ''' <summary>
    ''' Adds one row for the signed-in user, at the current date and time.
    ''' </summary>
    Public Shared Sub AddAuditing(ByVal Activity As String, ByVal Description As String, ByVal PasswordListID As Integer, ByVal PasswordID As Integer)

        Database.Execute("INSERT INTO Auditing (UserID, AuditDateTime, Activity, Description, PasswordListID, PasswordID) VALUES (@UserID, @AuditDateTime, @Activity, @Description, @PasswordListID, @PasswordID)",
            "@UserID", HttpContext.Current.Session("UserID") & "", "@AuditDateTime", Common.GetCurrentDateTime(), "@Activity", Activity,
            "@Description", Description, "@PasswordListID", PasswordListID, "@PasswordID", PasswordID)

    End Sub

End Class
