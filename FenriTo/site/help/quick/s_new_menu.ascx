<%@ Control %>
<title>Make a new menu</title>
<h3>Make a new menu</h3>
<p>Open New menu, give the menu a name and a path, then set its basics.</p>
