<%@ Control %>
<title>Images</title>
<h3>Images</h3>
<p>Lists the image folders of the menu's m_i folder and their images: upload an image into the open folder, or delete one.</p>
