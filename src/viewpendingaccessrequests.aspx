<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="viewpendingaccessrequests.aspx.vb" Inherits="passwords_shared_viewpendingaccessrequests" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server" id="Head1">
    <link rel="stylesheet" href="~/App_Themes/stylesheet-8000.css" type="text/css" />
    <link rel="stylesheet" href="~/App_Themes/Menu.Metro.css" type="text/css" />
<script type="text/javascript" src="/App_JScript/jquery-1.12.4.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8537.min.js"></script>

    <title></title>
    <asp:Literal ID="litHead" runat="server"></asp:Literal>
    <telerik:radcodeblock runat="server"><%= Telerik.Web.SkinRegistrar.GetWebResourceUrl(Page, GetType(Telerik.Web.UI.RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png") %></telerik:radcodeblock>
    <telerik:radcodeblock ID="RadCodeBlock1" runat="server">    
        <script>
        var changingGridSorting = false;
        var changingGridFiltering = false;

        function OnRequestStart(sender, args) {

            // Don't want our Page_ArrayValidation() function running for these events
            if (args.get_eventTarget().indexOf("ExportToExcelButton") == -1 &&
                args.get_eventTarget().indexOf("ExportToCSVButton") == -1 &&
                args.get_eventTarget().indexOf("ArchiveSelectedButton") == -1 &&
                args.get_eventTarget().indexOf("UnArchiveSelectedButton") == -1 &&
                args.get_eventTarget().indexOf("ExportToWord") == -1 &&
                args.get_eventTarget().indexOf("ExportToPDF") == -1) 
               args.set_enableAjax(false);
        }

        // Most of this is to handle canceling of new/edit row updates/inserts
        function OnRequestEnd(sender, args) {
            if (changingGridSorting && args.EventTarget.indexOf("ExportToExcelButton") == -1 &&
                args.get_eventTarget().indexOf("ExportToCSVButton") == -1 && 
                args.get_eventTarget().indexOf("ExportToWord") == -1 &&
                args.get_eventTarget().indexOf("ExportToPDF") == -1) {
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
            var radGrid = $find("<%= RadAjaxManager1.ClientID %>");
            if (radGrid.get_masterTableView().get_isItemInserted() || radGrid.get_masterTableView().get_isAnyEditableItemDirty()) {
                radGrid.get_masterTableView().rebind();
            }
        }

        function makeStriking() {
            // Striping the tree's is not that easy with the checkboxes. So here we will add a div by the row to add the background-color
            $("tr").removeAttr("class"); // Clear all classes and styling from the tr
            // Next add a striped background for those who have itemstyle removed
            $('#ctl00_ctl00_cphMain_cphBody_ctl00_RadGrid1_ctl00 tbody tr:even').addClass('rgRow');
            $('#ctl00_ctl00_cphMain_cphBody_ctl00_RadGrid1_ctl00 tbody tr:odd').addClass('rgRow');
            $("div#makeStrip").remove();

            // Try add a row to make it look striped
            $('#ctl00_ctl00_cphMain_cphBody_ctl00_RadGrid1_ctl00 thead').after('<div id=\"makeStrip\"></div>');
        }
    </script>
    </telerik:radcodeblock>     
</head>
<body>
    <form id="form1" runat="server">
    <telerik:radscriptmanager runat="server" ID="RadScriptManager1" AsyncPostBackTimeout="3600"></telerik:radscriptmanager>
    <telerik:radajaxmanager runat="server" ID="RadAjaxManager1" AsyncPostBackTimeout="3600">
            <AjaxSettings>
                <telerik:AjaxSetting AjaxControlID="RadAjaxManager1">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="RadGrid1" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>

                <telerik:AjaxSetting AjaxControlID="RadGrid1">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
            </AjaxSettings>
    </telerik:radajaxmanager>
     <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel runat="server" ID="MainPanel" Width="100%" Height="100%" CssClass="mainPanel" style="overflow: auto;">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
            <div id="paddingContainer" class="paddingContainer">
         <div class="title"><asp:Image ID="Image2" runat="server" ImageUrl="~/images/black-request-access-16.png" ImageAlign="Baseline" />&nbsp;Pending Access Requests</div> 
    <div class="line" style="width: 250px;"></div>  
        <table border="0" cellpadding="0" cellspacing="0">
      <tr>
        <td>Below is a list of Pending Access Requests that you are either responsible for processing, or they're your access requests waiting for approval. <br /><br />
            <img src="/images/red-info-16.png" /> Note: If the Title and Username fields are blank, then the user is requesting access to the Password List, and not an individual record within it.<br /><br />
        </td>
      </tr>
      </table>

    <div class="title" style="font-size: 16px;"><asp:Image ID="Image3" runat="server" ImageUrl="~/images/black-checkbox-16.png" ImageAlign="NotSet" style="margin-bottom: -2px;" />&nbsp;Access Requests For Me To Approve</div>
    <telerik:radgrid runat="server" id="RadGrid1" AllowPaging="true" PageSize="10" AllowSorting="true" Skin="Metro" AutoGenerateColumns="false" AllowColumnResize="True" ShowStatusBar="true" EnableLinqExpressions="false">
        <PagerStyle Mode="NextPrevAndNumeric" />
        <MasterTableView ClientDataKeyNames="AccessRequestID" DataKeyNames="AccessRequestID">
                <Columns> 
                    <telerik:GridTemplateColumn DataField="AccessRequestID" UniqueName="AccessRequestID" SortExpression="AccessRequestID" HeaderText="AccessRequestID" DataType="System.Int32" Visible="false">
                         <ItemTemplate>
                <%#Convert.ToString(Eval("AccessRequestID"))%></ItemTemplate>
                    </telerik:GridTemplateColumn>

                    <telerik:GridTemplateColumn UniqueName="ActionsColumn" HeaderText="Actions" AllowFiltering="false">
                    <ItemTemplate>
        <telerik:RadMenu ID="RadMenu1" runat="server" Skin="Metro" OnItemClick="RadMenu1_ItemClick" style="padding-left: 15px; z-index: 10;" BorderColor="Transparent" ForeColor="Transparent" BackColor="Transparent" ClickToOpen="true">
                            <CollapseAnimation Duration="1" />
                            <ExpandAnimation Duration="1" />
                            <Items>    
                                <telerik:RadMenuItem Value="RootMenu" PostBack="false" style="height:18px; margin-top: -2px; cursor: pointer;" ImageUrl="~/images/action3.png" HoveredImageUrl="~/images/action3_hover.png" ExpandedImageUrl="~/images/action3_expanded.png">
                                    <GroupSettings OffsetY="2" OffsetX="1" />
                                    <Items>
                                        <telerik:RadMenuItem Text="Approve Request" FocusedCssClass="BaseColor" ImageUrl="~/images/black-checkbox-16.png" style="cursor: pointer;" /> 
                                        <telerik:RadMenuItem Text="Deny Request" FocusedCssClass="BaseColor" ImageUrl="~/images/black-delete-16.png" style="cursor: pointer;" /> 
                                    </Items>
                                </telerik:RadMenuItem> 
                            </Items>
                        </telerik:RadMenu>
                    </ItemTemplate> 
                    <HeaderStyle HorizontalAlign="Center" Width="60px" />
                    <ItemStyle HorizontalAlign="Left" Width="60px" />
                </telerik:GridTemplateColumn>
                            
                <telerik:GridDateTimeColumn DataField="AccessDate" HeaderText="Date" UniqueName="AccessDate" SortExpression="AccessDate" AutoPostBackOnFilter="true" DataType="System.DateTime" ItemStyle-Width="175px" HeaderStyle-Width="175px" FilterControlWidth="140px" />
                            
                <telerik:GridTemplateColumn UniqueName="UserID" DataField="UserID" SortExpression="UserID" HeaderText="User Requesting Access" DataType="System.String"  AutoPostBackOnFilter="true"> 
                    <ItemTemplate><%#System.Web.HttpUtility.HtmlEncode(Eval("UserName"))%> (<%#System.Web.HttpUtility.HtmlEncode(Eval("UserID"))%>)</ItemTemplate> 
                    <ItemStyle  />
                </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn UniqueName="PasswordList" DataField="PasswordList" SortExpression="PasswordList" HeaderText="Password List" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left" AutoPostBackOnFilter="true">
                    <ItemTemplate>
            <asp:Image id="PasswordListImage" BorderWidth="0px" runat="server" Imageurl='<%#IIF(System.Web.HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "ImageFileName").ToString()) = "", "~/images/bullet_key.png", "~/images/lookupimages/" & System.Web.HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "ImageFileName").ToString()))%>' Style="vertical-align: middle; width: 12px; height: 12px;" />
            <%#HttpUtility.HtmlEncode(Eval("TreePath"))%>
            </ItemTemplate>                       
                    </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn UniqueName="Title" DataField="Title" SortExpression="Title" HeaderText="Title" DataType="System.String" AutoPostBackOnFilter="true">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Title"))%></ItemTemplate>                       
                    </telerik:GridTemplateColumn>

                    <telerik:GridTemplateColumn UniqueName="PasswordUserName" DataField="PasswordUserName" SortExpression="PasswordUserName" HeaderText="UserName" DataType="System.String" AutoPostBackOnFilter="true">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("PasswordUserName"))%></ItemTemplate>                       
                    </telerik:GridTemplateColumn>

                    <telerik:GridTemplateColumn UniqueName="Description" DataField="Description" SortExpression="Description" HeaderText="Description" DataType="System.String"  AutoPostBackOnFilter="true">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Description"))%></ItemTemplate> 
                    </telerik:GridTemplateColumn> 

                    <telerik:GridTemplateColumn UniqueName="Reason" DataField="Reason" SortExpression="Reason" HeaderText="Reason" DataType="System.String"  AutoPostBackOnFilter="true">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Reason"))%></ItemTemplate> 
                    </telerik:GridTemplateColumn> 

                       <telerik:GridTemplateColumn UniqueName="Permissions" DataField="Permissions" SortExpression="Permissions" HeaderText="Permissions" DataType="System.String" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="80px" Reorderable="false">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Permissions"))%></ItemTemplate> 
                    </telerik:GridTemplateColumn> 

                    <telerik:GridTemplateColumn UniqueName="NoApprovers" DataField="NoApprovers" SortExpression="NoApprovers" HeaderText="No. of Approvers" DataType="System.String" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="145px" Reorderable="false">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("NoApprovers"))%></ItemTemplate> 
                    </telerik:GridTemplateColumn> 

                    <telerik:GridTemplateColumn UniqueName="ApprovalCount" DataField="ApprovalCount" SortExpression="ApprovalCount" HeaderText="Approval Count" DataType="System.String" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="110px" Reorderable="false">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("ApprovalCount"))%></ItemTemplate> 
                    </telerik:GridTemplateColumn> 

                        <telerik:GridDateTimeColumn DataField="AccessCommencesAt" HeaderText="Commences At" UniqueName="AccessCommencesAt" SortExpression="AccessCommencesAt" AutoPostBackOnFilter="true" DataType="System.DateTime" ItemStyle-Width="140px" HeaderStyle-Width="140px" FilterControlWidth="110px" Reorderable="false" CurrentFilterFunction="Contains" />
                        <telerik:GridDateTimeColumn DataField="AccessExpiresAt" HeaderText="Expires At" UniqueName="AccessExpiresAt" SortExpression="AccessExpiresAt" AutoPostBackOnFilter="true" DataType="System.DateTime" ItemStyle-Width="140px" HeaderStyle-Width="140px" FilterControlWidth="110px" Reorderable="false" CurrentFilterFunction="Contains" />

                </Columns>
        </MasterTableView>
        <GroupingSettings CaseSensitive="false" />
        <ClientSettings AllowColumnsReorder="false" EnableRowHoverStyle="true">
            <Selecting AllowRowSelect="false" />
            <Resizing AllowResizeToFit="true" AllowColumnResize="true" AllowRowResize="false" ResizeGridOnColumnResize="false" ClipCellContentOnResize="false" EnableRealTimeResize="false" />
            <ClientEvents />
        </ClientSettings>
        <FilterMenu Skin="Metro" EnableTheming="true">
            <CollapseAnimation Type="OutQuint" Duration="200" />
        </FilterMenu>
    </telerik:radgrid>

    <br /><br />

    <div class="title" style="font-size: 16px;"><asp:Image ID="Image1" runat="server" ImageUrl="~/images/black-feature-access-16.png" ImageAlign="NotSet" style="margin-bottom: -2px;" />&nbsp;My Pending Access Requests</div>
    <telerik:radgrid runat="server" id="RadGrid2" AllowPaging="true" PageSize="10" AllowSorting="true" Skin="Metro" AutoGenerateColumns="false" AllowColumnResize="True" ShowStatusBar="true" EnableLinqExpressions="false">
        <PagerStyle Mode="NextPrevAndNumeric" />
        <MasterTableView ClientDataKeyNames="AccessRequestID" DataKeyNames="AccessRequestID">
                <Columns> 
                    <telerik:GridTemplateColumn DataField="AccessRequestID" UniqueName="AccessRequestID" SortExpression="AccessRequestID" HeaderText="AccessRequestID" DataType="System.Int32" Visible="false">
                         <ItemTemplate>
                <%#Convert.ToString(Eval("AccessRequestID"))%></ItemTemplate>
                    </telerik:GridTemplateColumn>

                    <telerik:GridTemplateColumn UniqueName="ActionsColumn" HeaderText="Actions" AllowFiltering="false">
                    <ItemTemplate>
        <telerik:RadMenu ID="RadMenu2" runat="server" Skin="Metro" OnItemClick="RadMenu2_ItemClick" style="padding-left: 15px; z-index: 10;" BorderColor="Transparent" ForeColor="Transparent" BackColor="Transparent" ClickToOpen="true" OnClientItemClicking="onGridMenuClicked">
                            <CollapseAnimation Duration="1" />
                            <ExpandAnimation Duration="1" />
                            <Items>    
                                <telerik:RadMenuItem Value="RootMenu" PostBack="false" style="height:18px; margin-top: -2px; cursor: pointer;" ImageUrl="~/images/action3.png" HoveredImageUrl="~/images/action3_hover.png" ExpandedImageUrl="~/images/action3_expanded.png">
                                    <GroupSettings OffsetY="2" OffsetX="1" />
                                    <Items>
                                        <telerik:RadMenuItem Text="Delete" FocusedCssClass="BaseColor" ImageUrl="~/images/black-delete-16.png" style="cursor: pointer;" /> 
                                    </Items>
                                </telerik:RadMenuItem> 
                            </Items>
                        </telerik:RadMenu>
                    </ItemTemplate> 
                    <HeaderStyle HorizontalAlign="Center" Width="60px" />
                    <ItemStyle HorizontalAlign="Left" Width="60px" />
                </telerik:GridTemplateColumn>
                            
                <telerik:GridDateTimeColumn DataField="AccessDate" HeaderText="Date" UniqueName="AccessDate" SortExpression="AccessDate" AutoPostBackOnFilter="true" DataType="System.DateTime" ItemStyle-Width="175px" HeaderStyle-Width="175px" FilterControlWidth="140px" />


                <telerik:GridTemplateColumn UniqueName="PasswordList" DataField="PasswordList" SortExpression="PasswordList" HeaderText="Password List" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left" AutoPostBackOnFilter="true">
                    <ItemTemplate>
            <asp:Image id="PasswordListImage" BorderWidth="0px" runat="server" Imageurl='<%#IIF(System.Web.HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "ImageFileName").ToString()) = "", "~/images/bullet_key.png", "~/images/lookupimages/" & System.Web.HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "ImageFileName").ToString()))%>' Style="vertical-align: middle; width: 12px; height: 12px;" />
            <%#HttpUtility.HtmlEncode(Eval("TreePath"))%>
            </ItemTemplate>                       
                    </telerik:GridTemplateColumn>

                <telerik:GridTemplateColumn UniqueName="Title" DataField="Title" SortExpression="Title" HeaderText="Title" DataType="System.String" AutoPostBackOnFilter="true">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Title"))%></ItemTemplate>                       
                    </telerik:GridTemplateColumn>

                    <telerik:GridTemplateColumn UniqueName="PasswordUserName" DataField="PasswordUserName" SortExpression="PasswordUserName" HeaderText="UserName" DataType="System.String" AutoPostBackOnFilter="true">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("PasswordUserName"))%></ItemTemplate>                       
                    </telerik:GridTemplateColumn>

                    <telerik:GridTemplateColumn UniqueName="Description" DataField="Description" SortExpression="Description" HeaderText="Description" DataType="System.String"  AutoPostBackOnFilter="true">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Description"))%></ItemTemplate> 
                    </telerik:GridTemplateColumn> 

                    <telerik:GridTemplateColumn UniqueName="Reason" DataField="Reason" SortExpression="Reason" HeaderText="Reason" DataType="System.String"  AutoPostBackOnFilter="true">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Reason"))%></ItemTemplate> 
                    </telerik:GridTemplateColumn> 

                       <telerik:GridTemplateColumn UniqueName="Permissions" DataField="Permissions" SortExpression="Permissions" HeaderText="Permissions" DataType="System.String" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="80px" Reorderable="false">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Permissions"))%></ItemTemplate> 
                    </telerik:GridTemplateColumn> 

                    <telerik:GridTemplateColumn UniqueName="NoApprovers" DataField="NoApprovers" SortExpression="NoApprovers" HeaderText="No. of Approvers" DataType="System.String" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="145px" Reorderable="false">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("NoApprovers"))%></ItemTemplate> 
                    </telerik:GridTemplateColumn> 

                    <telerik:GridTemplateColumn UniqueName="ApprovalCount" DataField="ApprovalCount" SortExpression="ApprovalCount" HeaderText="Approval Count" DataType="System.String" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="110px" Reorderable="false">
                        <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("ApprovalCount"))%></ItemTemplate> 
                    </telerik:GridTemplateColumn> 

                        <telerik:GridDateTimeColumn DataField="AccessCommencesAt" HeaderText="Commences At" UniqueName="AccessCommencesAt" SortExpression="AccessCommencesAt" AutoPostBackOnFilter="true" DataType="System.DateTime" ItemStyle-Width="140px" HeaderStyle-Width="140px" FilterControlWidth="110px" Reorderable="false" CurrentFilterFunction="Contains" />
                        <telerik:GridDateTimeColumn DataField="AccessExpiresAt" HeaderText="Expires At" UniqueName="AccessExpiresAt" SortExpression="AccessExpiresAt" AutoPostBackOnFilter="true" DataType="System.DateTime" ItemStyle-Width="140px" HeaderStyle-Width="140px" FilterControlWidth="110px" Reorderable="false" CurrentFilterFunction="Contains" />

                </Columns>
        </MasterTableView>
        <GroupingSettings CaseSensitive="false" />
        <ClientSettings AllowColumnsReorder="false" EnableRowHoverStyle="true">
            <Selecting AllowRowSelect="false" />
            <Resizing AllowResizeToFit="true" AllowColumnResize="true" AllowRowResize="false" ResizeGridOnColumnResize="false" ClipCellContentOnResize="false" EnableRealTimeResize="false" />
            <ClientEvents />
        </ClientSettings>
        <FilterMenu Skin="Metro" EnableTheming="true">
            <CollapseAnimation Type="OutQuint" Duration="200" />
        </FilterMenu>
    </telerik:radgrid>
    </div>
            </div>
        </telerik:RadAjaxPanel>
    </div>
    <div id="PopUpMessage" runat="server" class="popupmessage"></div>
    </form>
</body>
</html>
