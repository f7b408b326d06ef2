Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace ASP
Public Class passwords_shared_viewpendingaccessrequests_aspx
    Inherits Global.passwords_shared_viewpendingaccessrequests
    Implements System.Web.SessionState.IRequiresSessionState

    Private Const ScriptBeforeClientId As String = "
        <script>
        var changingGridSorting = false;
        var changingGridFiltering = false;

        function OnRequestStart(sender, args) {

            // Don't want our Page_ArrayValidation() function running for these events
            if (args.get_eventTarget().indexOf(""ExportToExcelButton"") != -1 ||
                args.get_eventTarget().indexOf(""ExportToCSVButton"") != -1 ||
                args.get_eventTarget().indexOf(""ArchiveSelectedButton"") != -1 ||
                args.get_eventTarget().indexOf(""UnArchiveSelectedButton"") != -1 ||
                args.get_eventTarget().indexOf(""ExportToWord"") != -1 ||
                args.get_eventTarget().indexOf(""ExportToPDF"") != -1) 
               args.set_enableAjax(false);
        }

        // Most of this is to handle canceling of new/edit row updates/inserts
        function OnRequestEnd(sender, args) {
            if (changingGridSorting && args.EventTarget.indexOf(""ExportToExcelButton"") == -1 &&
                args.get_eventTarget().indexOf(""ExportToCSVButton"") == -1 && 
                args.get_eventTarget().indexOf(""ExportToWord"") == -1 &&
                args.get_eventTarget().indexOf(""ExportToPDF"") == -1) {
                changingGridSorting = false;
                CloseAllOpenRowEditors();
            }

            if (changingGridFiltering) {
                changingGridFiltering = false;
                CloseAllOpenRowEditors();
            }
        }

        function OnRadGrid1Sorting(sender, args) {
            changingGridSorting = true;
        }
        function OnRadGridExportToCompleted(sender, args) {
            PostToServer('RefreshAllRows', '');
        }
        function CloseAllOpenRowEditors() {
            // See if we currently have a grid row edit open (other than the currently selected row), and if so cancel the edit
            var radGrid = $find("""

    Private Const ScriptAfterClientId As String = """);
            if (radGrid.get_masterTableView().get_isItemInserted() || radGrid.get_masterTableView().get_isAnyEditableItemDirty()) {
                radGrid.get_masterTableView().rebind();
            }
        }

        function makeStriking() {
            // Striping the tree's is not that easy with the checkboxes. So here we will add a div by the row to add the background-color
            $(""tr"").removeAttr(""class""); // Clear all classes and styling from the tr
            // Next add a striped background for those who have itemstyle removed
            $('#ctl00_ctl00_cphMain_cphBody_ctl00_RadGrid1_ctl00 tbody tr:even').addClass('rgRow');
            $('#ctl00_ctl00_cphMain_cphBody_ctl00_RadGrid1_ctl00 tbody tr:odd').addClass('rgAltRow');
            $(""div#makeStrip"").remove();

            // Try add a row to make it look striped
            $('#ctl00_ctl00_cphMain_cphBody_ctl00_RadGrid1_ctl00 thead').after('<div id=\""makeStrip\""></div>');
        }
    </script>
    "

    Public Sub New()
        Me.AppRelativeVirtualPath = "~/passwords/shared/viewpendingaccessrequests.aspx"
        Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        BuildControlTree(Me)
        Request.ValidateInput()
    End Sub

    Private Sub BuildControlTree(container As passwords_shared_viewpendingaccessrequests_aspx)
        container.ViewStateEncryptionMode = System.Web.UI.ViewStateEncryptionMode.Always
        InitializeCulture()
        Dim parser As IParserAccessor = container
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        parser.AddParsedSubObject(BuildHead())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        parser.AddParsedSubObject(BuildForm())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    Private Function BuildHead() As HtmlHead
        Dim pageHead As New HtmlHead("head")
        Head1 = pageHead
        pageHead.ID = "Head1"
        Dim parser As IParserAccessor = pageHead
        parser.AddParsedSubObject(BuildStyleSheetLink("~/App_Themes/stylesheet-8000.css"))
        parser.AddParsedSubObject(BuildStyleSheetLink("~/App_Themes/Menu.Metro.css"))
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.12.4.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8537.min.js""></script>" & vbCrLf & vbCrLf))
        parser.AddParsedSubObject(New HtmlTitle())
        Dim headLiteral As New Literal()
        litHead = headLiteral
        headLiteral.ID = "litHead"
        parser.AddParsedSubObject(headLiteral)
        Dim skinCodeBlock As New RadCodeBlock()
        skinCodeBlock.SetRenderMethodDelegate(AddressOf RenderSkinCodeBlock)
        parser.AddParsedSubObject(skinCodeBlock)
        Dim scriptCodeBlock As New RadCodeBlock()
        RadCodeBlock1 = scriptCodeBlock
        scriptCodeBlock.ID = "RadCodeBlock1"
        scriptCodeBlock.SetRenderMethodDelegate(AddressOf RenderRadCodeBlock1)
        parser.AddParsedSubObject(scriptCodeBlock)
        Return pageHead
    End Function

    Private Function BuildStyleSheetLink(href As String) As HtmlLink
        Dim link As New HtmlLink()
        link.Href = href
        DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    Private Sub RenderSkinCodeBlock(writer As HtmlTextWriter, parameterContainer As Control)
        writer.Write(Telerik.Web.SkinRegistrar.GetWebResourceUrl(Me.Page, GetType(RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png"))
    End Sub

    Private Sub RenderRadCodeBlock1(writer As HtmlTextWriter, parameterContainer As Control)
        writer.Write(ScriptBeforeClientId)
        writer.Write(RadGrid1.ClientID)
        writer.Write(ScriptAfterClientId)
    End Sub

    Private Function BuildForm() As HtmlForm
        Dim pageForm As New HtmlForm()
        form1 = pageForm
        pageForm.ID = "form1"
        Dim parser As IParserAccessor = pageForm
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        Dim ajaxScriptManager As New RadScriptManager()
        RadScriptManager1 = ajaxScriptManager
        ajaxScriptManager.ID = "RadScriptManager1"
        ajaxScriptManager.AsyncPostBackTimeout = 3600
        parser.AddParsedSubObject(ajaxScriptManager)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        parser.AddParsedSubObject(BuildRadAjaxManager1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "     <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf & "        "))
        parser.AddParsedSubObject(BuildMainPanel())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    "))
        Dim popUp As New HtmlGenericControl("div")
        PopUpMessage = popUp
        popUp.ID = "PopUpMessage"
        DirectCast(popUp, IAttributeAccessor).SetAttribute("class", "popupmessage")
        parser.AddParsedSubObject(popUp)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        Return pageForm
    End Function

    Private Function BuildRadAjaxManager1() As RadAjaxManager
        Dim ajaxManager As New RadAjaxManager()
        RadAjaxManager1 = ajaxManager
        ajaxManager.ApplyStyleSheetSkin(Me)
        ajaxManager.ID = "RadAjaxManager1"
        DirectCast(ajaxManager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")

        Dim inlineGridUpdate As New AjaxUpdatedControl()
        inlineGridUpdate.ControlID = "RadGrid1"
        inlineGridUpdate.UpdatePanelRenderMode = UpdatePanelRenderMode.Inline
        Dim managerSetting As New AjaxSetting()
        managerSetting.AjaxControlID = "RadAjaxManager1"
        managerSetting.UpdatedControls.Add(inlineGridUpdate)
        ajaxManager.AjaxSettings.Add(managerSetting)

        Dim gridUpdate As New AjaxUpdatedControl()
        gridUpdate.ControlID = "RadGrid1"
        Dim gridSetting As New AjaxSetting()
        gridSetting.AjaxControlID = "RadGrid1"
        gridSetting.UpdatedControls.Add(gridUpdate)
        ajaxManager.AjaxSettings.Add(gridSetting)
        Return ajaxManager
    End Function

    Private Function BuildMainPanel() As RadAjaxPanel
        Dim ajaxPanel As New RadAjaxPanel()
        MainPanel = ajaxPanel
        ajaxPanel.ApplyStyleSheetSkin(Me)
        ajaxPanel.ID = "MainPanel"
        ajaxPanel.Width = New Unit(100.0, UnitType.Percentage)
        ajaxPanel.Height = New Unit(100.0, UnitType.Percentage)
        ajaxPanel.CssClass = "mainPanel"
        DirectCast(ajaxPanel, IAttributeAccessor).SetAttribute("style", "overflow: auto;")
        Dim parser As IParserAccessor = ajaxPanel
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf & "            <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf & "         <div class=""title"">"))
        Image2 = BuildTitleImage("Image2", "~/images/black-request-access-16.png", WebControls.ImageAlign.Baseline, Nothing)
        parser.AddParsedSubObject(Image2)
        parser.AddParsedSubObject(New LiteralControl("&nbsp;Pending Access Requests</div> " & vbCrLf &
            "    <div class=""line"" style=""width: 250px;""></div>  " & vbCrLf &
            "        <table border=""0"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf &
            "      <tr>" & vbCrLf &
            "        <td>Below is a list of Pending Access Requests that you are either responsible for processing, or they're your access requests waiting for approval. <br /><br />" & vbCrLf &
            "            <img src=""/images/red-info-16.png"" /> Note: If the Title and Username fields are blank, then the user is requesting access to the Password List, and not an individual record within it.<br /><br />" & vbCrLf &
            "        </td>" & vbCrLf &
            "      </tr>" & vbCrLf &
            "      </table>" & vbCrLf & vbCrLf &
            "    <div class=""title"" style=""font-size: 16px;"">"))
        Image3 = BuildTitleImage("Image3", "~/images/black-checkbox-16.png", WebControls.ImageAlign.NotSet, "margin-bottom: -2px;")
        parser.AddParsedSubObject(Image3)
        parser.AddParsedSubObject(New LiteralControl("&nbsp;Access Requests For Me To Approve</div>" & vbCrLf & "    "))
        parser.AddParsedSubObject(BuildRadGrid1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "    <br /><br />" & vbCrLf & vbCrLf & "    <div class=""title"" style=""font-size: 16px;"">"))
        Image1 = BuildTitleImage("Image1", "~/images/black-feature-access-16.png", WebControls.ImageAlign.NotSet, "margin-bottom: -2px;")
        parser.AddParsedSubObject(Image1)
        parser.AddParsedSubObject(New LiteralControl("&nbsp;My Pending Access Requests</div>" & vbCrLf & "    "))
        parser.AddParsedSubObject(BuildRadGrid2())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "            </div>" & vbCrLf & "        "))
        Return ajaxPanel
    End Function

    Private Function BuildTitleImage(id As String, imageUrl As String, align As WebControls.ImageAlign, style As String) As WebControls.Image
        Dim titleImage As New WebControls.Image()
        titleImage.ApplyStyleSheetSkin(Me)
        titleImage.ID = id
        titleImage.ImageUrl = imageUrl
        titleImage.ImageAlign = align
        If style IsNot Nothing Then
            DirectCast(titleImage, IAttributeAccessor).SetAttribute("style", style)
        End If
        Return titleImage
    End Function

    Private Function BuildRadGrid1() As RadGrid
        Dim grid As New RadGrid()
        RadGrid1 = grid
        grid.ApplyStyleSheetSkin(Me)
        grid.ID = "RadGrid1"
        ApplyGridSettings(grid)
        Dim columns As GridColumnCollection = grid.MasterTableView.Columns
        columns.Add(BuildAccessRequestIdColumn())
        columns.Add(BuildActionsColumn(AddressOf BuildApprovalMenuTemplate))
        columns.Add(BuildAccessDateColumn())
        columns.Add(BuildUserColumn())
        columns.Add(BuildPasswordListColumn())
        columns.Add(BuildTextColumn("Title", "Title"))
        columns.Add(BuildTextColumn("PasswordUserName", "UserName"))
        columns.Add(BuildTextColumn("Description", "Description"))
        columns.Add(BuildTextColumn("Reason", "Reason"))
        columns.Add(BuildCenteredColumn("Permissions", "Permissions", 80.0))
        columns.Add(BuildCenteredColumn("NoApprovers", "No. of Approvers", 145.0))
        columns.Add(BuildCenteredColumn("ApprovalCount", "Approval Count", 110.0))
        columns.Add(BuildAccessPeriodColumn("AccessCommencesAt", "Commences At"))
        columns.Add(BuildAccessPeriodColumn("AccessExpiresAt", "Expires At"))
        ApplyGridClientSettings(grid)
        Return grid
    End Function

    Private Function BuildRadGrid2() As RadGrid
        Dim grid As New RadGrid()
        RadGrid2 = grid
        grid.ApplyStyleSheetSkin(Me)
        grid.ID = "RadGrid2"
        ApplyGridSettings(grid)
        Dim columns As GridColumnCollection = grid.MasterTableView.Columns
        columns.Add(BuildAccessRequestIdColumn())
        columns.Add(BuildActionsColumn(AddressOf BuildDeleteMenuTemplate))
        columns.Add(BuildAccessDateColumn())
        columns.Add(BuildPasswordListColumn())
        columns.Add(BuildTextColumn("Title", "Title"))
        columns.Add(BuildTextColumn("PasswordUserName", "UserName"))
        columns.Add(BuildTextColumn("Description", "Description"))
        columns.Add(BuildTextColumn("Reason", "Reason"))
        columns.Add(BuildCenteredColumn("Permissions", "Permissions", 80.0))
        columns.Add(BuildCenteredColumn("NoApprovers", "No. of Approvers", 145.0))
        columns.Add(BuildCenteredColumn("ApprovalCount", "Approval Count", 110.0))
        columns.Add(BuildAccessPeriodColumn("AccessCommencesAt", "Commences At"))
        columns.Add(BuildAccessPeriodColumn("AccessExpiresAt", "Expires At"))
        ApplyGridClientSettings(grid)
        Return grid
    End Function

    Private Sub ApplyGridSettings(grid As RadGrid)
        grid.AllowPaging = True
        grid.AllowSorting = True
        grid.Skin = "Metro"
        grid.AutoGenerateColumns = False
        DirectCast(grid, IAttributeAccessor).SetAttribute("AllowColumnResize", "True")
        grid.ShowStatusBar = True
        grid.EnableLinqExpressions = False
        grid.PageSize = 10
        grid.PagerStyle.Mode = GridPagerMode.NextPrevAndNumeric
        grid.MasterTableView.DataKeyNames = New String() {"AccessRequestID"}
        grid.MasterTableView.ClientDataKeyNames = New String() {"AccessRequestID"}
    End Sub

    Private Sub ApplyGridClientSettings(grid As RadGrid)
        grid.GroupingSettings.CaseSensitive = False
        grid.ClientSettings.AllowColumnsReorder = False
        grid.ClientSettings.EnableRowHoverStyle = True
        grid.ClientSettings.Selecting.AllowRowSelect = False
        grid.ClientSettings.Resizing.AllowResizeToFit = True
        grid.ClientSettings.Resizing.AllowColumnResize = True
        grid.ClientSettings.Resizing.AllowRowResize = False
        grid.ClientSettings.Resizing.ResizeGridOnColumnResize = False
        grid.ClientSettings.Resizing.ClipCellContentOnResize = False
        grid.ClientSettings.Resizing.EnableRealTimeResize = False
        grid.FilterMenu.Skin = "Metro"
        grid.FilterMenu.EnableTheming = True
        grid.FilterMenu.CollapseAnimation.Type = AnimationType.OutQuint
        grid.FilterMenu.CollapseAnimation.Duration = 200
    End Sub

    Private Function BuildAccessRequestIdColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(AddressOf BuildAccessRequestIdTemplate, Nothing)
        column.DataField = "AccessRequestID"
        column.UniqueName = "AccessRequestID"
        column.SortExpression = "AccessRequestID"
        column.HeaderText = "AccessRequestID"
        column.DataType = GetType(Integer)
        column.Visible = False
        Return column
    End Function

    Private Sub BuildAccessRequestIdTemplate(container As Control)
        Dim boundLiteral As New DataBoundLiteralControl(1, 1)
        boundLiteral.TemplateControl = Me
        boundLiteral.SetStaticString(0, vbCrLf & "                ")
        AddHandler boundLiteral.DataBinding, AddressOf BindAccessRequestId
        DirectCast(container, IParserAccessor).AddParsedSubObject(boundLiteral)
    End Sub

    Public Sub BindAccessRequestId(sender As Object, e As EventArgs)
        Dim boundLiteral As DataBoundLiteralControl = DirectCast(sender, DataBoundLiteralControl)
        boundLiteral.SetDataBoundString(0, Convert.ToString(Eval("AccessRequestID"), CultureInfo.CurrentCulture))
    End Sub

    Private Function BuildActionsColumn(menuTemplate As BuildTemplateMethod) As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(menuTemplate, Nothing)
        column.UniqueName = "ActionsColumn"
        column.HeaderText = "Actions"
        column.AllowFiltering = False
        column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
        column.HeaderStyle.Width = New Unit(60.0, UnitType.Pixel)
        column.ItemStyle.Width = New Unit(60.0, UnitType.Pixel)
        Return column
    End Function

    Private Sub BuildApprovalMenuTemplate(container As Control)
        Dim menu As RadMenu = BuildActionMenu("RadMenu1")
        Dim rootItem As RadMenuItem = BuildRootMenuItem()
        rootItem.Items.Add(BuildMenuActionItem("Approve Request", "~/images/black-checkbox-16.png"))
        rootItem.Items.Add(BuildMenuActionItem("Deny Request", "~/images/black-delete-16.png"))
        menu.Items.Add(rootItem)
        AddHandler menu.ItemClick, AddressOf RadMenu1_ItemClick
        AddMenuToTemplate(container, menu)
    End Sub

    Private Sub BuildDeleteMenuTemplate(container As Control)
        Dim menu As RadMenu = BuildActionMenu("RadMenu2")
        menu.OnClientItemClicking = "onGridMenuClicked"
        Dim rootItem As RadMenuItem = BuildRootMenuItem()
        rootItem.Items.Add(BuildMenuActionItem("Delete", "~/images/black-delete-16.png"))
        menu.Items.Add(rootItem)
        AddHandler menu.ItemClick, AddressOf RadMenu2_ItemClick
        AddMenuToTemplate(container, menu)
    End Sub

    Private Function BuildActionMenu(id As String) As RadMenu
        Dim menu As New RadMenu()
        menu.TemplateControl = Me
        menu.ApplyStyleSheetSkin(Me)
        menu.ID = id
        menu.Skin = "Metro"
        DirectCast(menu, IAttributeAccessor).SetAttribute("style", "padding-left: 15px; z-index: 10;")
        menu.BorderColor = System.Drawing.Color.Transparent
        menu.BackColor = System.Drawing.Color.Transparent
        menu.ForeColor = System.Drawing.Color.Transparent
        menu.ClickToOpen = True
        menu.ExpandAnimation.Duration = 1
        menu.CollapseAnimation.Duration = 1
        Return menu
    End Function

    Private Function BuildRootMenuItem() As RadMenuItem
        Dim rootItem As New RadMenuItem()
        rootItem.ApplyStyleSheetSkin(Me)
        rootItem.GroupSettings.OffsetY = 2
        rootItem.GroupSettings.OffsetX = 1
        rootItem.PostBack = False
        DirectCast(rootItem, IAttributeAccessor).SetAttribute("style", "height:18px; margin-top: -2px; cursor: pointer;")
        rootItem.ImageUrl = "~/images/action3.png"
        rootItem.HoveredImageUrl = "~/images/action3_hover.png"
        rootItem.ExpandedImageUrl = "~/images/action3_expanded.png"
        rootItem.Value = "RootMenu"
        Return rootItem
    End Function

    Private Function BuildMenuActionItem(text As String, imageUrl As String) As RadMenuItem
        Dim actionItem As New RadMenuItem()
        actionItem.ApplyStyleSheetSkin(Me)
        actionItem.FocusedCssClass = "BaseColor"
        actionItem.Text = text
        actionItem.ImageUrl = imageUrl
        DirectCast(actionItem, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
        Return actionItem
    End Function

    Private Sub AddMenuToTemplate(container As Control, menu As RadMenu)
        Dim parser As IParserAccessor = container
        Dim leadingSpace As New LiteralControl(vbCrLf & "        ")
        leadingSpace.TemplateControl = Me
        parser.AddParsedSubObject(leadingSpace)
        parser.AddParsedSubObject(menu)
        Dim trailingSpace As New LiteralControl(vbCrLf & "                    ")
        trailingSpace.TemplateControl = Me
        parser.AddParsedSubObject(trailingSpace)
    End Sub

    Private Function BuildAccessDateColumn() As GridDateTimeColumn
        Dim column As New GridDateTimeColumn()
        column.DataField = "AccessDate"
        column.HeaderText = "Date"
        column.SortExpression = "AccessDate"
        column.UniqueName = "AccessDate"
        column.DataType = GetType(DateTime)
        column.ItemStyle.Width = New Unit(175.0, UnitType.Pixel)
        column.HeaderStyle.Width = New Unit(175.0, UnitType.Pixel)
        column.FilterControlWidth = New Unit(140.0, UnitType.Pixel)
        column.AutoPostBackOnFilter = True
        Return column
    End Function

    Private Function BuildUserColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(AddressOf BuildUserTemplate, Nothing)
        column.DataField = "UserID"
        column.UniqueName = "UserID"
        column.SortExpression = "UserID"
        column.HeaderText = "User Requesting Access"
        column.DataType = GetType(String)
        column.AutoPostBackOnFilter = True
        Return column
    End Function

    Private Sub BuildUserTemplate(container As Control)
        Dim boundLiteral As New DataBoundLiteralControl(3, 2)
        boundLiteral.TemplateControl = Me
        boundLiteral.SetStaticString(1, " (")
        boundLiteral.SetStaticString(2, ")")
        AddHandler boundLiteral.DataBinding, AddressOf BindUser
        DirectCast(container, IParserAccessor).AddParsedSubObject(boundLiteral)
    End Sub

    Public Sub BindUser(sender As Object, e As EventArgs)
        Dim boundLiteral As DataBoundLiteralControl = DirectCast(sender, DataBoundLiteralControl)
        boundLiteral.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Eval("UserName")), CultureInfo.CurrentCulture))
        boundLiteral.SetDataBoundString(1, Convert.ToString(HttpUtility.HtmlEncode(Eval("UserID")), CultureInfo.CurrentCulture))
    End Sub

    Private Function BuildPasswordListColumn() As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = New CompiledBindableTemplateBuilder(AddressOf BuildPasswordListTemplate, Nothing)
        column.UniqueName = "PasswordList"
        column.DataField = "PasswordList"
        column.SortExpression = "PasswordList"
        column.HeaderText = "Password List"
        column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
        column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
        column.AutoPostBackOnFilter = True
        Return column
    End Function

    Private Sub BuildPasswordListTemplate(container As Control)
        Dim parser As IParserAccessor = container
        Dim leadingSpace As New LiteralControl(vbCrLf & "            ")
        leadingSpace.TemplateControl = Me
        parser.AddParsedSubObject(leadingSpace)

        Dim listImage As New WebControls.Image()
        listImage.TemplateControl = Me
        listImage.ApplyStyleSheetSkin(Me)
        listImage.ID = "PasswordListImage"
        listImage.BorderWidth = New Unit(0.0, UnitType.Pixel)
        DirectCast(listImage, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle; width: 12px; height: 12px;")
        AddHandler listImage.DataBinding, AddressOf BindPasswordListImage
        parser.AddParsedSubObject(listImage)

        Dim treePath As New DataBoundLiteralControl(2, 1)
        treePath.TemplateControl = Me
        treePath.SetStaticString(0, vbCrLf & "            ")
        treePath.SetStaticString(1, vbCrLf & "            ")
        AddHandler treePath.DataBinding, AddressOf BindTreePath
        parser.AddParsedSubObject(treePath)
    End Sub

    Public Sub BindPasswordListImage(sender As Object, e As EventArgs)
        Dim listImage As WebControls.Image = DirectCast(sender, WebControls.Image)
        Dim bindingItem As GridItem = DirectCast(listImage.BindingContainer, GridItem)
        listImage.ImageUrl = Convert.ToString(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(bindingItem.DataItem, "ImageFileName").ToString()) = "", "~/images/bullet_key.png", "~/images/lookupimages/" & HttpUtility.HtmlEncode(DataBinder.Eval(bindingItem.DataItem, "ImageFileName").ToString())), CultureInfo.CurrentCulture)
    End Sub

    Public Sub BindTreePath(sender As Object, e As EventArgs)
        Dim boundLiteral As DataBoundLiteralControl = DirectCast(sender, DataBoundLiteralControl)
        boundLiteral.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Eval("TreePath")), CultureInfo.CurrentCulture))
    End Sub

    Private Function BuildTextColumn(fieldName As String, headerText As String) As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = BuildEncodedFieldTemplate(fieldName)
        column.DataField = fieldName
        column.UniqueName = fieldName
        column.SortExpression = fieldName
        column.HeaderText = headerText
        column.DataType = GetType(String)
        column.AutoPostBackOnFilter = True
        Return column
    End Function

    Private Function BuildCenteredColumn(fieldName As String, headerText As String, headerWidth As Double) As GridTemplateColumn
        Dim column As New GridTemplateColumn()
        column.ItemTemplate = BuildEncodedFieldTemplate(fieldName)
        column.DataField = fieldName
        column.UniqueName = fieldName
        column.SortExpression = fieldName
        column.HeaderText = headerText
        column.DataType = GetType(String)
        column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
        column.HeaderStyle.Width = New Unit(headerWidth, UnitType.Pixel)
        column.Reorderable = False
        Return column
    End Function

    Private Function BuildEncodedFieldTemplate(fieldName As String) As ITemplate
        Return New CompiledBindableTemplateBuilder(
            Sub(container As Control)
                Dim boundLiteral As New DataBoundLiteralControl(1, 1)
                boundLiteral.TemplateControl = Me
                AddHandler boundLiteral.DataBinding,
                    Sub(sender As Object, e As EventArgs)
                        Dim fieldLiteral As DataBoundLiteralControl = DirectCast(sender, DataBoundLiteralControl)
                        fieldLiteral.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Eval(fieldName)), CultureInfo.CurrentCulture))
                    End Sub
                DirectCast(container, IParserAccessor).AddParsedSubObject(boundLiteral)
            End Sub, Nothing)
    End Function

    Private Function BuildAccessPeriodColumn(fieldName As String, headerText As String) As GridDateTimeColumn
        Dim column As New GridDateTimeColumn()
        column.DataField = fieldName
        column.HeaderText = headerText
        column.SortExpression = fieldName
        column.UniqueName = fieldName
        column.DataType = GetType(DateTime)
        column.ItemStyle.Width = New Unit(140.0, UnitType.Pixel)
        column.HeaderStyle.Width = New Unit(140.0, UnitType.Pixel)
        column.FilterControlWidth = New Unit(110.0, UnitType.Pixel)
        column.Reorderable = False
        column.AutoPostBackOnFilter = True
        column.CurrentFilterFunction = GridKnownFunction.Contains
        Return column
    End Function

End Class
End Namespace
