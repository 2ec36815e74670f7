<%@ Page Inherits="FenriTo.start_content" %>
<html>
<head><title>Menu Designer</title></head>
<body>
<h3>Menu Designer</h3>
<p>Log in on the left, then open a menu.</p>
</body>
</html>
