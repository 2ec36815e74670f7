// Scripts of the designer's pages, served by designer/resserver.aspx?s_script=designer.js.
// imagelist.aspx: a click on an image shows it in a window of its own size.
function openImage(type, src, width, height, name) {
  window.open(src, 'image', 'width=' + width + ',height=' + height + ',resizable=yes');
}
