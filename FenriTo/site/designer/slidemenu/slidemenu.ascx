<%@ Control Inherits="FenriTo.slidemenu" %>
<asp:HyperLink id="new_menu" runat="server" Target="content" /><br>
<asp:HyperLink id="open_menu" runat="server" NavigateUrl="../basics_select.aspx" Target="content" /><br>
<asp:HyperLink id="open_basics" runat="server" NavigateUrl="../basics.aspx" Target="content" /><br>
<asp:HyperLink id="edit_menu" runat="server" NavigateUrl="../db_schema.aspx" Target="content" /><br>
<asp:HyperLink id="edit_basics" runat="server" NavigateUrl="../basics_select.aspx" Target="content" /><br>
<asp:HyperLink id="copy_menu" runat="server" Target="content" /><br>
<asp:HyperLink id="ref_cache" runat="server" NavigateUrl="../remove_cache.aspx?action=refcache" Target="content" /><br>
<asp:HyperLink id="write_control" runat="server" Target="content" /><br>
<asp:HyperLink id="write_java" runat="server" NavigateUrl="../remove_cache.aspx?action=writescripts" Target="content" /><br>
<asp:HyperLink id="show_control" runat="server" NavigateUrl="../show_ascx.aspx" Target="content" /><br>
<asp:HyperLink id="open_css" runat="server" NavigateUrl="../csslist_designer.aspx" Target="content" /><br>
<asp:HyperLink id="open_image" runat="server" NavigateUrl="../imagelist.aspx" Target="content" /><br>
<asp:HyperLink id="web_config" runat="server" NavigateUrl="../lic_data.aspx?action=config" Target="content" /><br>
<asp:HyperLink id="check_license" runat="server" NavigateUrl="../lic_data.aspx?action=lic" Target="content" /><br>
<asp:HyperLink id="open_help" runat="server" NavigateUrl="../header.aspx?action=help" Target="header" /><br>
<asp:HyperLink id="open_quick" runat="server" NavigateUrl="../header.aspx?action=quick" Target="header" /><br>
<asp:HyperLink id="open_meldenor" runat="server" NavigateUrl="http://de.vendor.example/" Target="_blank" />
