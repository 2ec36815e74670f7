<%@ Control %>
<title>Write the menu scripts</title>
<h3>Write the menu scripts</h3>
<p>Writes the menu's scripts default.js and dhtml.js from the designer's templates into the scripts folder; upload them with the menu.</p>
