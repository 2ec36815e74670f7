<%@ Page %>
<html>
<head><title>Help</title><link rel="stylesheet" type="text/css" href="../designer/resserver.aspx?s_css=designer.css"></head>
<body>
<p><img src="../designer/resserver.aspx?s_img=logo.gif" alt="Menu Designer"></p>
<p><a href="index.aspx?help=overview" target="content">Overview</a><br>
<a href="quick/index.aspx?quick=quick_index" target="content">Quick help</a><br>
<a href="quick/index.aspx?quick=step_index" target="content">Step by step</a><br>
<a href="../designer/login_ok.aspx" target="menu">Back to the designer</a></p>
</body>
</html>
