<%@ Page Inherits="FenriTo.header" %>
<html>
<head><title>Header</title><script type="text/javascript" src="frames.js"></script></head>
<body>
<form runat="server">
<table width="100%"><tr>
<td><strong>Menu Designer</strong><br>Menu: <asp:Label id="strDBTab" runat="server" /></td>
<td>Database: <asp:Label id="m_modus" runat="server" /> (<asp:Label id="status" runat="server" />)<br>
<a href="header.aspx?utm_db_conn=OleDbConn">MS Access</a> | <a href="header.aspx?utm_db_conn=SqlConn">SQL Server</a></td>
<td><asp:PlaceHolder id="size" runat="server" Visible="false"><asp:Button id="size1" runat="server" OnClick="CheckSize" /></asp:PlaceHolder></td>
<td><a href="header.aspx?action=help">Help</a> | <a href="header.aspx?action=quick">Quick help</a> | <a href="header.aspx?refresh=frames">Refresh</a></td>
</tr></table>
</form>
</body>
</html>
