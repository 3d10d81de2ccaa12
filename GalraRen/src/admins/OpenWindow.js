// Opens the link manager for the page whose id is given; the link that calls it goes nowhere.
function OpenWindow(id) {
	window.open('linkmgr.aspx?ID=' + id, 'LinkManager', 'width=700,height=500,resizable=yes,scrollbars=yes');
	return false;
}
