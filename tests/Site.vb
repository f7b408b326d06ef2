''' <summary>The running site, as a browser signed in through the sign-in stand-in sees it, and its database.</summary>
Public Class Site

    Public Shared ReadOnly BaseUrl As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080")
    Public Const PagePath As String = "/passwords/shared/viewpendingaccessrequests.aspx"

    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})

    ''' <summary>The address of the last response, after redirects.</summary>
    Public Property Address As Uri

    Public Function [Get](path As String) As String
        Return Receive(client.GetAsync(BaseUrl & path).Result)
    End Function

    Public Function SignIn(userID As String) As String
        Return [Get]("/signin.aspx?UserID=" & userID & "&ReturnUrl=" & PagePath)
    End Function

    ''' <summary>Posts the page's form back as __doPostBack(target, argument) does.</summary>
    Public Function PostBack(page As String, target As String, argument As String) As String
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(page, "<input type=""hidden"" name=""([^""]*)""[^>]*value=""([^""]*)""")
            fields(input.Groups(1).Value) = WebUtility.HtmlDecode(input.Groups(2).Value)
        Next
        fields("__EVENTTARGET") = target
        fields("__EVENTARGUMENT") = argument
        Return Receive(client.PostAsync(BaseUrl & PagePath, New FormUrlEncodedContent(fields)).Result)
    End Function

    ''' <summary>Clicks the row menu item named text on the row that shows rowText in the grid.</summary>
    Public Function ClickRowMenu(page As String, grid As String, rowText As String, text As String) As String
        Dim row As Match = Regex.Match(GridOf(page, grid), "<tr id=""[^""]*"">(?:(?!</tr>).)*" & Regex.Escape(rowText), RegexOptions.Singleline)
        Dim link As Match = Regex.Match(WebUtility.HtmlDecode(row.Value), "__doPostBack\('([^']*)','([^']*)'\)""><img [^>]*>" & text & "<")
        Assert.True(link.Success, text & " on the row " & rowText)
        Return PostBack(page, link.Groups(1).Value, link.Groups(2).Value)
    End Function

    Public Shared Function GridOf(page As String, grid As String) As String
        Return Regex.Match(page, "<table id=""" & grid & """.*?</table>", RegexOptions.Singleline).Value
    End Function

    Private Function Receive(response As HttpResponseMessage) As String
        Address = response.RequestMessage.RequestUri
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Runs sql on the site's database and returns the first column of the first row.</summary>
    Public Shared Function Sql(query As String, ParamArray values() As Object) As Object
        Using connection As New SqliteConnection("Data Source=" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../src/App_Data/Security.db"))
            connection.Open()
            Using command As New SqliteCommand(query, connection)
                For Each value As Object In values
                    command.Parameters.Add(New SqliteParameter With {.Value = value})
                Next
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>A new user with a unique ID.</summary>
    Public Shared Function NewUser(firstName As String, culture As String) As String
        Dim userID As String = firstName.ToLower() & Guid.NewGuid().ToString("N").Substring(0, 8)
        Sql("INSERT INTO Users (UserID, FirstName, Surname, CultureInfo) VALUES (?, ?, 'Tester', ?)", userID, firstName, culture)
        Return userID
    End Function

    ''' <summary>A new password list, with one password in it, administered by the users named.</summary>
    Public Shared Function NewList(ParamArray administrators() As String) As Long
        Dim listID As Long = CLng(Sql("INSERT INTO PasswordLists (PasswordList, TreePath) VALUES ('Servers', '\Servers'); SELECT last_insert_rowid()"))
        Sql("INSERT INTO Passwords (PasswordListID, Title, UserName) VALUES (?, 'Root', 'root')", listID)
        For Each administrator As String In administrators
            Sql("INSERT INTO PasswordListPermissions (PasswordListID, UserID, Permissions) VALUES (?, ?, 'A')", listID, administrator)
        Next
        Return listID
    End Function

    Public Shared Function PasswordOf(listID As Long) As Long
        Return CLng(Sql("SELECT PasswordID FROM Passwords WHERE PasswordListID = ?", listID))
    End Function

    ''' <summary>A new pending request by userID, for the list (passwordID 0) or one password of it; its reason is unique.</summary>
    Public Shared Function NewRequest(userID As String, listID As Long, passwordID As Long, permissions As String, approvers As Integer, Optional commencesAt As Object = Nothing) As Long
        Return CLng(Sql("INSERT INTO AccessRequests (UserID, PasswordListID, PasswordID, Permissions, Reason, AccessDate, AccessCommencesAt, NoApprovers) VALUES (?, ?, ?, ?, 'Reason ' || hex(randomblob(6)), '2026-12-15 14:30:00', ?, ?); SELECT last_insert_rowid()",
                        userID, listID, passwordID, permissions, If(commencesAt, DBNull.Value), approvers))
    End Function

    Public Shared Function ReasonOf(accessRequestID As Long) As String
        Return CStr(Sql("SELECT Reason FROM AccessRequests WHERE AccessRequestID = ?", accessRequestID))
    End Function

End Class
