#Region "Imports..."

Imports System
Imports System.Data
Imports Passwordstate

#End Region

Partial Class passwords_shared_accessrequestdenied
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Denies the request named by the AccessRequestID query string: it writes the denial audit,
    ''' then deletes the request, or shows a message when the request is no longer pending.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Runs first, so a visitor without a session UserID is sent to sign in before any request
        ' is read, audited or deleted.
        Common.QuerySessionStatus(Page.Request.Url.PathAndQuery)

        Dim dt As DataTable = PasswordList.QueryPendingAccessRequest(Request.QueryString("AccessRequestID"))

        ' No row means the request was deleted or is marked Approved, so reloading this page never
        ' audits a denial twice.
        If dt.Rows.Count = 0 Then
            litMessage.Text = "It appears the Access Request has already been processed."
        Else

            Dim dr As DataRow = dt.Rows(0)
            Dim permissions As String = dr("Permissions").ToString
            ' Any code other than V or M reads as Administrator, so a request for "A" is audited
            ' as 'Administrator'.
            Dim ConvertedPermissions As String = If(permissions = "V", "View", If(permissions = "M", "Modify", "Administrator"))
            Dim auditDetail As String = Session("FirstName") & " " & Session("Surname") & " (" & Session("UserID") & ") denied '" & ConvertedPermissions & "' to the "

            If dr("PasswordID").ToString = "0" Then 'ie. this is a folder and not a password
                Audit.AddAuditing("Access to Password List Denied", auditDetail & "Password List '" & dr("PasswordList").ToString & "' for " & dr("UserName").ToString & " (" & dr("UserID").ToString & ").", CInt(dr("PasswordListID").ToString), 0)
            Else
                Audit.AddAuditing("Access to Password Denied", auditDetail & "Password '" & dr("Title").ToString & "' in Password List '" & dr("PasswordList").ToString & "' for " & dr("UserName").ToString & " (" & dr("UserID").ToString & ").", CInt(dr("PasswordListID").ToString), CInt(dr("PasswordID").ToString))
            End If

            ' Deleting comes after auditing, so an error while building or writing the audit row
            ' leaves the request in place.
            PasswordList.DeleteAccessRequest(CInt(dr("AccessRequestID").ToString))

            litMessage.Text = "The Access Request has been denied."

        End If

        dt.Dispose()

    End Sub

End Class
