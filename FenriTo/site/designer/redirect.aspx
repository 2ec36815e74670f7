<%@ Page Inherits="FenriTo.redirect" %>
<html>
<head><title>Colour</title></head>
<body>
<img src="<%= picker %>" alt="Colour picker">
</body>
</html>
