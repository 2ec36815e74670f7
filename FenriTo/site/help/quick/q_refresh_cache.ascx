<%@ Control %>
<title>Refresh the cache</title>
<h3>Refresh the cache</h3>
<p>The menu's pages keep its nodes in the web server's cache. Refresh the cache after a change, so that they show the menu as it is in the database.</p>
