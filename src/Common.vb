Namespace Passwordstate

    ''' <summary>
    ''' Holds the sign-in check and the database helpers; each query or command opens its own
    ''' connection from the Security connection string and closes it when done.
    ''' </summary>
    Public Class Common

        ''' <summary>Sends a request with no signed-in user to the sign-in page, to come back to path.</summary>
        Public Shared Sub QuerySessionStatus(ByVal path As String)
            If HttpContext.Current.Session("UserID") Is Nothing Then
                ' Redirect with one argument ends the response, so the caller's code after
                ' QuerySessionStatus does not run for a signed-out user.
                HttpContext.Current.Response.Redirect("/signin.aspx?ReturnUrl=" & HttpUtility.UrlEncode(path))
            End If
        End Sub

        ''' <summary>The style of the BaseColor class that the menus use, in the site's base colour.</summary>
        Public Shared Function ReturnCSSStyling() As String
            ' The BaseColor app setting is put into the CSS as it stands, so it must be a valid
            ' CSS colour value.
            Return "<style type=""text/css"">.BaseColor { background-color: " & ConfigurationManager.AppSettings("BaseColor") & "; color: #FFFFFF; }</style>"
        End Function

        Friend Shared Function QueryTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using connection As SqliteConnection = OpenConnection(), command As SqliteCommand = CreateCommand(connection, sql, values)
                Dim dt As New DataTable
                Using adapter As New SqliteDataAdapter(command)
                    ' Fill reads every row before the connection closes, so the returned DataTable
                    ' can still be used after the Using blocks end.
                    adapter.Fill(dt)
                End Using
                Return dt
            End Using
        End Function

        Friend Shared Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
            Using connection As SqliteConnection = OpenConnection(), command As SqliteCommand = CreateCommand(connection, sql, values)
                command.ExecuteNonQuery()
            End Using
        End Sub

        Private Shared Function OpenConnection() As SqliteConnection
            Dim connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Security").ConnectionString)
            connection.Open()
            Return connection
        End Function

        ' Binds values in order to the ? placeholders of sql.
        Private Shared Function CreateCommand(ByVal connection As SqliteConnection, ByVal sql As String, ByVal values() As Object) As SqliteCommand
            Dim command As New SqliteCommand(sql, connection)
            For Each value As Object In values
                ' Nothing becomes DBNull.Value and is stored as NULL; for example, GrantListAccess
                ' passes Nothing for an empty expiresAt.
                command.Parameters.Add(New SqliteParameter With {.Value = If(value, DBNull.Value)})
            Next
            Return command
        End Function

    End Class

End Namespace
