// Menu script of the tree menu samplemenu, written by the designer (basics, remove_cache) from
// designer/templates/default.js to scripts/samplemenu_default.js. The menu's images lie in /samplemenu/m_i/;
// the list names each image a node uses, loaded ahead so that a mouse-over shows at once.
// A node's image has the ID samplemenu<key>i; the menu calls samplemenuUS/samplemenuOV over it and
// samplemenuUR/samplemenuOT when the mouse leaves, with <key>i and image names.
var samplemenuPath = '/samplemenu/m_i/';
var samplemenuPreload = new Array();
for (var samplemenuI = 0; samplemenuI < samplemenuPreload.length; samplemenuI++) {
  var samplemenuImg = new Image();
  samplemenuImg.src = samplemenuPath + samplemenuPreload[samplemenuI];
}
// The node's image, keeping the image it was drawn with (plain or expanded).
function samplemenuNode(id) {
  var img = document.getElementById('samplemenu' + id);
  if (img && !img.first) img.first = img.getAttribute('src');
  return img;
}
// Over: the over image.
function samplemenuUS(id, over) {
  var img = samplemenuNode(id);
  if (img && over) img.src = samplemenuPath + over;
}
// Out: back to the image the node was drawn with.
function samplemenuUR(id) {
  var img = samplemenuNode(id);
  if (img) img.src = img.first;
}
function samplemenuOV(id, over) { samplemenuUS(id, over); }
function samplemenuOT(id) { samplemenuUR(id); }
