<%@ Page Inherits="FenriTo.child_insert" %>
<html>
<head><title>Insert child node</title></head>
<body>
<form runat="server">
<h3>Insert a child node under <%: strChildName %></h3>
<p><input type="radio" name="node" value="text" checked>Text node: <input name="n_text" size="35" maxlength="255">
<asp:Button id="InsText" runat="server" OnClick="Node_Insert" OnClientClick="document.forms[0].node[0].checked=true;" />
<asp:Label id="Message" runat="server" EnableViewState="false" /></p>
<p><input type="radio" name="node" value="image">Image node: text <input name="n_image" size="35" maxlength="255"><br>
image <input name="m_image"> over image <input name="m_overimage"> expanded image <input name="m_eximage">
<asp:Button id="InsImage" runat="server" OnClick="Node_Insert" OnClientClick="document.forms[0].node[1].checked=true;" />
<asp:Label id="Message1" runat="server" EnableViewState="false" /></p>
</form>
</body>
</html>
