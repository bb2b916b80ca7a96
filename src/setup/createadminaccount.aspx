<%@ Page Inherits="setup_createadminaccount" AutoEventWireup="false" %>
<%@ Register TagPrefix="telerik" Namespace="Telerik.Web.UI" Assembly="App" %>
<html>
<head id="Head1" runat="server"><title>Create Admin Account</title><asp:Literal ID="litHead" runat="server" /></head>
<body>
<form id="form1" runat="server">
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<p>Domain\UserID <asp:TextBox ID="UserID" runat="server" /></p>
<p>First Name <asp:TextBox ID="FirstName" runat="server" /></p>
<p>Surname <asp:TextBox ID="Surname" runat="server" /></p>
<p>Email Address <asp:TextBox ID="EmailAddress" runat="server" /></p>
<asp:LinkButton ID="NextButton" runat="server" Text="Next" />
</form>
</body>
</html>
