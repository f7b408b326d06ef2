' Stand-in for the sign-in of the larger program: /signin.aspx?UserID=... looks the user up in the
' database, fills the session keys that the pages read and returns to ReturnUrl; an unknown user is refused.
Public Class SignInHandler
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim userID As String = context.Request.QueryString("UserID")
        Dim returnUrl As String = If(context.Request.QueryString("ReturnUrl"), "/passwords/shared/viewpendingaccessrequests.aspx")
        If userID <> "" Then
            Using connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Security").ConnectionString)
                connection.Open()
                Using command As New SqliteCommand("SELECT FirstName, Surname, CultureInfo FROM Users WHERE UserID = ?", connection)
                    command.Parameters.Add(New SqliteParameter With {.Value = userID})
                    Using reader As SqliteDataReader = command.ExecuteReader()
                        If reader.Read() Then
                            context.Session("UserID") = userID
                            context.Session("FirstName") = reader.GetString(0)
                            context.Session("Surname") = reader.GetString(1)
                            context.Session("UserCultureInfo") = reader.GetString(2)
                            context.Session("CultureInfo") = ConfigurationManager.AppSettings("CultureInfo")
                            context.Session("MobileAccessPermissionsDefault") = ConfigurationManager.AppSettings("MobileAccessPermissionsDefault")
                            context.Response.Redirect(returnUrl, False)
                            Return
                        End If
                    End Using
                End Using
            End Using
            context.Response.StatusCode = 403
            context.Response.Write("<p>Unknown UserID.</p>")
        End If
        context.Response.Write("<form method=""get"" action=""/signin.aspx"">UserID <input name=""UserID"" />" &
            "<input type=""hidden"" name=""ReturnUrl"" value=""" & HttpUtility.HtmlAttributeEncode(returnUrl) & """ /> <input type=""submit"" value=""Sign In"" /></form>")
    End Sub

End Class
