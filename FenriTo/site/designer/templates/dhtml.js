// DHTML script of the tree menu #MENU# (basics: IE DHTML menu), written by the designer (basics,
// remove_cache) from designer/templates/dhtml.js to scripts/#MENU#_dhtml.js; its images lie in
// #PATH#. The menu calls #MENU#KD(nested, level, key) when the mouse comes over a node's link
// (nested 0 for a root, 1 below; level its depth): the node is lit with the class Active, and the
// node lit before goes back to its own class.
var #MENU#Lit = null;
function #MENU#KD(nested, level, key) {
  var a = document.getElementById(key);
  if (#MENU#Lit && #MENU#Lit != a) #MENU#Lit.className = #MENU#Lit.ownClass;
  if (a && a != #MENU#Lit) {
    a.ownClass = a.className;
    a.className = 'Active';
  }
  #MENU#Lit = a;
}
