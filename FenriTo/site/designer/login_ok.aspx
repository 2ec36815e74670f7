<%@ Page %>
<%@ Register TagPrefix="utm" TagName="slidemenu" Src="slidemenu/slidemenu.ascx" %>
<html>
<head><title>Menu</title></head>
<body>
<utm:slidemenu id="nav" runat="server" />
</body>
</html>
