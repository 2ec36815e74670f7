<%@ Page Inherits="FenriTo.show_ascx" %>
<html>
<head><title>Menu control</title></head>
<body>
<h3><%: strdir %></h3>
<pre><asp:Label id="lblCSSOutput" runat="server" /></pre>
</body>
</html>
