<%@ Page Inherits="FenriTo.lic_data" ValidateRequest="false" %>
<html>
<head><title>Licence data</title></head>
<body>
<form runat="server">
<asp:PlaceHolder id="licph" runat="server" Visible="false">
<p><asp:Label id="lbllocal" runat="server" /></p>
<p><asp:Label id="lblremote" runat="server" /></p>
</asp:PlaceHolder>
<asp:PlaceHolder id="startph" runat="server" Visible="false">
<p><strong>web.config</strong></p>
<asp:TextBox id="webconfig" runat="server" TextMode="MultiLine" Rows="30" Columns="100" /><br>
<asp:LinkButton id="ConfigSave" runat="server" OnClick="ConfigSave_Click" />
</asp:PlaceHolder>
</form>
</body>
</html>
