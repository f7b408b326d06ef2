Namespace Passwordstate

    Public Class Password

        ''' <summary>Gives the user the permission on the password, replacing any held before.</summary>
        Public Shared Function GrantPasswordAccess(ByVal accountType As String, ByVal userID As String, ByVal passwordListID As Integer, ByVal passwordID As Integer, ByVal title As String, ByVal passwordList As String, ByVal securityGroupName As String, ByVal permissions As String, ByVal expiresAt As String, ByVal mobileAccess As Boolean, ByVal reason As String, ByVal sendEmail As Boolean, ByVal addAudit As Boolean) As Boolean
            ' INSERT OR REPLACE drops any row that clashes on the table's unique key before
            ' inserting, so a new grant replaces the earlier permission and expiry; an empty
            ' expiresAt stores NULL, and any other value must convert with CDate.
            Common.Execute("INSERT OR REPLACE INTO PasswordPermissions (PasswordID, UserID, Permissions, ExpiresAt, MobileAccess) VALUES (?, ?, ?, ?, ?)",
                           passwordID, userID, permissions, If(expiresAt = "", Nothing, CObj(CDate(expiresAt))), mobileAccess)
            ' The result is True whenever the insert runs; a failed insert throws instead of
            ' returning False.
            Return True
        End Function

    End Class

End Namespace
