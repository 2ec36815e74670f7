<%@ Control %>
<title>Publish the menu</title>
<h3>Publish the menu</h3>
<p>Refresh the cache, write the menu's scripts and its user control, and upload them with the menu's styles and images.</p>
