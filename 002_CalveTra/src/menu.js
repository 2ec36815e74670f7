// Mouse-over script of the tree menu #MENU#, served by CalveTra.ResServer, which writes the menu's name
// in the place of the marker. A node's image has the ID #MENU#<key>i; the menu's calls pass <key>i and image names
// under the menu's m_i/ folder.
function #MENU#Img(id) {
  var img = document.getElementById('#MENU#' + id);
  if (img && !img.first) img.first = img.getAttribute('src');
  return img;
}
// Over: the over image, from the folder of the node's image.
function #MENU#US(id, over) {
  var img = #MENU#Img(id);
  if (!img) return;
  var at = img.first.lastIndexOf('m_i/');
  img.src = (at < 0 ? '' : img.first.substring(0, at + 4)) + over;
}
// Out: back to the image the node was drawn with, its plain or its expanded one.
function #MENU#UR(id) {
  var img = #MENU#Img(id);
  if (img) img.src = img.first;
}
