<%@ Page Inherits="FenriTo.filebrowser" %>
<html>
<head><title>Files</title><link rel="stylesheet" type="text/css" href="resserver.aspx?s_css=designer.css"></head>
<body>
<p><asp:HyperLink id="upLink" runat="server"><img src="images/folder.gif" border="0"> ..</asp:HyperLink></p>
<p><asp:Label id="txtCurrentDir" runat="server" /></p>
<asp:Label id="txtListing" runat="server" />
<p><asp:HyperLink id="upLink1" runat="server" /></p>
</body>
</html>
