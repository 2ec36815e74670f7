<%@ Control %>
<title>Overview</title>
<h3>Menu Designer</h3>
<p>The designer keeps tree menus in a database: open a menu, set its basics, add and sort its nodes,
pick their style sheets and images, then write the menu's user control and scripts.</p>
<p>The <a href="quick/index.aspx?quick=quick_index">quick help</a> explains each page,
<a href="quick/index.aspx?quick=step_index">step by step</a> the usual tasks.</p>
