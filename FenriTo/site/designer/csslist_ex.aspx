<%@ Page Inherits="FenriTo.csslist_ex" %>
<html>
<head><title>Styles</title><link rel="stylesheet" type="text/css" href="resserver.aspx?s_css=designer.css"></head>
<body>
<form runat="server">
<asp:Label id="lblNicerOutput" runat="server" />
<p><a href="#" class="<%: DataBinder.Eval(Session, "[teststyle]") %>">Test style</a></p>
<asp:Label id="lblCSSOutput" runat="server" />
<asp:TextBox id="CSSOutput" runat="server" TextMode="MultiLine" Visible="false" />
</form>
</body>
</html>
