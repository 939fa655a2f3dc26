<%@ Page Language="C#" AutoEventWireup="false" Inherits="Tracking._Default" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Tracking</title></head>
<body>
<form id="form1" runat="server">
<p><asp:HyperLink ID="HyperLink1" runat="server" /> <asp:Label ID="lblUserName" runat="server" /> <asp:Label ID="lblToday" runat="server" /></p>
<p>รหัสลูกค้า <asp:TextBox ID="txtARCode" runat="server" />
เลขที่ใบส่งของ <asp:TextBox ID="txtDocNo" runat="server" />
<asp:Button ID="btnOK" runat="server" Text="OK" /> <asp:Button ID="btnCancel" runat="server" Text="Cancel" />
<asp:Button ID="btnListALL" runat="server" Text="List All" /></p>
<p><asp:Label ID="lblStatus" runat="server" /></p>
<p><asp:Label ID="lblDocNo" runat="server" /> <asp:Label ID="lblTitles" runat="server" /><br /><asp:Label ID="lblAR" runat="server" /></p>
<asp:GridView ID="GridView1" runat="server" />
</form>
</body>
</html>
