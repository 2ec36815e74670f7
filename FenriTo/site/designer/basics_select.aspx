<%@ Page Inherits="FenriTo.basics_select" %>
<html>
<head><title>Open menu</title><script type="text/javascript" src="frames.js"></script></head>
<body>
<form runat="server">
<h3>Menus</h3>
<table>
<asp:Repeater id="DataList1" runat="server">
<ItemTemplate><tr><td class="<%# udsel(Eval("b_id", "{0}")) %>"><a href="basics_select.aspx?basicid=<%# Eval("b_id") %>&amp;table=<%# Eval("b_menu") %>"><%# Eval("b_menu") %></a></td><td><%# Eval("b_path") %></td></tr></ItemTemplate>
</asp:Repeater>
</table>
</form>
</body>
</html>
