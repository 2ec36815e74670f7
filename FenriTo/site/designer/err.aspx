<%@ Page Inherits="FenriTo.err" %>
<html>
<head><title>Not logged in</title></head>
<body>
<p>You are not logged in. Please log in on the left.</p>
</body>
</html>
