<%@ Control %>
<title>Add the nodes</title>
<h3>Add the nodes</h3>
<p>Open the menu, add its root nodes, then the child nodes under them, and sort them.</p>
