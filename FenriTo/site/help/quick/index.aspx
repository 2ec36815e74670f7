<%@ Page Inherits="FenriTo.help" %>
<html>
<head><title>Quick help</title><link rel="stylesheet" type="text/css" href="../../designer/resserver.aspx?s_css=designer.css"></head>
<body>
<asp:PlaceHolder id="topic" runat="server" />
</body>
</html>
