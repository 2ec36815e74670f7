<%@ Page Inherits="FenriTo.basics" %>
<html>
<head><title>Basics</title><script type="text/javascript" src="frames.js"></script></head>
<body>
<form runat="server">
<h3>Basics of <%: DataBinder.Eval(UR, "[b_menu]") %></h3>
<p><asp:Label id="Message" runat="server" /></p>
<p><asp:Button id="Update1" runat="server" OnClick="Basics_Update" /></p>
<input type="hidden" name="b_id" value="<%: DataBinder.Eval(UR, "[b_id]") %>">
<table>
<tr><td>Path</td><td><input name="b_path" value="<%: DataBinder.Eval(UR, "[b_path]") %>"></td></tr>
<tr><td>Style sheet</td><td><input name="b_cssfile" value="<%: DataBinder.Eval(UR, "[b_cssfile]") %>"></td></tr>
<tr><td>Table colour</td><td><input name="b_tablebgcolor" value="<%: DataBinder.Eval(UR, "[b_tablebgcolor]") %>"></td></tr>
<tr><td>Cell colour</td><td><input name="b_altcellbg" value="<%: DataBinder.Eval(UR, "[b_altcellbg]") %>"></td></tr>
<tr><td>Table width</td><td><input name="b_tablewidth" value="<%: str_b_tablewidth %>">
 <input type="radio" name="break" value=""<%= FenriTo.Markup.Checked(r_break, "yyy") %>>no break <input type="radio" name="break" value="#bm"<%= FenriTo.Markup.Checked(r_break, "#bm") %>>break middle <input type="radio" name="break" value="#bt"<%= FenriTo.Markup.Checked(r_break, "#bt") %>>break top<br>
 <input type="radio" name="extra" value=""<%= FenriTo.Markup.Checked(r_align, "xx") %>>left <input type="radio" name="extra" value="#c"<%= FenriTo.Markup.Checked(r_align, "#c") %>>centre <input type="radio" name="extra" value="#r"<%= FenriTo.Markup.Checked(r_align, "#r") %>>right
 <input type="checkbox" name="reverse" value="#re"<%= FenriTo.Markup.Checked(str_reverse, "True") %>>reverse</td></tr>
<tr><td>Cell spacing</td><td><input name="b_cellspacing" value="<%: DataBinder.Eval(UR, "[b_cellspacing]") %>"></td></tr>
<tr><td>Cell padding</td><td><input name="b_cellpadding" value="<%: DataBinder.Eval(UR, "[b_cellpadding]") %>"></td></tr>
<tr><td>Row height</td><td><input name="b_rowheight" value="<%: DataBinder.Eval(UR, "[b_rowheight]") %>"></td></tr>
<tr><td>Tree space</td><td><input name="b_treespace" value="<%: DataBinder.Eval(UR, "[b_treespace]") %>"></td></tr>
<tr><td>Show images</td><td><select name="b_showimages"><option>False</option><option<%= FenriTo.Markup.Checked(DataBinder.Eval(UR, "[b_showimages]"), "True", "selected") %>>True</option></select></td></tr>
<tr><td>Image width</td><td><input name="b_imagewidth" value="<%: DataBinder.Eval(UR, "[b_imagewidth]") %>"></td></tr>
<tr><td>Image height</td><td><input name="b_imageheight" value="<%: DataBinder.Eval(UR, "[b_imageheight]") %>"></td></tr>
<tr><td>Plus/minus</td><td><select name="b_plusminus"><option>False</option><option<%= FenriTo.Markup.Checked(DataBinder.Eval(UR, "[b_plusminus]"), "True", "selected") %>>True</option></select></td></tr>
<tr><td>Auto menu</td><td><select name="b_automenu"><option>False</option><option<%= FenriTo.Markup.Checked(DataBinder.Eval(UR, "[b_automenu]"), "True", "selected") %>>True</option></select></td></tr>
<tr><td>Auto expand</td><td><select name="b_autoexpand"><option>False</option><option<%= FenriTo.Markup.Checked(DataBinder.Eval(UR, "[b_autoexpand]"), "True", "selected") %>>True</option></select></td></tr>
<tr><td>Query string</td><td><input name="b_querystring" value="<%: str_b_querystring %>"> <input type="checkbox" name="b_link" value="#link"<%= FenriTo.Markup.Checked(str_b_link, "#link") %>>link</td></tr>
<tr><td>Frameset</td><td><select name="b_frameset"><option>False</option><option<%= FenriTo.Markup.Checked(DataBinder.Eval(UR, "[b_frameset]"), "True", "selected") %>>True</option></select></td></tr>
<tr><td>Content frame</td><td><input name="b_contentframe" value="<%: str_b_contentframe %>"> <input type="checkbox" name="p2i" value="#p2i"<%= FenriTo.Markup.Checked(str_p2i, "#p2i") %>>page to iframe</td></tr>
<tr><td>IE DHTML menu</td><td><select name="b_ie_dhtmlmenu"><option>False</option><option<%= FenriTo.Markup.Checked(DataBinder.Eval(UR, "[b_ie_dhtmlmenu]"), "True", "selected") %>>True</option></select>
 <input type="checkbox" name="dhtml_slide" value="1"<%= FenriTo.Markup.Checked(d_slide, "True") %>>slide <input type="checkbox" name="dhtml_align" value="1"<%= FenriTo.Markup.Checked(d_align, "True") %>>align
 <input type="checkbox" name="dhtml_shadow" value="1"<%= FenriTo.Markup.Checked(d_shadow, "True") %>>shadow <input type="checkbox" name="dhtml_mouse" value="1"<%= FenriTo.Markup.Checked(d_mouse, "True") %>>mouse
 <input type="checkbox" name="dhtml_cells" value="1"<%= FenriTo.Markup.Checked(d_cells, "True") %>>cells</td></tr>
<tr><td>All nodes visible</td><td><select name="b_allnodesvisible"><option>False</option><option<%= FenriTo.Markup.Checked(DataBinder.Eval(UR, "[b_allnodesvisible]"), "True", "selected") %>>True</option></select></td></tr>
<tr><td>Reserve</td><td><select name="b_reserve"><option>False</option><option<%= FenriTo.Markup.Checked(DataBinder.Eval(UR, "[b_reserve]"), "True", "selected") %>>True</option></select></td></tr>
<tr><td>Anchor</td><td><input name="b_anchor" value="<%: DataBinder.Eval(UR, "[b_anchor]") %>"></td></tr>
</table>
<p><asp:Button id="Update" runat="server" OnClick="Basics_Update" /></p>
</form>
</body>
</html>
