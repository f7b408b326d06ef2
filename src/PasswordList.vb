Namespace Passwordstate

    Public Class PasswordList

        ' Pending requests with every column the grids bind; UserName is the requester's name,
        ' PasswordUserName the user name of the password asked for.
        Private Const AccessRequestsQuery As String =
            "SELECT ar.AccessRequestID, ar.UserID, u.FirstName || ' ' || u.Surname AS UserName, ar.PasswordListID, ar.PasswordID, " &
            "pl.PasswordList, pl.TreePath, pl.ImageFileName, p.Title, p.UserName AS PasswordUserName, COALESCE(p.Description, pl.Description) AS Description, " &
            "ar.Permissions, ar.Reason, ar.AccessDate, ar.AccessCommencesAt, ar.AccessExpiresAt, ar.NoApprovers, ar.ApprovalCount " &
            "FROM AccessRequests ar JOIN Users u ON u.UserID = ar.UserID JOIN PasswordLists pl ON pl.PasswordListID = ar.PasswordListID " &
            "LEFT JOIN Passwords p ON p.PasswordID = ar.PasswordID WHERE ar.Approved = 0 "

        ''' <summary>Requests awaiting the user's approval, on the lists the user administers; sets Session("AccessRequestCount").</summary>
        Public Shared Function QueryPendingAccessRequests(ByVal userID As String) As DataTable
            Dim dt As DataTable = Common.QueryTable(AccessRequestsQuery &
                "AND EXISTS (SELECT 1 FROM PasswordListPermissions lp WHERE lp.PasswordListID = ar.PasswordListID AND lp.UserID = ? AND lp.Permissions = 'A') " &
                "AND NOT EXISTS (SELECT 1 FROM AccessRequestApprovals a WHERE a.AccessRequestID = ar.AccessRequestID AND a.UserID = ?) ORDER BY ar.AccessDate", userID, userID)
            HttpContext.Current.Session("AccessRequestCount") = dt.Rows.Count
            Return dt
        End Function

        ''' <summary>The user's own requests not yet approved.</summary>
        Public Shared Function QueryMyPendingAccessRequests(ByVal userID As String) As DataTable
            Return Common.QueryTable(AccessRequestsQuery & "AND ar.UserID = ? ORDER BY ar.AccessDate", userID)
        End Function

        ''' <summary>The request if it is still pending, else no row.</summary>
        Public Shared Function QueryPendingAccessRequest(ByVal accessRequestID As Integer) As DataTable
            Return Common.QueryTable(AccessRequestsQuery & "AND ar.AccessRequestID = ?", accessRequestID)
        End Function

        ''' <summary>Counts one more approval of the request and records who gave it.</summary>
        Public Shared Sub UpdateRequestAccessApprovalCount(ByVal accessRequestID As Integer, ByVal userID As String)
            Common.Execute("UPDATE AccessRequests SET ApprovalCount = ApprovalCount + 1 WHERE AccessRequestID = ?", accessRequestID)
            Common.Execute("INSERT OR IGNORE INTO AccessRequestApprovals (AccessRequestID, UserID, ApprovedAt) VALUES (?, ?, ?)", accessRequestID, userID, DateTime.Now)
        End Sub

        ''' <summary>Marks the request approved, for access that commences later.</summary>
        Public Shared Sub UpdateRequestAccessApprovedField(ByVal accessRequestID As Integer)
            Common.Execute("UPDATE AccessRequests SET Approved = 1 WHERE AccessRequestID = ?", accessRequestID)
        End Sub

        Public Shared Sub DeleteAccessRequest(ByVal accessRequestID As Integer)
            Common.Execute("DELETE FROM AccessRequestApprovals WHERE AccessRequestID = ?", accessRequestID)
            Common.Execute("DELETE FROM AccessRequests WHERE AccessRequestID = ?", accessRequestID)
        End Sub

        ''' <summary>Makes sure the user holds a permission on the list, the requested one if none was held; True once the user holds one.</summary>
        Public Shared Function GrantListAccess(ByVal accountType As String, ByVal userID As String, ByVal passwordListID As Integer, ByVal passwordList As String, ByVal securityGroupName As String, ByVal permissions As String, ByVal expiresAt As String, ByVal reason As String, ByVal mobileAccess As Boolean) As Boolean
            Common.Execute("INSERT OR IGNORE INTO PasswordListPermissions (PasswordListID, UserID, Permissions, ExpiresAt, MobileAccess) VALUES (?, ?, ?, ?, ?)",
                           passwordListID, userID, permissions, If(expiresAt = "", Nothing, CObj(CDate(expiresAt))), mobileAccess)
            Return True
        End Function

        ''' <summary>Sets the user's permission on the list to the requested one.</summary>
        Public Shared Sub ModifyListPermissionsAccessRequest(ByVal userID As String, ByVal passwordListID As Integer, ByVal passwordList As String, ByVal permissions As String, ByVal mobileAccess As Boolean)
            Common.Execute("UPDATE PasswordListPermissions SET Permissions = ?, MobileAccess = ? WHERE PasswordListID = ? AND UserID = ?", permissions, mobileAccess, passwordListID, userID)
        End Sub

    End Class

End Namespace
