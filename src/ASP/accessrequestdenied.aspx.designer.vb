Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ASP
Public Class passwords_shared_accessrequestdenied_aspx
    Inherits Global.passwords_shared_accessrequestdenied
    Implements System.Web.SessionState.IRequiresSessionState

    Public Sub New()
        Me.AppRelativeVirtualPath = "~/passwords/shared/accessrequestdenied.aspx"
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        BuildControlTree(Me)
    End Sub

    Private Sub BuildControlTree(container As passwords_shared_accessrequestdenied_aspx)
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf & "<head><title>Access Request Denied</title></head>" & vbCrLf & "<body>" & vbCrLf & "    "))
        Dim messageLiteral As New Literal()
        litMessage = messageLiteral
        messageLiteral.ID = "litMessage"
        parser.AddParsedSubObject(messageLiteral)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <a href=""/passwords/shared/viewpendingaccessrequests.aspx"">Back to Pending Access Requests</a>" & vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

End Class
End Namespace
