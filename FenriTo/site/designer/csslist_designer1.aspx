<%@ Page Inherits="FenriTo.csslist_designer1" %>
<html>
<head><title>Style sheets</title><link rel="stylesheet" type="text/css" href="resserver.aspx?s_css=designer.css"></head>
<body>
<form runat="server">
<asp:DataList id="dlPictures" runat="server" Width="100%"><ItemTemplate><%# Container.DataItem %></ItemTemplate></asp:DataList>
<p><asp:Label id="lblCSSOutput1" runat="server" /></p>
<asp:TextBox id="CSSOutput" runat="server" TextMode="MultiLine" Rows="20" Columns="80" /><br>
<asp:LinkButton id="cssSave" runat="server" OnClick="cssSave_Click" /> <asp:LinkButton id="cssRestore" runat="server" OnClick="cssRestore_Click" /> <asp:Label id="lblErrMess" runat="server" />
<p>New style <input type="text" name="copy_style">
<input type="radio" name="copy_new" value="insert" checked>from the template <input type="radio" name="copy_new" value="copy">as a copy of the chosen style
<input type="checkbox" name="copy_td" value="yes">with its cell style <input type="checkbox" name="copy_orig" value="yes">also as original
<asp:Button id="Second_Style" runat="server" OnClick="Copy_Style" /> <asp:Label id="lblErrCopy" runat="server" /></p>
<p>Add to the chosen style sheet <input type="text" name="add_style">
<input type="radio" name="add_name" value="style" checked>a style <input type="radio" name="add_name" value="td">a cell style
<input type="checkbox" name="add_orig" value="yes">also to the original
<asp:Button id="Insert_Style" runat="server" /> <asp:Label id="lblErrAdd" runat="server" /></p>
<p>Style sheet to delete <input type="text" name="del_style" value="<%: DataBinder.Eval(Session, "[delestyle]") %>">
<asp:Button id="Delete_Style" runat="server" OnClick="Del_Style" /></p>
</form>
</body>
</html>
