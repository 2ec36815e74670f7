<%@ Control %>
<p><strong>Write scripts</strong> writes the menu's scripts <em>scripts/&lt;menu&gt;_default.js</em>
(images and mouse-over) and <em>scripts/&lt;menu&gt;_dhtml.js</em> (DHTML menu) from the
designer's templates, with the menu's name, its images folder and the images its nodes use.
Upload them to your web server after a change of the menu's images.</p>
