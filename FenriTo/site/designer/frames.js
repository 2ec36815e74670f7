// Frame navigation for the pages in default.aspx's frames: loads url into the frame of that name.
function content(url) { parent.content.location.href = url; }
function menu(url) { parent.menu.location.href = url; }
function header(url) { parent.header.location.href = url; }
function quick(url) { parent.quick.location.href = url; }
