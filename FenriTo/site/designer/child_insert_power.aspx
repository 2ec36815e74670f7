<%@ Page Inherits="FenriTo.child_insert_power" %>
<html>
<head><title>Insert child nodes</title></head>
<body>
<form runat="server">
<h3>Insert child nodes under <%: strChildName %></h3>
<p>Number of nodes (at most <%= PI %>): <asp:TextBox id="anz" runat="server" Columns="3" />
<asp:Button id="SBox" runat="server" Text="OK" OnClick="SetBox" />
<asp:Label id="ErrMess" runat="server" EnableViewState="false" /></p>
<table>
<asp:Repeater id="Boxes" runat="server"><ItemTemplate><%# Container.DataItem %></ItemTemplate></asp:Repeater>
</table>
<p><asp:Button id="Update" runat="server" Visible="false" OnClick="Node_Insert" /></p>
</form>
</body>
</html>
