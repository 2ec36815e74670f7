<%@ Page %>
<%@ Register TagPrefix="utm" TagName="samplemenu" Src="menus_sql/samplemenu.ascx" %>
<html>
<head><title>samplemenu</title></head>
<body>
<utm:samplemenu id="menu" runat="server" />
</body>
</html>
