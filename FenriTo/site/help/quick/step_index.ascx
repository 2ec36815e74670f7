<%@ Control Inherits="FenriTo.step_index" %>
<h3>Step by step</h3>
<asp:Label id="lbl1" runat="server" />
