<%@ Page Inherits="FenriTo.remove_cache" %>
<html>
<head><title>Menu cache and scripts</title></head>
<body>
<form runat="server">
<h3><asp:Label id="cacheheader" runat="server" /></h3>
<asp:PlaceHolder id="desc" runat="server" />
<asp:PlaceHolder id="refcache" runat="server" Visible="false">
<p><asp:Button id="submit" runat="server" OnClick="RefreshCache" /> <asp:Button id="submit1" runat="server" OnClick="GUID_Update" /></p>
</asp:PlaceHolder>
<asp:PlaceHolder id="writescripts" runat="server" Visible="false">
<p><asp:Button id="submit2" runat="server" OnClick="PreImages" /></p>
</asp:PlaceHolder>
<asp:PlaceHolder id="cacheerr" runat="server" Visible="false"><p><asp:Label id="Msg" runat="server" /></p></asp:PlaceHolder>
</form>
</body>
</html>
