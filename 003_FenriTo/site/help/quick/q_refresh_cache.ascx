<%@ Control %>
<p>A menu's control keeps its basics and nodes in the web server's cache, so that changes made in
the designer show on the site only once the cache is refreshed. <strong>Refresh cache</strong>
removes the menu's entries from the cache. <strong>Write new GUID</strong> gives the script link
in the menu's control file a new GUID, so that browsers load the menu's script again.</p>
