Namespace Passwordstate

    Public Class Audit

        ''' <summary>Records an activity with the time and the signed-in user.</summary>
        Public Shared Sub AddAuditing(ByVal activity As String, ByVal description As String, ByVal passwordListID As Integer, ByVal passwordID As Integer)
            ' The user comes from the current session, not a parameter; without a signed-in user,
            ' CreateCommand stores NULL for UserID.
            Common.Execute("INSERT INTO Auditing (AuditDate, UserID, Activity, Description, PasswordListID, PasswordID) VALUES (?, ?, ?, ?, ?, ?)",
                           DateTime.Now, HttpContext.Current.Session("UserID"), activity, description, passwordListID, passwordID)
        End Sub

    End Class

End Namespace
