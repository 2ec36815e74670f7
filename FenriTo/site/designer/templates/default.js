// Menu script of the tree menu #MENU#, written by the designer (basics, remove_cache) from
// designer/templates/default.js to scripts/#MENU#_default.js. The menu's images lie in #PATH#;
// the list names each image a node uses, loaded ahead so that a mouse-over shows at once.
// A node's image has the ID #MENU#<key>i; the menu calls #MENU#US/#MENU#OV over it and
// #MENU#UR/#MENU#OT when the mouse leaves, with <key>i and image names.
var #MENU#Path = '#PATH#';
var #MENU#Preload = new Array(#PRELOAD#);
for (var #MENU#I = 0; #MENU#I < #MENU#Preload.length; #MENU#I++) {
  var #MENU#Img = new Image();
  #MENU#Img.src = #MENU#Path + #MENU#Preload[#MENU#I];
}
// The node's image, keeping the image it was drawn with (plain or expanded).
function #MENU#Node(id) {
  var img = document.getElementById('#MENU#' + id);
  if (img && !img.first) img.first = img.getAttribute('src');
  return img;
}
// Over: the over image.
function #MENU#US(id, over) {
  var img = #MENU#Node(id);
  if (img && over) img.src = #MENU#Path + over;
}
// Out: back to the image the node was drawn with.
function #MENU#UR(id) {
  var img = #MENU#Node(id);
  if (img) img.src = img.first;
}
function #MENU#OV(id, over) { #MENU#US(id, over); }
function #MENU#OT(id) { #MENU#UR(id); }
