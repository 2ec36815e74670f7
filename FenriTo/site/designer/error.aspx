<%@ Page Inherits="FenriTo._error" ValidateRequest="false" %>
<html>
<head><title>Error</title></head>
<body>
<asp:PlaceHolder id="sess" runat="server" Visible="false">Your session has ended. Please reopen the designer.</asp:PlaceHolder>
<asp:PlaceHolder id="er1" runat="server" Visible="false"><asp:Label id="errMess1" runat="server" /></asp:PlaceHolder>
<asp:PlaceHolder id="er" runat="server" Visible="false"><asp:Label id="errMess" runat="server" /></asp:PlaceHolder>
</body>
</html>
