<%@ Page Inherits="FenriTo.db_schema" %>
<html>
<head><title>Edit menu</title><script type="text/javascript" src="frames.js"></script></head>
<body>
<form runat="server">
<h3>Menu <asp:Label id="Msg" runat="server" /></h3>
<p>Choose a node in the menu on the left to edit it and insert its children, or insert root nodes:</p>
<p><a href="parent_insert.aspx">Insert root node</a> | <a href="parent_insert_power.aspx">Insert root nodes</a></p>
</form>
</body>
</html>
