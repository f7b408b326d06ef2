<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="accessrequestdenied.aspx.vb" Inherits="passwords_shared_accessrequestdenied" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head><title>Access Request Denied</title></head>
<body>
    <asp:Literal ID="litMessage" runat="server"></asp:Literal>
    <a href="/passwords/shared/viewpendingaccessrequests.aspx">Back to Pending Access Requests</a>
</body>
</html>
