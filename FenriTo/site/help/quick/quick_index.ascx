<%@ Control Inherits="FenriTo.quick_index" %>
<h3>Quick help</h3>
<asp:Label id="lbl1" runat="server" />
