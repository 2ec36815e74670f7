<%@ Page Inherits="FenriTo.content" %>
<html>
<head><title>Node</title><script type="text/javascript" src="frames.js"></script></head>
<body>
<form runat="server">
<h3>Node <%: DataBinder.Eval(UR, "[m_text]") %> (<%: DataBinder.Eval(UR, "[m_child]") %>, <%= strCheck %> children)</h3>
<p><a href="child_insert.aspx">Insert child node</a> | <a href="child_insert_power.aspx">Insert child nodes</a></p>
<input type="hidden" name="m_id" value="<%: DataBinder.Eval(UR, "[m_id]") %>">
<input type="hidden" name="m_sort" value="<%: DataBinder.Eval(UR, "[m_sort]") %>">
<input type="hidden" name="strnode" value="<%: DataBinder.Eval(UR, "[m_child]") %>">
<input type="hidden" name="strparent" value="<%: DataBinder.Eval(UR, "[m_parent]") %>">
<p><asp:Button id="Up" runat="server" OnClick="Sort_Up" /> <asp:Button id="Down" runat="server" OnClick="Sort_Down" />
<asp:Button id="Sort" runat="server" OnClick="SetSort" /> <asp:Button id="DelS" runat="server" OnClick="DelSort" />
<asp:Button id="OneDropTab" runat="server" OnClick="OneDrop_Table" /> <asp:Button id="DropTab" runat="server" Visible="false" OnClick="Drop_Node" /> <asp:Button id="DropCancel" runat="server" Visible="false" OnClick="Orig_Buttons" /></p>
<asp:Label id="strErr" runat="server" />
<table>
<tr><td>Text</td><td><input name="m_text" size="40" value="<%: DataBinder.Eval(UR, "[m_text]") %>"></td></tr>
<tr><td>Index id</td><td><input name="m_indexid" value="<%: DataBinder.Eval(UR, "[m_indexid]") %>"></td></tr>
<tr><td>Image</td><td><input name="m_image" value="<%: DataBinder.Eval(UR, "[m_image]") %>">
 <asp:Button id="imagelevel" runat="server" CommandName="imagelevel" OnCommand="Col_Level" /> <asp:Button id="imagelevel_p" runat="server" CommandName="parent_image" OnCommand="Image_Level" /> <asp:Button id="imagelevel_c" runat="server" CommandName="child_image" OnCommand="Image_Level" /></td></tr>
<tr><td>Over image</td><td><input name="m_overimage" value="<%: DataBinder.Eval(UR, "[m_overimage]") %>">
 <asp:Button id="overimagelevel" runat="server" CommandName="overimagelevel" OnCommand="Col_Level" /> <asp:Button id="overimagelevel_p" runat="server" CommandName="parent_overimage" OnCommand="Image_Level" /> <asp:Button id="overimagelevel_c" runat="server" CommandName="child_overimage" OnCommand="Image_Level" /></td></tr>
<tr><td>Expanded image</td><td><input name="m_eximage" value="<%: DataBinder.Eval(UR, "[m_eximage]") %>">
 <asp:Button id="eximagelevel" runat="server" CommandName="eximagelevel" OnCommand="Col_Level" /> <asp:Button id="eximagelevel_p" runat="server" CommandName="parent_eximage" OnCommand="Image_Level" /> <asp:Button id="eximagelevel_c" runat="server" CommandName="child_eximage" OnCommand="Image_Level" /></td></tr>
<tr><td>URL</td><td><input name="m_url" value="<%: DataBinder.Eval(UR, "[m_url]") %>">
 <asp:Button id="childall" runat="server" CommandName="childall" OnCommand="Col_All" /> <asp:Button id="childlevel" runat="server" CommandName="childlevel" OnCommand="Col_Level" /></td></tr>
<tr><td>Parent URL (#spacer: none)</td><td><input name="m_exurl" value="<%: DataBinder.Eval(UR, "[m_exurl]") %>">
 <asp:Button id="parentall" runat="server" CommandName="parentall" OnCommand="Col_All" /> <asp:Button id="parentlevel" runat="server" CommandName="parentlevel" OnCommand="Col_Level" /></td></tr>
<tr><td>Target</td><td><input name="m_target" value="<%: DataBinder.Eval(UR, "[m_target]") %>"></td></tr>
<tr><td>Tooltip</td><td><input name="m_tooltip" value="<%: str_m_tooltip %>">
 <asp:PlaceHolder id="ts_align" runat="server" Visible="false"><input type="checkbox" name="m_ts_align" value="#inn"<%= FenriTo.Markup.Checked(str_ts_align, "#inn") %>>inside</asp:PlaceHolder></td></tr>
<tr><td>Background</td><td><input name="m_bg" value="<%: str_mbg %>"> <asp:PlaceHolder id="p_mbga" runat="server" Visible="false"><input name="m_bga" value="<%: str_mbga %>"></asp:PlaceHolder>
 <asp:Button id="bgall" runat="server" CommandName="bgall" OnCommand="Col_All" /> <asp:Button id="bglevel" runat="server" CommandName="bglevel" OnCommand="Col_Level" /></td></tr>
<tr><td>Expanded background</td><td><input name="m_exbg" value="<%: str_exmbg %>"> <asp:PlaceHolder id="p_exmbga" runat="server" Visible="false"><input name="m_exbga" value="<%: str_exmbga %>"></asp:PlaceHolder>
 <asp:Button id="exbgall" runat="server" CommandName="exbgall" OnCommand="Col_All" /> <asp:Button id="exbglevel" runat="server" CommandName="exbglevel" OnCommand="Col_Level" /></td></tr>
<tr><td>Mouse-over background</td><td><input name="m_bgmover" value="<%: str_ovmbg %>"> <asp:PlaceHolder id="p_ovmbga" runat="server" Visible="false"><input name="m_ovbga" value="<%: str_ovmbga %>"></asp:PlaceHolder>
 <asp:Button id="bgmoverall" runat="server" CommandName="bgmoverall" OnCommand="Col_All" /> <asp:Button id="bgmoverlevel" runat="server" CommandName="bgmoverlevel" OnCommand="Col_Level" /></td></tr>
<tr><td>CSS class</td><td><input name="m_css" value="<%: DataBinder.Eval(UR, "[m_css]") %>">
 <asp:Button id="cssall" runat="server" CommandName="cssall" OnCommand="Col_All" /> <asp:Button id="csslevel" runat="server" CommandName="csslevel" OnCommand="Col_Level" /></td></tr>
<tr><td>Cell CSS class</td><td><input name="m_csstd" value="<%: DataBinder.Eval(UR, "[m_csstd]") %>">
 <asp:Button id="csstdall" runat="server" CommandName="csstdall" OnCommand="Col_All" /> <asp:Button id="csstdlevel" runat="server" CommandName="csstdlevel" OnCommand="Col_Level" /></td></tr>
<tr><td>Link with query string</td><td><input type="checkbox" name="m_urlstring" value="true"<%= FenriTo.Markup.Checked(DataBinder.Eval(UR, "[m_urlstring]"), "true") %>>
 <asp:Button id="urlstrall" runat="server" CommandName="urlstrall" OnCommand="Col_All" /> <asp:Button id="urlstrlevel" runat="server" CommandName="urlstrlevel" OnCommand="Col_Level" /></td></tr>
<tr><td>Text size</td><td><input name="m_ts" value="<%: DataBinder.Eval(UR, "[m_ts]") %>">
 <asp:Button id="tsall" runat="server" CommandName="tsall" OnCommand="Col_All" /> <asp:Button id="tslevel" runat="server" CommandName="tslevel" OnCommand="Col_Level" /></td></tr>
<tr><td>Row height</td><td><input name="m_rh" value="<%: DataBinder.Eval(UR, "[m_rh]") %>">
 <asp:Button id="rhall" runat="server" CommandName="rhall" OnCommand="Col_All" /> <asp:Button id="rhlevel" runat="server" CommandName="rhlevel" OnCommand="Col_Level" /></td></tr>
<tr><td>Member</td><td><input name="m_member" value="<%: DataBinder.Eval(UR, "[m_member]") %>"> <asp:Button id="Mem" runat="server" OnClick="GoMember" /></td></tr>
</table>
<p><asp:Button id="update" runat="server" OnClick="Menu_Update" /></p>
</form>
</body>
</html>
