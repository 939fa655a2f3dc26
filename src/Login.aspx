<%@ Page Language="C#" AutoEventWireup="false" Inherits="Tracking.Login" %>
<!DOCTYPE html>
<html>
<head><title>Login</title></head>
<body>
<form id="form1" runat="server">
<p><asp:Label ID="lbl_track" runat="server" Text="Tracking" /></p>
<p>User ID <asp:TextBox ID="txtUserID" runat="server" /></p>
<p>Password <asp:TextBox ID="txtUserPassword" runat="server" TextMode="Password" /></p>
<p><asp:Button ID="btnSubmit" runat="server" Text="Login" /> <asp:Button ID="btnClear" runat="server" Text="Clear" /></p>
</form>
</body>
</html>
