<%@ Page Inherits="FenriTo.menu" %>
<html>
<head><title>Menu</title></head>
<body>
<p><a href="login_ok.aspx">Navigation</a><br>
<a href="parent_insert.aspx" target="content">Insert root node</a><br>
<a href="parent_insert_power.aspx" target="content">Insert root nodes</a></p>
<asp:PlaceHolder id="Tree" runat="server" />
</body>
</html>
