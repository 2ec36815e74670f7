<%@ Page Inherits="FenriTo.csslist1" %>
<html>
<head><title>Style sheets</title><link rel="stylesheet" type="text/css" href="resserver.aspx?s_css=designer.css"></head>
<body>
<asp:DataList id="dlPictures" runat="server" Width="100%"><ItemTemplate><%# Container.DataItem %></ItemTemplate></asp:DataList>
<asp:Label id="lblNicerOutput" runat="server" />
<asp:Label id="lblOutput" runat="server" />
<p><a name="a1" href="#a1" class="<%: DataBinder.Eval(Session, "[show_css]") %>">Test style</a></p>
</body>
</html>
