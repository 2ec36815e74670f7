<%@ Page Inherits="FenriTo.start_menu" %>
<html>
<head><title>Login</title><script type="text/javascript" src="frames.js"></script></head>
<body>
<form runat="server">
<p>User name<br><input id="UserName" type="text" runat="server"></p>
<p>Password<br><input id="UserPass" type="password" runat="server"></p>
<p><asp:Button id="Login" runat="server" Text="Login" OnClick="Login_Click" /></p>
<p><asp:Label id="Msg" runat="server" /></p>
</form>
</body>
</html>
