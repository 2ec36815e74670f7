<%@ Control %>
<title>Style sheets</title>
<h3>Style sheets</h3>
<p>Lists the style sheets of the menu's styles folder: edit and save one, restore it from its original, make a new style from the template or as a copy, add a style, or delete one.</p>
