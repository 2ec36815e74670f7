<%@ Page Inherits="FenriTo.drop_node" %>
<html>
<head><title>Node deleted</title><script type="text/javascript" src="frames.js"></script></head>
<body>
<form runat="server">
<p>The node and its children are deleted.</p>
<p><asp:Button id="Reload" runat="server" OnClick="Reload_Drop" /></p>
</form>
</body>
</html>
