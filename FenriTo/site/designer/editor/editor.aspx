<%@ Page Inherits="FenriTo.editor" %>
<html>
<head><title>Editor</title></head>
<body>
<textarea name="str_css" rows="20" cols="80"><%: _st %></textarea>
</body>
</html>
