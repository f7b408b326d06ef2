#Region "Imports..."

Imports System
Imports System.Data
Imports Telerik.Web.UI
Imports Passwordstate

#End Region

Partial Class passwords_shared_viewpendingaccessrequests
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load does its work only on the first GET, not on postbacks. It calls
    ''' Common.QuerySessionStatus with the page path, injects the shared CSS into litHead, and
    ''' resets the ViewAccessRequests session flag to "False".
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            Session("ViewAccessRequests") = "False"

        End If

    End Sub

    ''' <summary>
    ''' Handles the row menu in RadGrid2, whose item values hold one AccessRequestID. Only the
    ''' "Delete" text is acted on; any other item text does nothing.
    ''' </summary>
    Protected Sub RadMenu2_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)

        Dim parameters As String = e.Item.Value
        ' RadGrid_ItemDataBound stores only the ID in each item value, so arrParameters(0) is the
        ' whole value. The split would also accept extra "¿"-separated fields after it.
        Dim arrParameters As String() = parameters.Split(New Char() {"¿"c})
        Dim displayMessage As String

        Select Case e.Item.Text

            Case "Delete"

                ' CInt throws if the stored ID is not an integer string.
                PasswordList.DeleteAccessRequest(CInt(arrParameters(0)))

                ' Rebind raises NeedDataSource on each grid, so both lists re-query and the
                ' deleted row disappears.
                RadGrid1.Rebind()
                RadGrid2.Rebind()

                displayMessage = "displayPopupMessage('Access Request Successfully Deleted');"
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "runJavaScript", displayMessage, True)

        End Select

    End Sub

    ''' <summary>
    ''' Handles approve and deny from RadGrid1's row menu. It re-reads the request before acting, so
    ''' a request already processed by someone else produces a message instead of a second approval.
    ''' </summary>
    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)

        Dim parameters As String = e.Item.Value
        Dim arrParameters As String() = parameters.Split(New Char() {"¿"c})
        Dim displayMessage As String
        Dim auditDetail As String
        Dim approvalCount As Integer = 0
        Dim permissions As String = ""
        Dim ConvertedPermissions As String = ""

        Dim dr As DataRow
        Dim dt As DataTable

        dt = PasswordList.QueryPendingAccessRequest(arrParameters(0))

        ' No rows means the request no longer exists. Rebinding removes the stale row from both
        ' grids.
        If dt.Rows.Count = 0 Then
            RadGrid1.Rebind()
            RadGrid2.Rebind()
            displayMessage = "displayPopupMessage('It appears the Access Request has already been processed');"
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "runJavaScript", displayMessage, True)
        Else

            ' Each returned row is handled in turn. If there were more than one, the rebinds and
            ' popup would repeat per row.
            For Each dr In dt.Rows

                approvalCount = CInt(dr("ApprovalCount").ToString)

                Select Case e.Item.Text

                    Case "Approve Request"

                        permissions = dr("Permissions").ToString

                        ' The code is turned into a word for the audit text only. An unknown code
                        ' leaves ConvertedPermissions at "", or at the previous row's value.
                        Select Case permissions
                            Case "V"
                                ConvertedPermissions = "View"
                            Case "M"
                                ConvertedPermissions = "Modify"
                            Case "A"
                                ConvertedPermissions = "Administrator"
                        End Select

                        ' An approval is recorded only while the stored count is below the
                        ' required number; the two are compared as strings. Example: NoApprovers 2
                        ' and ApprovalCount 1 records one approval, approvalCount becomes 2, and
                        ' the grant below runs. With ApprovalCount 0, the count becomes 1 and the
                        ' request stays pending.
                        If dr("NoApprovers").ToString <> approvalCount.ToString Then

                            PasswordList.UpdateRequestAccessApprovalCount(arrParameters(0), Session("UserID"))

                            ' The local increment mirrors the database update. This lets the check
                            ' below see this approval without querying again.
                            approvalCount = approvalCount + 1

                            ' A PasswordID of "0" marks a request for a whole password list rather
                            ' than a single password.
                            If dr("PasswordID").ToString = "0" Then 'ie. this is a folder and not a password

                                auditDetail = HttpContext.Current.Session("FirstName") & " " & HttpContext.Current.Session("Surname") & " (" & HttpContext.Current.Session("UserID") & ") approved '" & ConvertedPermissions & "' to the Password List '" & dr("PasswordList").ToString & "' for " & dr("UserName").ToString & " (" & dr("UserID").ToString & ")."
                                Audit.AddAuditing("Access to Password List Approved", auditDetail, CInt(dr("PasswordListID").ToString), 0)

                            Else

                                auditDetail = HttpContext.Current.Session("FirstName") & " " & HttpContext.Current.Session("Surname") & " (" & HttpContext.Current.Session("UserID") & ") approved '" & ConvertedPermissions & "' to the Password '" & dr("Title").ToString & "' in Password List '" & dr("PasswordList").ToString & "' for " & dr("UserName").ToString & " (" & dr("UserID").ToString & ")."
                                Audit.AddAuditing("Access to Password Approved", auditDetail, CInt(dr("PasswordListID").ToString), CInt(dr("PasswordID").ToString))

                            End If

                        End If

                        ' This runs when this approval reached the required count. It also runs
                        ' when the count already equalled NoApprovers before this click, in which
                        ' case nothing new was recorded above.
                        If dr("NoApprovers").ToString = approvalCount.ToString Then

                            ' An empty AccessCommencesAt means the grant happens now and the
                            ' request is deleted. Otherwise the request is only flagged as
                            ' approved and kept.
                            If dr("AccessCommencesAt").ToString = "" Then 'ie. this access is commencing now

                                If dr("PasswordID").ToString = "0" Then 'ie. this is a folder and not a password

                                    ' ModifyListPermissionsAccessRequest runs only when
                                    ' GrantListAccess returns True. Both take the mobile-access
                                    ' default from session, and CBool throws if that session value
                                    ' cannot convert.
                                    If PasswordList.GrantListAccess("User Account", dr("UserID").ToString, CInt(dr("PasswordListID").ToString), dr("PasswordList").ToString, "", dr("Permissions").ToString, dr("AccessExpiresAt").ToString, dr("Reason").ToString, CBool(Session("MobileAccessPermissionsDefault"))) = True Then
                                        PasswordList.ModifyListPermissionsAccessRequest(dr("UserID").ToString, CInt(dr("PasswordListID").ToString), dr("PasswordList").ToString, dr("Permissions").ToString, CBool(Session("MobileAccessPermissionsDefault")))
                                    End If

                                Else

                                    ' The result of GrantPasswordAccess leads to no further action
                                    ' here.
                                    If Password.GrantPasswordAccess("User Account", dr("UserID").ToString, CInt(dr("PasswordListID").ToString), CInt(dr("PasswordID").ToString), dr("Title").ToString, dr("PasswordList").ToString, "", dr("Permissions").ToString, dr("AccessExpiresAt").ToString, False, dr("Reason").ToString, False, False) = True Then

                                    End If

                                End If

                                ' The request is deleted whatever the grant calls returned.
                                PasswordList.DeleteAccessRequest(arrParameters(0))

                            Else

                                PasswordList.UpdateRequestAccessApprovedField(arrParameters(0))

                            End If

                        End If

                        ' The rebinds and success popup also run for a partial approval that has
                        ' not reached NoApprovers.
                        RadGrid1.Rebind()
                        RadGrid2.Rebind()

                        displayMessage = "displayPopupMessage('Access Request Successfully Approved');"
                        ScriptManager.RegisterStartupScript(Me, Me.GetType, "runJavaScript", displayMessage, True)

                    Case "Deny Request"

                        ' Denial is finished on another page that receives the ID in the query
                        ' string. Response.Redirect(String) ends the current response, so steps
                        ' after this line, including dt.Dispose, do not run on this path.
                        Response.Redirect("/passwords/shared/accessrequestdenied.aspx?AccessRequestID=" & arrParameters(0))

                End Select

            Next

        End If

        dt.Dispose()

    End Sub

    ''' <summary>
    ''' Fills RadGrid1 with the pending requests queried for the current UserID. It then sets the
    ''' three date columns to show date and time in the user's culture.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource

        RadGrid1.DataSource = PasswordList.QueryPendingAccessRequests(Session("UserID"))

        Dim dateColumn As GridBoundColumn = CType(RadGrid1.Columns.FindByUniqueName("AccessDate"), GridBoundColumn)
        Dim expireColumn As GridBoundColumn = CType(RadGrid1.Columns.FindByUniqueName("AccessExpiresAt"), GridBoundColumn)
        Dim commencesColumn As GridBoundColumn = CType(RadGrid1.Columns.FindByUniqueName("AccessCommencesAt"), GridBoundColumn)

        ' UserCultureInfo takes precedence and CultureInfo is the fallback; both session values
        ' must be set, since ToString is called on them. Example: "en-US" yields the format
        ' "{0:M/d/yyyy h:mm:ss tt}".
        If Session("UserCultureInfo").ToString <> "" Then
            ' Passing False for useUserOverride uses the culture's default patterns, ignoring any
            ' overrides in the server's regional settings.
            Dim info As System.Globalization.DateTimeFormatInfo = (New System.Globalization.CultureInfo(Session("UserCultureInfo").ToString, False)).DateTimeFormat
            dateColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
            expireColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
            commencesColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
        Else
            Dim info As System.Globalization.DateTimeFormatInfo = (New System.Globalization.CultureInfo(Session("CultureInfo").ToString, False)).DateTimeFormat
            dateColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
            expireColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
            commencesColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
        End If

    End Sub

    ''' <summary>
    ''' Runs on a client-side AJAX request. It clears sorting and grouping so RadGrid1 re-queries in
    ''' its default order, then sends the session's request count to the top window.
    ''' </summary>
    Protected Sub RadAjaxManager1_AjaxRequest(sender As Object, e As AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest

        ' Resetting sorting and grouping on the Requests Grid
        RadGrid1.MasterTableView.SortExpressions.Clear()
        RadGrid1.MasterTableView.GroupByExpressions.Clear()
        RadGrid1.Rebind()

        ' The count is placed inside a quoted JavaScript string argument.
        Dim updateCountScript As String = "top.updatePendingAccessRequestsCount('" & Session("AccessRequestCount") & "');"
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "viewAccessRequest", updateCountScript, True)

    End Sub

    ''' <summary>
    ''' Trims RadGrid1's filter menu to the eleven listed filter names.
    ''' </summary>
    Private Sub RadGrid1_Init(sender As Object, e As EventArgs) Handles RadGrid1.Init

        Dim filterMenu = RadGrid1.FilterMenu

        Dim i As Integer = 0

        ' i advances only when an item is kept. RemoveAt shifts the next item down into index i,
        ' so advancing after a removal would skip it.
        Do While (i < filterMenu.Items.Count)

            If filterMenu.Items(i).Text = "NoFilter" Or filterMenu.Items(i).Text = "Contains" Or filterMenu.Items(i).Text = "DoesNotContain" _
            Or filterMenu.Items(i).Text = "StartsWith" Or filterMenu.Items(i).Text = "EndsWith" Or filterMenu.Items(i).Text = "EqualTo" Or filterMenu.Items(i).Text = "NotEqualTo" Or filterMenu.Items(i).Text = "GreaterThan" _
            Or filterMenu.Items(i).Text = "LessThan" Or filterMenu.Items(i).Text = "GreaterThanOrEqualTo" Or filterMenu.Items(i).Text = "LessThanOrEqualTo" Then

                i = i + 1

            Else

                filterMenu.Items.RemoveAt(i)

            End If

        Loop

    End Sub

    Protected Sub RadGrid_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound, RadGrid2.ItemDataBound

        ' The row menus' items carry the row's AccessRequestID, for RadMenu1_ItemClick and RadMenu2_ItemClick
        If TypeOf e.Item Is GridDataItem Then
            ' Rows of RadGrid1 contain RadMenu1, and rows of RadGrid2 contain RadMenu2. The ID
            ' goes on the sub-items of each menu's first top-level item, which are the ones
            ' clicked.
            Dim menu As RadMenu = CType(e.Item.FindControl(If(sender Is RadGrid1, "RadMenu1", "RadMenu2")), RadMenu)
            Dim accessRequestID As String = DataBinder.Eval(e.Item.DataItem, "AccessRequestID").ToString
            For Each item As RadMenuItem In menu.Items(0).Items
                item.Value = accessRequestID
            Next
        End If

    End Sub

    ''' <summary>
    ''' Fills RadGrid2 from QueryMyPendingAccessRequests for the current UserID. It uses the same
    ''' culture-based date formatting as RadGrid1_NeedDataSource, so changes to the format rules
    ''' must be made in both.
    ''' </summary>
    Private Sub RadGrid2_NeedDataSource(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid2.NeedDataSource

        RadGrid2.DataSource = PasswordList.QueryMyPendingAccessRequests(Session("UserID"))

        Dim dateColumn As GridBoundColumn = CType(RadGrid2.Columns.FindByUniqueName("AccessDate"), GridBoundColumn)
        Dim expireColumn As GridBoundColumn = CType(RadGrid2.Columns.FindByUniqueName("AccessExpiresAt"), GridBoundColumn)
        Dim commencesColumn As GridBoundColumn = CType(RadGrid2.Columns.FindByUniqueName("AccessCommencesAt"), GridBoundColumn)

        If Session("UserCultureInfo").ToString <> "" Then
            Dim info As System.Globalization.DateTimeFormatInfo = (New System.Globalization.CultureInfo(Session("UserCultureInfo").ToString, False)).DateTimeFormat
            dateColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
            expireColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
            commencesColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
        Else
            Dim info As System.Globalization.DateTimeFormatInfo = (New System.Globalization.CultureInfo(Session("CultureInfo").ToString, False)).DateTimeFormat
            dateColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
            expireColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
            commencesColumn.DataFormatString = "{0:" & info.ShortDatePattern & " " & info.LongTimePattern & "}"
        End If

    End Sub

End Class
