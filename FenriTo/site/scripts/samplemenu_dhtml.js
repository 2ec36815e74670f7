// DHTML script of the tree menu samplemenu (basics: IE DHTML menu), written by the designer (basics,
// remove_cache) from designer/templates/dhtml.js to scripts/samplemenu_dhtml.js; its images lie in
// /samplemenu/m_i/. The menu calls samplemenuKD(nested, level, key) when the mouse comes over a node's link
// (nested 0 for a root, 1 below; level its depth): the node is lit with the class Active, and the
// node lit before goes back to its own class.
var samplemenuLit = null;
function samplemenuKD(nested, level, key) {
  var a = document.getElementById(key);
  if (samplemenuLit && samplemenuLit != a) samplemenuLit.className = samplemenuLit.ownClass;
  if (a && a != samplemenuLit) {
    a.ownClass = a.className;
    a.className = 'Active';
  }
  samplemenuLit = a;
}
