<%@ Page Inherits="FenriTo.index" %>
<html>
<head>
<title>Menu Designer</title>
<script type="text/javascript">
// The frame pages call these as parent.QuickUp(query) and parent.QuickDown(): show or hide the quick help frame.
function QuickUp(q) { document.getElementById('quick').style.display = ''; quick.location.href = '../help/quick/index.aspx' + q; }
function QuickDown() { document.getElementById('quick').style.display = 'none'; }
</script>
</head>
<body>
<asp:Label id="ErrMess" runat="server" />
<div id="devtable" runat="server">
<table width="<%= str_width %>" cellspacing="0" cellpadding="0">
<tr><td colspan="2"><iframe name="header" src="header.aspx" width="100%" height="70" frameborder="0"></iframe></td></tr>
<tr><td width="200" valign="top"><iframe name="menu" src="start_menu.aspx" width="200" height="<%= IframeHeight %>" frameborder="0"></iframe></td>
<td valign="top"><iframe name="content" src="start_content.aspx" width="100%" height="<%= IframeHeight %>" frameborder="0"></iframe>
<iframe name="quick" id="quick" width="100%" height="<%= IframeHeight %>" frameborder="0" style="display:none"></iframe></td></tr>
</table>
</div>
</body>
</html>
