// Mouse-over script of a tree menu, served by CalveTra.ResServer, which writes the menu's name, encoded as a
// script string, in the place of each marker. A node's image has the ID <menu><key>i; the menu's calls pass <key>i and image names
// under the menu's m_i/ folder.
window['#MENU#Img'] = function (id) {
  var img = document.getElementById('#MENU#' + id);
  if (img && !img.first) img.first = img.getAttribute('src');
  return img;
};
// Over: the over image, from the folder of the node's image.
window['#MENU#US'] = function (id, over) {
  var img = window['#MENU#Img'](id);
  if (!img) return;
  var at = img.first.lastIndexOf('m_i/');
  img.src = (at < 0 ? '' : img.first.substring(0, at + 4)) + over;
};
// Out: back to the image the node was drawn with, its plain or its expanded one.
window['#MENU#UR'] = function (id) {
  var img = window['#MENU#Img'](id);
  if (img) img.src = img.first;
};
