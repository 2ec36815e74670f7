<%@ Page Inherits="FenriTo.csstemplates" %>
<html>
<head><title>Style templates</title><link rel="stylesheet" type="text/css" href="resserver.aspx?s_css=designer.css"></head>
<body>
<form runat="server">
<asp:DataList id="dlPictures" runat="server" Width="100%"><ItemTemplate><%# Container.DataItem %></ItemTemplate></asp:DataList>
<p>Password <asp:TextBox id="csspass" runat="server" TextMode="Password" /> <asp:Button id="SetPass" runat="server" Text="OK" OnClick="Set_Password" /> <asp:Label id="PageError" runat="server" /></p>
<p><asp:Label id="lblCSSOutput1" runat="server" /></p>
<asp:TextBox id="CSSOutput" runat="server" TextMode="MultiLine" Rows="20" Columns="80" /><br>
<asp:LinkButton id="cssSave" runat="server" OnClick="cssSave_Click" />
</form>
</body>
</html>
