''' <summary>
''' End-to-end tests that create users, password lists and access requests through Site, sign a
''' browser in, click a menu item on a grid row or post back, and then check both the returned page
''' and the rows in AccessRequests, PasswordListPermissions, PasswordPermissions and Auditing.
''' ApproveRequestTests covers a first approval that only counts, a last approval that grants list
''' or password access, access that commences later, and a request deleted while its row was shown.
''' DenyRequestTests follows the redirect to the denial page, and MyRequestAndRefreshTests covers
''' deleting one's own request and refreshing the pending count.
''' </summary>
Public Class ApproveRequestTests

    ''' <summary>
    ''' The detail is wrapped in % for LIKE, so it only has to appear somewhere in Description;
    ''' returning a count lets a test demand exactly one matching audit row.
    ''' </summary>
    Private Shared Function AuditCount(activity As String, listID As Long, detail As String) As Long
        Return CLng(Site.Sql("SELECT COUNT(*) FROM Auditing WHERE Activity = ? AND PasswordListID = ? AND Description LIKE ?", activity, listID, "%" & detail & "%"))
    End Function

    <Fact>
    Public Sub FirstOfTwoApprovalsCountsAndAuditsAndTheLastGrantsTheListAndRemovesTheRequest()
        Dim first As String = Site.NewUser("Alice", "en-GB")
        Dim last As String = Site.NewUser("Dave", "en-GB")
        Dim requester As String = Site.NewUser("Bob", "")
        ' Each approver sees the request in RadGrid1 only if QueryPendingAccessRequests finds an
        ' 'A' permission for that user on the list.
        Dim listID As Long = Site.NewList(first, last)
        ' A password ID of 0 makes this a list request, the case the denial page detects with
        ' PasswordID = "0".
        Dim request As Long = Site.NewRequest(requester, listID, 0, "V", 2)
        Dim reason As String = Site.ReasonOf(request)
        Dim browser As New Site()

        ' The row is picked by its Reason text, which is why the reason is read before signing in.
        Dim page As String = browser.ClickRowMenu(browser.SignIn(first), "RadGrid1", reason, "Approve Request")

        Assert.Contains("displayPopupMessage('Access Request Successfully Approved');", page)
        ' The request still exists with one approval, but it leaves this approver's grid because
        ' the pending query skips requests that already have an AccessRequestApprovals row for the
        ' user.
        Assert.DoesNotContain(reason, Site.GridOf(page, "RadGrid1"))
        Assert.Equal(1L, Site.Sql("SELECT ApprovalCount FROM AccessRequests WHERE AccessRequestID = ?", request))
        Assert.Equal(1L, AuditCount("Access to Password List Approved", listID, "(" & first & ") approved 'View' to the Password List 'Servers' for Bob Tester (" & requester & ")."))
        ' After the first of two approvals, the requester holds no list permission yet.
        Assert.Null(Site.Sql("SELECT Permissions FROM PasswordListPermissions WHERE UserID = ?", requester))

        ' A separate browser signs the second approver in, so the approval and audit are recorded
        ' under that user's session UserID.
        browser = New Site()
        browser.ClickRowMenu(browser.SignIn(last), "RadGrid1", reason, "Approve Request")

        Assert.Equal("V", Site.Sql("SELECT Permissions FROM PasswordListPermissions WHERE PasswordListID = ? AND UserID = ?", listID, requester))
        Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM AccessRequests WHERE AccessRequestID = ?", request))
        ' Matching "(id) approved" with the second approver's ID tells that approver's audit row
        ' apart from the first one.
        Assert.Equal(1L, AuditCount("Access to Password List Approved", listID, "(" & last & ") approved"))
    End Sub

    <Fact>
    Public Sub LastApprovalOfAPasswordRequestGrantsThePassword()
        Dim approver As String = Site.NewUser("Alice", "en-GB")
        Dim requester As String = Site.NewUser("Bob", "")
        Dim listID As Long = Site.NewList(approver)
        Dim request As Long = Site.NewRequest(requester, listID, Site.PasswordOf(listID), "M", 1)
        ' An expiry on the request lets the test check that it reaches ExpiresAt of the granted
        ' password permission.
        Site.Sql("UPDATE AccessRequests SET AccessExpiresAt = '2027-02-01 17:00:00' WHERE AccessRequestID = ?", request)
        Dim browser As New Site()

        browser.ClickRowMenu(browser.SignIn(approver), "RadGrid1", Site.ReasonOf(request), "Approve Request")

        Assert.Equal("M", Site.Sql("SELECT Permissions FROM PasswordPermissions WHERE PasswordID = ? AND UserID = ?", Site.PasswordOf(listID), requester))
        Assert.Equal(New DateTime(2027, 2, 1, 17, 0, 0), Site.Sql("SELECT ExpiresAt FROM PasswordPermissions WHERE PasswordID = ? AND UserID = ?", Site.PasswordOf(listID), requester))
        ' A password request grants only the password, so no list permission appears for the
        ' requester.
        Assert.Null(Site.Sql("SELECT Permissions FROM PasswordListPermissions WHERE UserID = ?", requester))
        Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM AccessRequests WHERE AccessRequestID = ?", request))
        Assert.Equal(1L, AuditCount("Access to Password Approved", listID, "approved 'Modify' to the Password 'Root' in Password List 'Servers'"))
    End Sub

    <Fact>
    Public Sub LastApprovalOfAccessCommencingLaterMarksTheRequestApproved()
        Dim approver As String = Site.NewUser("Alice", "en-GB")
        Dim requester As String = Site.NewUser("Bob", "")
        Dim request As Long = Site.NewRequest(requester, Site.NewList(approver), 0, "V", 1, "2027-01-04 09:00:00")
        Dim browser As New Site()

        browser.ClickRowMenu(browser.SignIn(approver), "RadGrid1", Site.ReasonOf(request), "Approve Request")

        ' Access that commences later is not granted yet: the request stays, marked Approved = 1,
        ' which also keeps it out of the Approved = 0 pending queries.
        Assert.Equal(1L, Site.Sql("SELECT Approved FROM AccessRequests WHERE AccessRequestID = ?", request))
        Assert.Null(Site.Sql("SELECT Permissions FROM PasswordListPermissions WHERE UserID = ?", requester))
    End Sub

    <Fact>
    Public Sub ApprovingARequestAlreadyProcessedSaysSo()
        Dim approver As String = Site.NewUser("Alice", "en-GB")
        Dim request As Long = Site.NewRequest(Site.NewUser("Bob", ""), Site.NewList(approver), 0, "V", 1)
        Dim reason As String = Site.ReasonOf(request)
        Dim browser As New Site()
        Dim page As String = browser.SignIn(approver)
        ' The row is deleted after the grid has rendered, so the click targets a request that is
        ' gone and reaches the already-processed message.
        Site.Sql("DELETE FROM AccessRequests WHERE AccessRequestID = ?", request)

        page = browser.ClickRowMenu(page, "RadGrid1", reason, "Approve Request")

        Assert.Contains("displayPopupMessage('It appears the Access Request has already been processed');", page)
    End Sub

End Class

Public Class DenyRequestTests

    <Fact>
    Public Sub DenyGoesToTheDenialPageWhichRemovesAndAuditsTheRequest()
        Dim approver As String = Site.NewUser("Alice", "en-GB")
        Dim requester As String = Site.NewUser("Bob", "")
        Dim listID As Long = Site.NewList(approver)
        ' Requesting "A" checks the fallback that audits any code other than V or M as
        ' 'Administrator'.
        Dim request As Long = Site.NewRequest(requester, listID, 0, "A", 1)
        Dim browser As New Site()

        Dim page As String = browser.ClickRowMenu(browser.SignIn(approver), "RadGrid1", Site.ReasonOf(request), "Deny Request")

        ' Deny only redirects, with the request ID in the query string; the denial page does the
        ' audit and the delete.
        Assert.Equal("/passwords/shared/accessrequestdenied.aspx?AccessRequestID=" & request, browser.Address.PathAndQuery)
        Assert.Contains("The Access Request has been denied.", page)
        Assert.Contains("href=""" & Site.PagePath & """", page)
        Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM AccessRequests WHERE AccessRequestID = ?", request))
        Assert.Equal(1L, Site.Sql("SELECT COUNT(*) FROM Auditing WHERE Activity = 'Access to Password List Denied' AND PasswordListID = ? AND Description LIKE ?", listID,
                                  "%(" & approver & ") denied 'Administrator' to the Password List 'Servers' for Bob Tester (" & requester & ")."))
        Assert.Null(Site.Sql("SELECT Permissions FROM PasswordListPermissions WHERE UserID = ?", requester))

        ' Loading the same address again finds no pending row, so it shows the already-processed
        ' message and writes no second audit.
        Assert.Contains("It appears the Access Request has already been processed", browser.Get(browser.Address.PathAndQuery))
    End Sub

End Class

Public Class MyRequestAndRefreshTests

    <Fact>
    Public Sub DeleteRemovesOnlyThatRequestOfMine()
        Dim requester As String = Site.NewUser("Bob", "")
        Dim listID As Long = Site.NewList()
        Dim deleted As Long = Site.NewRequest(requester, listID, 0, "V", 1)
        ' Both requests belong to the same requester, so the next checks show that Delete removes
        ' only the clicked one.
        Dim kept As Long = Site.NewRequest(requester, listID, Site.PasswordOf(listID), "V", 1)
        Dim browser As New Site()

        Dim page As String = browser.ClickRowMenu(browser.SignIn(requester), "RadGrid2", Site.ReasonOf(deleted), "Delete")

        Assert.Contains("displayPopupMessage('Access Request Successfully Deleted');", page)
        Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM AccessRequests WHERE AccessRequestID = ?", deleted))
        Assert.Contains(Site.ReasonOf(kept), Site.GridOf(page, "RadGrid2"))
        Assert.Equal(1L, Site.Sql("SELECT COUNT(*) FROM AccessRequests WHERE UserID = ?", requester))
    End Sub

    <Fact>
    Public Sub RefreshEmitsTheCurrentCountOfRequestsAwaitingMyApproval()
        Dim approver As String = Site.NewUser("Alice", "en-GB")
        Dim listID As Long = Site.NewList(approver)
        Site.NewRequest(Site.NewUser("Bob", ""), listID, 0, "V", 1)
        Dim browser As New Site()
        Dim page As String = browser.SignIn(approver)
        ' This request is added after the page rendered, so only the refresh postback can show it.
        Dim added As Long = Site.NewRequest(Site.NewUser("Erin", ""), listID, 0, "M", 1)

        ' Posting back with RadAjaxManager1 as the event target raises its AjaxRequest with an
        ' empty argument.
        page = browser.PostBack(page, "RadAjaxManager1", "")

        ' The expected 2 counts Bob's and Erin's requests, the row count that
        ' QueryPendingAccessRequests also stores in Session("AccessRequestCount").
        Assert.Contains("top.updatePendingAccessRequestsCount('2');", page)
        Assert.Contains(Site.ReasonOf(added), Site.GridOf(page, "RadGrid1"))
    End Sub

End Class
