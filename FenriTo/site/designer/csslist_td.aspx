<%@ Page Inherits="FenriTo.csslist_td" %>
<html>
<head><title>Cell styles</title><link rel="stylesheet" type="text/css" href="resserver.aspx?s_css=designer.css"></head>
<body>
<asp:Label id="lblNicerOutput" runat="server" />
<asp:Label id="lblCSSOutput" runat="server" />
</body>
</html>
