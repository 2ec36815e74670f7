<%@ Control Inherits="CalveTra.SqlMenu" %>
<%@ Register TagPrefix="utm" Namespace="CalveTra" Assembly="CalveTra" %>
<script type="text/javascript" src="/resserver.aspx?men_name=samplemenu&amp;m_script=CalveTra.menu.js&amp;.MELDENOR-GUID-8d3f2a61-4c0e-4b7a-9f15-6e2c0b9d7a34" ></script>
<utm:MELDENORTreeMenu ID="Menu" MenuID="samplemenu" runat="server" />
