<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ViewPendingAccessRequestsTests

    <Fact>
    Public Sub ApproverSeesRequestsAwaitingApprovalAndOwnRequestsWithDatesInTheirCulture()
        Dim approver As String = Site.NewUser("Alice", "en-GB")
        ' Carol has an empty culture, so her dates fall back to the site's culture, as the final
        ' assertion checks.
        Dim cultureless As String = Site.NewUser("Carol", "")
        Dim requester As String = Site.NewUser("Bob", "")
        ' Bob's request covers the whole list, because passwordID is 0. That list is administered
        ' by Alice and Carol.
        Dim request As Long = Site.NewRequest(requester, Site.NewList(approver, cultureless), 0, "V", 2)
        ' Alice's own request is on a list with no administrators, so it shows only in her
        ' RadGrid2.
        Dim ownRequest As Long = Site.NewRequest(approver, Site.NewList(), 0, "M", 1)
        Dim browser As New Site()

        Dim page As String = browser.SignIn(approver)

        Dim awaiting As String = Site.GridOf(page, "RadGrid1")
        Assert.Contains(Site.ReasonOf(request), awaiting)
        Assert.Contains("Bob Tester (" & requester & ")", awaiting)
        ' The stored AccessDate is 2026-12-15 14:30:00, and en-GB renders it day first with
        ' 24-hour time.
        Assert.Contains("15/12/2026 14:30:00", awaiting)
        Assert.DoesNotContain(Site.ReasonOf(ownRequest), awaiting)
        Dim mine As String = Site.GridOf(page, "RadGrid2")
        Assert.Contains(Site.ReasonOf(ownRequest), mine)
        Assert.DoesNotContain(Site.ReasonOf(request), mine)
        ' Sorting closes open row editors through the grid that the page's script looks up.
        Assert.Contains("$find(""RadGrid1"")", page)

        ' A user with no culture of their own sees the site's (en-US).
        Assert.Contains("12/15/2026 2:30:00 PM", Site.GridOf(New Site().SignIn(cultureless), "RadGrid1"))
    End Sub

    <Fact>
    Public Sub SignedOutRequestIsSentToSignIn()
        Dim browser As New Site()
        browser.Get(Site.PagePath)
        ' Address is taken after redirects, so it is where the signed-out browser landed.
        Assert.Equal("/signin.aspx?ReturnUrl=" & Uri.EscapeDataString(Site.PagePath), browser.Address.PathAndQuery, ignoreCase:=True)
    End Sub

End Class
