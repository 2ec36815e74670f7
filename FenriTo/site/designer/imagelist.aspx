<%@ Page Inherits="FenriTo.imagelist" %>
<html>
<head><title>Images</title><link rel="stylesheet" type="text/css" href="resserver.aspx?s_css=designer.css">
<script type="text/javascript" src="resserver.aspx?s_script=designer.js"></script></head>
<body>
<form runat="server" enctype="multipart/form-data">
<asp:DataList id="Folders" runat="server"><ItemTemplate><%# Container.DataItem %></ItemTemplate></asp:DataList>
<p><input type="file" name="upload"> <input type="submit" id="CmdUpload" runat="server" onserverclick="UploadFile"></p>
<asp:DataList id="dlPictures" runat="server" Width="100%"><ItemTemplate><%# Container.DataItem %></ItemTemplate></asp:DataList>
</form>
</body>
</html>
