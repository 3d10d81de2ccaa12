/*
 * Builds the browser-side JScript that drives the rich-text editor and registers it with the page
 * as three script blocks. The first block, keyed "clientScript", is built once per page and holds
 * state that every editor on the page shares: actEditor, sel, rng, isHTMLMode, GuidelinesOn,
 * oPopup and colorType. It also holds the command, dialog, table and guideline functions, all of
 * which act on whichever editor actEditor names. The second block is keyed by the control's
 * ClientID, and its names carry the ClientID or EditorDIV.ClientID prefix so that several editors
 * can sit on one page; it holds undo history, mode switching, color and table popups, and a timer
 * that copies the content into form fields. The third block adds doCleanCode, which cmdExec's
 * WordPaste case uses. Selection order matters: cmdExec or GetSelectedTag must store rng before
 * the dialog OK handlers or InsertHtmlElement use it.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Design;
using System.ComponentModel.Design;

namespace EasyWebEditorControl {
	public partial class EasyWebEdit : WebControl, INamingContainer	
	{
		/// <summary>
		/// Server property values such as GuidelinesOn, DesignStyle, the colors, image URLs and
		/// menu sizes are written into the script text as literals here. Changing them in the
		/// browser therefore has no effect on the generated functions. Each block is built as one
		/// string and handed to Page.RegisterClientScriptBlock.
		/// </summary>
		private void AddClientScript() {
			string ClientScript = "";
	
		
	    // The shared block is built only when no block with the key "clientScript" is registered
	    // yet. When a page has several editors, the first one to get here sets the starting
	    // GuidelinesOn and actEditor for all of them.
	    if(! Page.IsClientScriptBlockRegistered("clientScript"))
			{
		    ClientScript += "<script language=\"jscript\">\n";
				// The server flag is written as a JS literal. toggleGuidelines,
				// applyGuidelinesIfNeeded and copyHTML all read and flip this one page-wide
				// variable.
				if (GuidelinesOn)
					ClientScript += "var GuidelinesOn = true;\n";
				else
					ClientScript += "var GuidelinesOn = false;\n";
				// This page-wide flag is checked by cmdExec, toggleGuidelines,
				// applyGuidelinesIfNeeded and the popup functions. setMode in the per-instance
				// block sets it together with the instance's own isHTMLMode flag.
				ClientScript += "var isHTMLMode=false;\n";
				// sel and rng keep the last selection and text range, captured by cmdExec,
				// InsertBR or GetSelectedTag. The dialog OK handlers read rng later, so they act
				// on the range that was stored when their dialog was opened.
				ClientScript += "var sel=null;";
				ClientScript += "var rng=null;";
		    // The table menu and the color menu share one popup object, so showing either one
		    // replaces the other's content. HideTableMenu and doColor both close it.
		    ClientScript += "var oPopup = window.createPopup();\n"; 
				// 0 selects the foreground color and 1 the background. Color sets this value and
				// doColor reads it to choose between ForeColor and BackColor.
				ClientScript += "var colorType = 0;\n";
				// This is the id of the editor div that all shared functions act on. Dialog fields
				// and buttons are found by adding a suffix to it, for example actEditor + 'rows'
				// or actEditor + 'InsertTableBtn'.
				ClientScript += "var actEditor = '" + EditorDIV.ClientID + "';\n";
		    ClientScript += "\n";

				// Calling setActiveEditor is how another editor on the same page becomes the
				// target of the shared functions.
				ClientScript += "function setActiveEditor(editor_id){\n";
				ClientScript += " actEditor = editor_id;\n";
				ClientScript += "}\n";
 

		    // Opens a fixed external page in a new resizable window of set size.
		    ClientScript += "function about(){\n";
		    ClientScript += "\twindow.open('http://www.editor-vendor.example','','width=570,height=480,left=100,top=100,resizable=yes,scrollbars=yes');\n";
		    ClientScript += "}\n";

				// Writes the active editor's innerHTML into a pre block in a new window. The
				// window has a Print button, which first changes the options block's display (the
				// value is built with String.fromCharCode) and then calls window.print, and a
				// Close button. close() finishes the written document so it renders.
				ClientScript += "function printHTML()\n";
				ClientScript += "\t{\n";
				ClientScript += "\t  text = document.getElementById(actEditor).innerHTML;\n";
				ClientScript += "\t  winId = window.open('','Preview','menubar=no, status=no, location=no, toolbar=no, scrollbars=yes, resizable=yes');\n";
				ClientScript += "\t  with (winId.document) {\n";
				ClientScript += "\t    write('<body onLoad=\"document.title=window.name;window.focus();\">');\n";
				ClientScript += "\t    write('<div id=options><center><input type=button value=Print onclick=\"options.style.display='+String.fromCharCode(39,78,111,110,101,39)+';window.print()\"><"+"input type=button value=Close onclick=\"window.close()\"><"+"hr></center></div><pre>'+text+'<"+"/pre><"+"/body>');\n";
				ClientScript += "\t    close();\n";
				ClientScript += "\t  }\n";
				ClientScript += "\t}\n";

				// Restores the browser context menu by installing an oncontextmenu handler that
				// returns true.
				ClientScript += "function enableContext()\n";
				ClientScript += "\t{\n";
				ClientScript += "\tdocument.oncontextmenu=new Function(\"return true\");\n";
				ClientScript += "\t}\n";

				ClientScript += "function disableContext()\n";
				ClientScript += "\t{\n";
				ClientScript += "\t}\n";

		    // Central dispatcher for toolbar commands. It returns at once in HTML mode (with an
		    // alert) or when the editor's contentEditable is the string 'false'. Otherwise it
		    // focuses the editor and stores its selection and range in the globals sel and rng
		    // before the switch. The dialog cases and their later OK handlers both depend on that
		    // stored range.
		    ClientScript += "function cmdExec(cmd,opt) \n";
		    ClientScript += "\t{\n";
				ClientScript += "   var elActiveEditor = document.getElementById(actEditor);\n";
				ClientScript += "  \tif (isHTMLMode){alert(\"Please switch to 'Normal' view\");return ;}\n";
				ClientScript += "  \tif (elActiveEditor.contentEditable=='false'){return ;}\n";
				ClientScript += "  \telActiveEditor.focus();\n";
				// The selection is read through the editor element's document.selection, which is
				// the IE selection model. Each later range operation in this script (createRange,
				// pasteHTML, parentElement, item) belongs to that model.
				ClientScript += "\tsel = elActiveEditor.document.selection;";
				ClientScript += "\tif (sel!=null) ";
				ClientScript += "\t{";
				ClientScript += "\t\trng = sel.createRange();";
				ClientScript += "\t}";

				// Named cases open dialogs or run custom steps. Any other cmd goes to the default
				// case and is passed straight to execCommand with opt; for example doColor calls
				// cmdExec('ForeColor', value).
				ClientScript += "  \tswitch (cmd)\n";
				ClientScript += "  \t{\n";
				ClientScript += "  \tcase \"InsertImage\":\n";
				ClientScript += "\t\tShowDialog('ImageDialog');\n";
				ClientScript += "  \t\tbreak;\n";
				ClientScript += "  \tcase \"InsertTable\":\n";
				// Resets the insert-table dialog before showing it: 3 rows, 3 columns, width 100,
				// zero border, padding and spacing, the first entry in each list, and the
				// relative-width radio checked. This stops values from an earlier insert from
				// carrying over.
				ClientScript += "\t\tdocument.getElementById(actEditor+'rows').value = 3;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'columns').value = 3;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'tablewidth').value = '100';\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'alignment').selectedIndex = 0;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'bordersize').value = 0;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'backgroundcolor').selectedIndex = 0;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'bordercolor').selectedIndex = 0;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'cellpadding').value = '0';\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'cellspacing').value = '0';\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'rdoWidthtype').checked = true;\n";
				ClientScript += "\t\tShowDialog('TableDialog');\n";
				ClientScript += "  \t\tbreak;\n";
				ClientScript += "  \tcase \"EditTable\":\n";
				// Finds the TABLE around the stored range and loads its width, height, padding,
				// spacing and border into the edit dialog. The background list entry is matched by
				// upper-cased text through GetSelectedIndexForValue.
				ClientScript += "\t\tvar selectedTable = GetSelectedTagForKnownRange('TABLE',rng)\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'edittablewidth').value = selectedTable.width;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'edittableheight').value = selectedTable.height;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'edittablecellpadding').value = selectedTable.cellPadding;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'edittablecellspacing').value = selectedTable.cellSpacing;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'edittableborder').value = selectedTable.border;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'edittablebackgroundcolor').selectedIndex = GetSelectedIndexForValue(actEditor+'edittablebackgroundcolor', selectedTable.style.backgroundColor.toUpperCase());\n";
				ClientScript += "\t\tShowDialog('EditTableDialog');\n";
				ClientScript += "  \t\tbreak;\n";
				ClientScript += "  \tcase \"EditCell\":\n";
				// Finds the TD around the stored range and fills the cell dialog the same way.
				// Both background color and horizontal alignment are matched against list text in
				// upper case.
				ClientScript += "\t\tvar selectedCell = GetSelectedTagForKnownRange('TD',rng)\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'cellwidth').value = selectedCell.width;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'cellheight').value = selectedCell.height;\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'cellbackgroundcolor').selectedIndex = GetSelectedIndexForValue(actEditor+'cellbackgroundcolor', selectedCell.style.backgroundColor.toUpperCase());\n";
				ClientScript += "\t\tdocument.getElementById(actEditor+'cellhoralignment').selectedIndex = GetSelectedIndexForValue(actEditor+'cellhoralignment', selectedCell.style.textAlign.toUpperCase());\n";
				ClientScript += "\t\tShowDialog('CellDialog');\n";
				ClientScript += "  \t\tbreak;\n";
				// formatBlock passes true as execCommand's second argument, while fontname,
				// fontsize and the default case pass false. After applying the command, each of
				// the three dropdown cases puts its dropdown back on index 0.
				ClientScript += "  \tcase \"formatBlock\":\n";
				ClientScript += "  \t\telActiveEditor.focus()\n";
				ClientScript += "   \telActiveEditor.document.execCommand(cmd,true,opt);  \t\n";
				ClientScript += "  \t\tdocument.getElementById(actEditor+'styleDropDown').selectedIndex = 0;\n";
				ClientScript += "  \t\tbreak;\n";
				ClientScript += "  \tcase \"fontname\":\n";
				ClientScript += "  \t\telActiveEditor.focus()\n";
				ClientScript += "   \telActiveEditor.document.execCommand(cmd,false,opt);  \t\n";
				ClientScript += "  \t\tdocument.getElementById(actEditor+'fontDropDown').selectedIndex = 0;\n";
				ClientScript += "  \t\tbreak;\n";
				ClientScript += "  \tcase \"fontsize\":\n";
				ClientScript += "  \t\telActiveEditor.focus()\n";
				ClientScript += "   \telActiveEditor.document.execCommand(cmd,false,opt);  \t\n";
				ClientScript += "  \t\tdocument.getElementById(actEditor+'fontsizeDropDown').selectedIndex = 0;\n";
				ClientScript += "  \t\tbreak;\n";
				
				// Pastes the clipboard into the element with id myTempArea, which is found by a
				// fixed id rather than through actEditor. The pasted HTML is cleaned by
				// doCleanCode, the area is emptied and hidden again, and the cleaned markup goes
				// in at the range stored above. Guidelines are reapplied so pasted borderless
				// tables get outlines.
				ClientScript += "  \tcase \"WordPaste\":\n";
				ClientScript += "  \t\tvar TempArea = document.getElementById('myTempArea');";

				ClientScript += "  \t\tTempArea.style.visibility='visible';";
				ClientScript += "  \t\tTempArea.focus();";
				ClientScript += "  \t\tTempArea.document.execCommand('SelectAll');";
				ClientScript += "  \t\tTempArea.document.execCommand('Paste');";
				ClientScript += "  \t\tcode = doCleanCode(TempArea.innerHTML);";
				ClientScript += "  \t\tTempArea.innerText='';";
				ClientScript += "  \t\tTempArea.style.visibility='hidden';";
				
				ClientScript += "\t\trng.pasteHTML(code);";
				ClientScript += "  \t\tapplyGuidelinesIfNeeded();\n";
				ClientScript += "  \t\tbreak;\n";
				
				ClientScript += "  \tdefault:\n";
				ClientScript += "  \t\telActiveEditor.focus()\n";
				ClientScript += "   \telActiveEditor.document.execCommand(cmd,false,opt);  \t\n";
				ClientScript += "  \t\tbreak;\n";
				ClientScript += "  \t}\n";
				ClientScript += "  \n";
				ClientScript += "\t}\n";

				// Compares the upper-cased text of each option with listboxValue, which callers
				// also upper-case. The last match wins, and 0 is returned if nothing matches.
				// Example: options None, RED, Blue with value 'BLUE' return 2; the value ''
				// returns 0.
				ClientScript += "function GetSelectedIndexForValue(listboxID, listboxValue){\n";
				ClientScript += "\tvar index = 0;\n";
				ClientScript += "\tvar listbox = document.getElementById(listboxID);\n";
				ClientScript += "\tfor (i = 0; i < listbox.length; i++) {\n";
				ClientScript += "\t\tif (listbox[i].text.toUpperCase() == listboxValue) {index = i};\n";
				ClientScript += "\t}\n";
				ClientScript += "\treturn index;\n";
				ClientScript += "}\n";
				
				// Always reads the selection from the active editor again, because the if (true)
				// branch always runs. It pastes a BR at that range, calls moveEnd with 0 and
				// selects the range so the caret is placed at it, then returns true.
				ClientScript += "function InsertBR(){\n";
				ClientScript += "\tif (true) ";
				ClientScript += "\t{";
				ClientScript += "\t\tvar elActiveEditor = document.getElementById(actEditor);\n";
				ClientScript += "\t\telActiveEditor.focus();";
				ClientScript += "\t\tsel = elActiveEditor.document.selection;";
				ClientScript += "\t\tif (sel!=null) ";
				ClientScript += "\t\t{";
				ClientScript += "\t\t\trng = sel.createRange();";
				ClientScript += "\t\t}";
				ClientScript += "\t}";
				ClientScript += "\trng.pasteHTML('<BR>');";
				ClientScript += "\trng.moveEnd(\"character\",0);";
				ClientScript += "\trng.select();";
				ClientScript += "\treturn true;";
				ClientScript += "\n}\n";

				// Pastes elText at the stored rng and does nothing if no range has been captured
				// yet. The table and image dialog handlers call it after they close their dialog.
				ClientScript += "function InsertHtmlElement(elText){\n";
				ClientScript += "\tif (rng!=null) ";
				ClientScript += "\t{";
				ClientScript += "\t\tvar elActiveEditor = document.getElementById(actEditor);\n";
				ClientScript += "\t\telActiveEditor.focus();";
				ClientScript += "\t\trng.pasteHTML(elText);";
				ClientScript += "  \t\tapplyGuidelinesIfNeeded();\n";
				ClientScript += "\t}";
				ClientScript += "\n}\n";

				// Finds the dialog whose id is actEditor + dlgID. Only an explicit false hides it,
				// so a call with one argument shows it. A shown dialog is positioned relatively
				// and moved up by the editor's height so it overlays the editor; for example,
				// height '300px' gives top '-300px'. A hidden dialog becomes absolute with display
				// none.
				ClientScript += "function ShowDialog(dlgID, showdialog) {\n";
				ClientScript += "var elActiveEditor = document.getElementById(actEditor);\n";
				ClientScript += "var dlgObj = document.getElementById(actEditor+dlgID);\n";
				ClientScript += "var visibility='visible';\n";
				ClientScript += "if(showdialog==false) visibility='hidden';\n";
				ClientScript += "var display='';\n";
				ClientScript += "if(showdialog==false) display='none';\n";
				// The large zIndex keeps the dialog above the editor content it overlays.
				ClientScript += "dlgObj.style.zIndex = 9999999;\n";
				ClientScript += "if(showdialog==false) {dlgObj.style.position = 'absolute'} else {dlgObj.style.position = 'relative'};\n";
				ClientScript += "dlgObj.style.top = '-' + elActiveEditor.style.height;\n";
				ClientScript += "dlgObj.style.left = 150;\n";
				ClientScript += "dlgObj.style.visibility=visibility;\n";
				ClientScript += "dlgObj.style.display=display;\n";
				ClientScript += "}\n";


				// Adds the element's offsetLeft to the offsetLeft of each offsetParent up the
				// chain, then subtracts the body's horizontal scroll. Example: offsets 10, 20 and
				// 5 with scrollLeft 15 give 20. It returns 0 when the id is not found. The popup
				// functions use it to place menus under a toolbar button.
				ClientScript += "function GetRealLeft(elID)\n";
				ClientScript += "{\n";
				ClientScript += "\tvar HScrollPos = document.body.scrollLeft;\n";
				ClientScript += "\tvar el = document.getElementById(elID);\n";

				ClientScript += "\tif (el != null) {\n";
				ClientScript += "\t\tvar xPos = el.offsetLeft;\n";
				ClientScript += "\t\tvar tempEl = el.offsetParent;\n";
				ClientScript += "\t\twhile (tempEl != null) {\n";
				ClientScript += "\t\t\txPos += tempEl.offsetLeft;\n";
				ClientScript += "\t\t\ttempEl = tempEl.offsetParent;\n";
				ClientScript += "\t\t}\n";
				ClientScript += "\t} else {\n";
				ClientScript += "\t\treturn 0;\n";
				ClientScript += "\t}\n";
				ClientScript += "return xPos - HScrollPos;\n";
				ClientScript += "}\n";
				
				// Vertical counterpart of GetRealLeft: it adds offsetTop up the offsetParent
				// chain, subtracts the body's scrollTop, and returns 0 for a missing id.
				ClientScript += "function GetRealTop(elID)\n";
				ClientScript += "{\n";
				ClientScript += "\tvar VScrollPos = document.body.scrollTop;\n";
				ClientScript += "\tvar el = document.getElementById(elID);\n";

				ClientScript += "\tif (el != null) {\n";
				ClientScript += "\t\tvar yPos = el.offsetTop;\n";
				ClientScript += "\t\tvar tempEl = el.offsetParent;\n";
				ClientScript += "\t\twhile (tempEl != null) {\n";
				ClientScript += "\t\t\tyPos += tempEl.offsetTop;\n";
				ClientScript += "\t\t\ttempEl = tempEl.offsetParent;\n";
				ClientScript += "\t\t}\n";
				ClientScript += "\t} else {\n";
				ClientScript += "\t\treturn 0;\n";
				ClientScript += "\t}\n";
				ClientScript += "return yPos - VScrollPos;\n";
				ClientScript += "}\n";
				
				// Closes the shared popup. TableAction calls this first, so picking any table menu
				// item dismisses the menu.
				ClientScript += "function HideTableMenu()\n";
				ClientScript += "{\n";
				ClientScript += "    oPopup.hide();\n";
				ClientScript += "}\n";

				// The hover style is chosen at server time from DesignStyle. The classic style
				// draws a raised 3D edge in system colors; the other style uses a blue border and
				// a light blue background. The button must be a row with two cells: cell 0 takes
				// the left edge and cell 1 the right, so together they form one outline.
				ClientScript += "function button_over(eButton){\n";
				if(DesignStyle == DESIGN_STYLE_CLASSIC) {
				ClientScript += "\teButton.cells(0).style.borderBottom = \"buttonshadow solid 1px\";\n";
				ClientScript += "\teButton.cells(0).style.borderLeft = \"buttonhighlight solid 1px\";\n";
				ClientScript += "\teButton.cells(0).style.borderRight = \"buttonshadow solid 0px\";\n";
				ClientScript += "\teButton.cells(0).style.borderTop = \"buttonhighlight solid 1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderBottom = \"buttonshadow solid 1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderLeft = \"buttonhighlight solid 0px\";\n";
				ClientScript += "\teButton.cells(1).style.borderRight = \"buttonshadow solid 1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderTop = \"buttonhighlight solid 1px\";\n";
				} else{
				ClientScript += "\teButton.cells(0).style.borderLeftWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(0).style.borderRightWidth = \"0px\";\n";
				ClientScript += "\teButton.cells(0).style.borderTopWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(0).style.borderBottomWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(0).style.borderLeftColor = \"rgb(8,36,107)\";\n";
				ClientScript += "\teButton.cells(0).style.borderTopColor = \"rgb(8,36,107)\";\n";
				ClientScript += "\teButton.cells(0).style.borderBottomColor = \"rgb(8,36,107)\";\n";
				ClientScript += "\teButton.cells(1).style.borderLeftWidth = \"0px\";\n";
				ClientScript += "\teButton.cells(1).style.borderRightWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderTopWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderBottomWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderRightColor = \"rgb(8,36,107)\";\n";
				ClientScript += "\teButton.cells(1).style.borderTopColor = \"rgb(8,36,107)\";\n";
				ClientScript += "\teButton.cells(1).style.borderBottomColor = \"rgb(8,36,107)\";\n";
				ClientScript += "\teButton.cells(0).style.backgroundColor = \"rgb(181,190,214)\";\n";
				ClientScript += "\teButton.cells(1).style.backgroundColor = \"rgb(181,190,214)\";\n";
				}
				ClientScript += "}\n";

				// Reverses button_over. Classic buttons go back to threedface borders; the other
				// style goes back to a gray left cell and a white right cell, both with matching
				// borders.
				ClientScript += "function button_out(eButton){\n";
				if(DesignStyle == DESIGN_STYLE_CLASSIC) {
				ClientScript += "\teButton.cells(0).style.borderBottom = \"threedface solid 1px\";\n";
				ClientScript += "\teButton.cells(0).style.borderLeft = \"threedface solid 1px\";\n";
				ClientScript += "\teButton.cells(0).style.borderRight = \"threedface solid 0px\";\n";
				ClientScript += "\teButton.cells(0).style.borderTop = \"threedface solid 1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderBottom = \"threedface solid 1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderLeft = \"threedface solid 0px\";\n";
				ClientScript += "\teButton.cells(1).style.borderRight = \"threedface solid 1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderTop = \"threedface solid 1px\";\n";
				} else{
				ClientScript += "\teButton.cells(0).style.borderLeftWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(0).style.borderRightWidth = \"0px\";\n";
				ClientScript += "\teButton.cells(0).style.borderTopWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(0).style.borderBottomWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(0).style.borderLeftColor = \"rgb(222,219,214)\";\n";
				ClientScript += "\teButton.cells(0).style.borderTopColor = \"rgb(222,219,214)\";\n";
				ClientScript += "\teButton.cells(0).style.borderBottomColor = \"rgb(222,219,214)\";\n";
				ClientScript += "\teButton.cells(1).style.borderLeftWidth = \"0px\";\n";
				ClientScript += "\teButton.cells(1).style.borderRightWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderTopWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderBottomWidth = \"1px\";\n";
				ClientScript += "\teButton.cells(1).style.borderRightColor = \"white\";\n";
				ClientScript += "\teButton.cells(1).style.borderTopColor = \"white\";\n";
				ClientScript += "\teButton.cells(1).style.borderBottomColor = \"white\";\n";
				ClientScript += "\teButton.cells(0).style.backgroundColor = \"rgb(222,219,214)\";\n";
				ClientScript += "\teButton.cells(1).style.backgroundColor = \"white\";\n";
				}
				ClientScript += "\t//eButton.style.borderColor = \"threedface\";\n";
				ClientScript += "}\n";


				// Gives a sunken look by swapping highlight and shadow on the button's own
				// borders. button_up swaps them back to the raised look.
				ClientScript += "function button_down(eButton){\n";
				ClientScript += "\teButton.style.borderBottom = \"buttonhighlight solid 1px\";\n";
				ClientScript += "\teButton.style.borderLeft = \"buttonshadow solid 1px\";\n";
				ClientScript += "\teButton.style.borderRight = \"buttonhighlight solid 1px\";\n";
				ClientScript += "\teButton.style.borderTop = \"buttonshadow solid 1px\";\n";
				ClientScript += "}\n";

				ClientScript += "function button_up(eButton){\n";
				ClientScript += "\teButton.style.borderBottom = \"buttonshadow solid 1px\";\n";
				ClientScript += "\teButton.style.borderLeft = \"buttonhighlight solid 1px\";\n";
				ClientScript += "\teButton.style.borderRight = \"buttonshadow solid 1px\";\n";
				ClientScript += "\teButton.style.borderTop = \"buttonhighlight solid 1px\";\n";
				ClientScript += "\teButton = null; \n";
				ClientScript += "}\n";

				// Entry point for table menu items: it hides the popup, focuses the editor and
				// dispatches by name, and an unknown action does nothing more. ShowInsertTable,
				// ModifyTable and ModifyCell go through cmdExec, which captures the range the
				// dialogs need. The row, column and colspan actions find their cells through
				// GetSelectedTag.
				ClientScript += "function TableAction(action){\n";
				ClientScript += "\tHideTableMenu();\n";
				ClientScript += "\tvar elActiveEditor = document.getElementById(actEditor);\n";
				ClientScript += "  \telActiveEditor.focus()\n";
			  	ClientScript += "  \tswitch (action)\n";
			  	ClientScript += "  \t{\n";
			  	ClientScript += "  \tcase 'ShowInsertTable':\n";
				ClientScript += "\t\tcmdExec('InsertTable') ;\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tcase 'ModifyTable':\n";
				ClientScript += "\t\tcmdExec('EditTable') ;\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tcase 'ModifyCell':\n";
				ClientScript += "\t\tcmdExec('EditCell') ;\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tcase 'InsertColAfter':\n";
				ClientScript += "\t\tinsertColRight();\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tcase 'InsertColBefore':\n";
				ClientScript += "\t\tinsertColLeft();\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tcase 'InsertRowAbove':\n";
				ClientScript += "\t\tinsertRowAbove();\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tcase 'InsertRowBelow':\n";
				ClientScript += "\t\tinsertRowBelow();\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tcase 'DeleteRow':\n";
				ClientScript += "\t\tdeleteRow();\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tcase 'DeleteCol':\n";
				ClientScript += "\t\tdeleteCol();\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tcase 'IncreaseColspan':\n";
				ClientScript += "\t\tincreaseColSpan();\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tcase 'DecreaseColspan':\n";
				ClientScript += "\t\tdecreaseColSpan();\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \tdefault:\n";
			  	ClientScript += "  \t\tbreak;\n";
			  	ClientScript += "  \t}\n";
				ClientScript += "}\n";


				// Preview for the color picker: writes the color element's upper-cased
				// backgroundColor into oBox as text and paints oBox with the same color.
				ClientScript += "function showColor(oBox,oColor) {\n";
				ClientScript += "\toBox.innerHTML = oColor.style.backgroundColor.toUpperCase();\n";
				ClientScript += "\toBox.style.backgroundColor = oColor.style.backgroundColor;\n";
				ClientScript += "}\n";

				// Builds table markup from the dialog values. relativeWidth adds '%' to the width,
				// and the string 'None' for either color leaves that attribute out. Example: rows
				// 2, columns 3, width 100 and relative gives '<TABLE width=100% ...>' followed by
				// two TR rows of three empty TD cells each. The dialog is hidden first, and the
				// markup is then inserted at the stored rng.
				ClientScript += "function onInsertTableButtonClick(bordersize,columns,rows,width,backgroundcolor,bordercolor,cellspacing,cellpadding,alignment,relativeWidth)\n";
				ClientScript += "{\n";
				ClientScript += "if (relativeWidth) width+='%';\n";
				ClientScript += "var tableTag = '';\n";
				ClientScript += "var i, j = 0;\n";
				ClientScript += "tableTag += '<TABLE width=' + width + ' align=' + alignment + ' border=' + bordersize + ' cellspacing=' + cellspacing + ' cellpadding=' + cellpadding;\n";
				ClientScript += "\tif (backgroundcolor!='None') tableTag += ' style=\"BACKGROUND: ' + backgroundcolor + '\"';\t\n";
				ClientScript += "if (bordercolor!='None') tableTag += ' bordercolor=' + bordercolor;\n";
				ClientScript += "tableTag += '>';\n";
				ClientScript += "for (i = 0; i < rows; i++) {\n";
				ClientScript += "\ttableTag += '<TR>';\n";
				ClientScript += "\tfor (j = 0; j < columns; j++) {\n";
				ClientScript += "\t\ttableTag += '<TD></TD>';\n";
				ClientScript += "\t}\n";
				ClientScript += "\ttableTag += '</TR>';\n";
				ClientScript += "}\n";
				ClientScript += "tableTag += '</TABLE>';\n";
				ClientScript += "ShowDialog('TableDialog', false);\n";
				ClientScript += "InsertHtmlElement(tableTag);\n";
				ClientScript += "}\n";

				// Hides the dialog, then writes the new values to the TABLE around the range
				// stored when the dialog opened. 'None' removes the inline background instead of
				// setting it. Guidelines are reapplied because the border may now be 0.
				ClientScript += "function onModifyTableButtonClick(tablewidth,tableheight,cellPadding,cellSpacing,backgroundcolor,border)\n";
				ClientScript += "{\n";
				ClientScript += "ShowDialog('EditTableDialog', false);\n";
				ClientScript += "var selectedTable = GetSelectedTagForKnownRange('TABLE',rng)\n";
				ClientScript += "selectedTable.width = tablewidth;\n";
				ClientScript += "selectedTable.height = tableheight;\n";
				ClientScript += "selectedTable.cellPadding = cellPadding;\n";
				ClientScript += "selectedTable.cellSpacing = cellSpacing;\n";
				ClientScript += "if (backgroundcolor!='None') {\n";
				ClientScript += "\tselectedTable.style.backgroundColor = backgroundcolor;\n";
				ClientScript += "} else {\n";
				ClientScript += "\tselectedTable.style.removeAttribute('backgroundcolor',0);\n";
				ClientScript += "}\n";
				ClientScript += "selectedTable.border = border;\n";
				ClientScript += "applyGuidelinesIfNeeded();\n";
				ClientScript += "}\n";

				// Hides the cell dialog and updates the TD around the stored range. 'None' for
				// background or alignment removes that inline style instead of setting it.
				ClientScript += "function onModifyTableCellButtonClick(cellwidth,cellheight,cellbackgroundcolor,horalignment)\n";
				ClientScript += "{\n";
				ClientScript += "ShowDialog('CellDialog', false);\n";
				ClientScript += "var selectedCell = GetSelectedTagForKnownRange('TD',rng)\n";
				ClientScript += "selectedCell.width = cellwidth;\n";
				ClientScript += "selectedCell.height = cellheight;\n";
				ClientScript += "if (cellbackgroundcolor!='None') {\n";
				ClientScript += "\tselectedCell.style.backgroundColor = cellbackgroundcolor;\n";
				ClientScript += "} else {\n";
				ClientScript += "\tselectedCell.style.removeAttribute('backgroundColor',0) ;\n";
				ClientScript += "}\n";
				ClientScript += "if (horalignment!='None') {\n";
				ClientScript += "\tselectedCell.style.textAlign = horalignment;\n";
				ClientScript += "} else {\n";
				ClientScript += "\tselectedCell.style.removeAttribute('textAlign',0) ;\n";
				ClientScript += "}\n";
				ClientScript += "}\n";



				// Adds src every time, wrapped in the character from String.fromCharCode(39). Each
				// other attribute is added only when its value is neither '' nor undefined, so
				// blank dialog fields produce no attribute. Example: only src and a width of 200
				// give an IMG tag with src and width=200. The tag is then inserted at the stored
				// range.
				ClientScript += "function onInsertImageButtonClick(imgsrc,alttxt,imagewidth,imageheigth,imagehorspace,imagevertspace,imgbordersize,imgalignment)\n";
				ClientScript += "{\n";
				ClientScript += "var imageTag = '<IMG';\n";
				ClientScript += "imageTag += ' src=' + String.fromCharCode(39) + imgsrc + String.fromCharCode(39);\n";
				ClientScript += "if(alttxt!='' && alttxt!=undefined){imageTag += ' alt=\"' + alttxt + '\"'};\n";
				ClientScript += "if(imgbordersize!='' && imgbordersize!=undefined){imageTag += ' border=' + imgbordersize};\n";
				ClientScript += "if(imgalignment!='' && imgalignment!=undefined){imageTag += ' align=' + imgalignment};\n";
				ClientScript += "if(imagewidth!='' && imagewidth!=undefined){imageTag += ' width=' + imagewidth};\n";
				ClientScript += "if(imageheigth!='' && imageheigth!=undefined){imageTag += ' height=' + imageheigth};\n";
				ClientScript += "if(imagehorspace!='' && imagehorspace!=undefined){imageTag += ' hspace=' + imagehorspace};\n";
				ClientScript += "if(imagevertspace!='' && imagevertspace!=undefined){imageTag += ' vspace=' + imagevertspace};\n";
				ClientScript += "imageTag += '>';\n";
				ClientScript += "ShowDialog('ImageDialog', false);\n";
				ClientScript += "InsertHtmlElement(imageTag);\n";
				ClientScript += "}\n";


				// Reads document.selection rather than the editor's document and overwrites the
				// globals sel and rng before searching. Each row and column operation therefore
				// works on the current selection, not on the range stored by cmdExec.
				ClientScript += "function GetSelectedTag(sTagname) {\n";
				ClientScript += "\tsel = document.selection;\n";
				ClientScript += "\trng = sel.createRange();\n";
				ClientScript += "\treturn GetSelectedTagForKnownRange(sTagname, rng);\n";
				ClientScript += "}\n";

				// Starts from the selected control element when sel.type is 'Control', or from the
				// range's parent element otherwise. It then walks up parentElement for at most ten
				// steps and stops on a tagName equal to sTagname, so callers pass upper-case
				// names. Reaching the editor div gives null. It reads the global sel, so sel must
				// be set before the call. If ten steps pass with neither a match nor the editor,
				// the element reached is returned.
				ClientScript += "function GetSelectedTagForKnownRange(sTagname, rng) {\n";
				ClientScript += "\tvar elActiveEditor = document.getElementById(actEditor);\n";
				ClientScript += "\tvar el;\n";
				ClientScript += "\tif (sel.type=='Control') {el = rng.item(0);} else {el = rng.parentElement(); };\n";
				ClientScript += "\tfor (i=0; i<10; i++) {\n";
				ClientScript += "\t\tif (el.tagName != sTagname) {\n";
				ClientScript += "\t\t\tif (el.id == actEditor) {\n";
				ClientScript += "\t\t\t\tel = null;\n"; 
				ClientScript += "\t\t\t} else {\n";
				ClientScript += "\t\t\t\tvar el = el.parentElement;\n";
				ClientScript += "\t\t\t}\n";
				ClientScript += "\t\t\tif (el == null) break;\n";
				ClientScript += "\t\t} else {\n";
				ClientScript += "\t\t\tbreak;\n";
				ClientScript += "\t\t}\n";
				ClientScript += "\t}\n";
				ClientScript += "\treturn el;\n";
				ClientScript += "}\n";

				// These three wrappers each read the selection again through GetSelectedTag and
				// look for the enclosing TABLE, TR or TD.
				ClientScript += "function GetSelectedTable() {\n";
				ClientScript += "\treturn GetSelectedTag('TABLE');\n";
				ClientScript += "}\n";

				ClientScript += "function GetSelectedRecord() {\n";
				ClientScript += "\treturn GetSelectedTag('TR');\n";
				ClientScript += "}\n";

				ClientScript += "function GetSelectedColumn() {\n";
				ClientScript += "\treturn GetSelectedTag('TD');\n";
				ClientScript += "}\n";

				// Adds a row next to the selected row with the same number of cells. 'above'
				// inserts at the row's index and anything else at index + 1. Example: the selected
				// row has index 2 and 4 cells, and 'below' inserts a 4-cell row at index 3.
				// Nothing happens unless both a table and a row are found.
				ClientScript += "function insertRow(position) {\n";
				ClientScript += "\tvar currentTR;\n";
				ClientScript += "\tvar newTR;\n";
				ClientScript += "\tvar newCell;\n";
				ClientScript += "\tvar selectedtable;\n";
				ClientScript += "\tvar selectedrecord;\n";
				ClientScript += "\tvar rowIndex;\n";
				ClientScript += "\tselectedtable = GetSelectedTable();\n";
				ClientScript += "\tif (selectedtable != null) {\n";
				ClientScript += "\t\tselectedrecord = GetSelectedRecord();\n";
				ClientScript += "\t\tif (selectedrecord != null) {\n";
				ClientScript += "\t\t\tcurrentTR = selectedrecord;\n";
				ClientScript += "\t\t\tcols = currentTR.cells.length;\n";
				ClientScript += "\t\t\tif (position=='above') {\n";
				ClientScript += "\t\t\t\trowIndex = currentTR.rowIndex;\n";
				ClientScript += "\t\t\t} else {\n";
				ClientScript += "\t\t\t\trowIndex = currentTR.rowIndex + 1;\n";
				ClientScript += "\t\t\t}\n";
				// A row with no cells still gets one new cell, so the inserted row is never empty.
				ClientScript += "\t\t\tif (cols==0) cols=1;\n";
				ClientScript += "\t\t\tnewTR = selectedtable.insertRow(rowIndex);\n";
				ClientScript += "\t\t\tfor (i=0; i<cols; i++) {\n";
				ClientScript += "\t\t\t\tnewCell = newTR.insertCell();\n";
				ClientScript += "\t\t\t}\n";
				
				ClientScript += "  \t\t\tapplyGuidelinesIfNeeded();\n";
				
				ClientScript += "\t\t}\n";
				ClientScript += "\t}\n";
				ClientScript += "}\n";

				ClientScript += "function insertRowAbove() {\n";
				ClientScript += "\tinsertRow('above');\n";
				ClientScript += "}\n";

				ClientScript += "function insertRowBelow() {\n";
				ClientScript += "\tinsertRow('below');\n";
				ClientScript += "}\n";

				// Removes the row that holds the selection, but only when both the table and the
				// row are found.
				ClientScript += "function deleteRow() {\n";
				ClientScript += "\tvar selectedtable = GetSelectedTable();\n";
				ClientScript += "\tif (selectedtable != null) {\n";
				ClientScript += "\t\tvar selectedrecord = GetSelectedRecord();\n";
				ClientScript += "\t\tif (selectedrecord != null) {\n";
				ClientScript += "\t\t\tselectedtable.deleteRow(selectedrecord.rowIndex);\n";
				ClientScript += "\t\t}\n";
				ClientScript += "\t}\n";
				ClientScript += "}\n";

				// Deletes the cell at the selected cell's cellIndex from each row of the table.
				// Example: cellIndex 2 removes the third cell of every row.
				ClientScript += "function deleteCol() {\n";
				ClientScript += "\tvar selectedtable = GetSelectedTable();\n";
				ClientScript += "\tif (selectedtable!=null) {\n";
				ClientScript += "\t\tvar rows = selectedtable.rows.length;\n";
				ClientScript += "\t\tvar selectedcol = GetSelectedColumn();\n";
				ClientScript += "\t\tif (selectedcol!=null) {\n";
				ClientScript += "\t\t\tvar colnr = selectedcol.cellIndex;\n";
				ClientScript += "\t\t\tfor (i=0; i<rows; i++) {\n";
				ClientScript += "\t\t\t\tselectedtable.rows[i].deleteCell(colnr)\n";
				ClientScript += "\t\t\t}\n";
				ClientScript += "\t\t}\n";
				ClientScript += "\t}\n";
				ClientScript += "}\n";

				// Inserts one cell into each row of the table at the same index. 'right' uses
				// cellIndex + 1 and anything else uses cellIndex. Example: the selected cell has
				// index 1, so 'right' adds a cell at index 2 in every row. It needs the table, the
				// cell and the row all to be found.
				ClientScript += "function insertCol(position) {\n";
				ClientScript += "\tvar newCell;\n";
				ClientScript += "\tvar selectedtable;\n";
				ClientScript += "\tvar selectedcol;\n";
				ClientScript += "\tvar selectedrecord;\n";
				ClientScript += "\tvar colIndex;\n";
				ClientScript += "\tvar rows;\n";
				ClientScript += "\tselectedtable = GetSelectedTable();\n";
				ClientScript += "\tif (selectedtable != null) {\n";
				ClientScript += "\t\tselectedcol = GetSelectedColumn();\n";
				ClientScript += "\t\tif (selectedcol != null) {\n";
				 ClientScript += "\t\t\tselectedrecord = GetSelectedRecord();\n";
				ClientScript += "\t\t\tif (selectedrecord != null) {\n";
				ClientScript += "\t\t\t\tif (position=='right') {\n";
				ClientScript += "\t\t\t\t\tcolIndex = selectedcol.cellIndex + 1;\n";
				ClientScript += "\t\t\t\t} else {\n";
				ClientScript += "\t\t\t\t\tcolIndex = selectedcol.cellIndex;\n";
				ClientScript += "\t\t\t\t}\n";
				ClientScript += "\t\t\t\trows = selectedtable.rows.length;\n";
				ClientScript += "\t\t\t\tfor (i=0; i<rows; i++) {\n";
				ClientScript += "\t\t\t\t\tnewCell = selectedtable.rows(i).insertCell(colIndex);\n";
				ClientScript += "\t\t\t\t}\n";
				
				ClientScript += "  \t\t\t\tapplyGuidelinesIfNeeded();\n";
				
				ClientScript += "\t\t\t}\n";
				ClientScript += "\t\t}\n";
				ClientScript += "\t}\n";
				ClientScript += "}\n";

				ClientScript += "function insertColRight() {\n";
				ClientScript += "\tinsertCol('right');\n";
				ClientScript += "}\n";

				ClientScript += "function insertColLeft() {\n";
				ClientScript += "\tinsertCol('left');\n";
				ClientScript += "}\n";

				// Increase merges the selected cell with the next one: the next cell's colSpan is
				// added to it and that cell is deleted. Example: colSpan 1 plus a next cell of
				// colSpan 2 gives 3, and the row has one cell fewer. There is no change on the
				// last cell, where index equals numberofcells. Decrease lowers colSpan by one and
				// inserts an empty cell just after; there is no change at colSpan 1.
				ClientScript += "function modifyColSpan(action) {\n";
				ClientScript += "\tselectedcol = GetSelectedColumn();\n";
				ClientScript += "\tvar selectedrow = GetSelectedRecord();\n";
				ClientScript += "\tvar index = selectedcol.cellIndex+1;\n";
				ClientScript += "\tvar numberofcells = selectedrow.cells.length;\n";
				ClientScript += "\tif (selectedcol != null) {\n";
				ClientScript += "\t\tif (action == 'increaseby1') {\n";
				ClientScript += "\t\t\tif (index != numberofcells) {\n";
				ClientScript += "\t\t\t\tvar colspanofnextcol = selectedrow.cells[index].colSpan;\n";
				ClientScript += "\t\t\t\tselectedrow.deleteCell(index);\n";
				ClientScript += "\t\t\t\tselectedcol.colSpan = selectedcol.colSpan + colspanofnextcol;\n";
				ClientScript += "\t\t\t}\n";
				ClientScript += "\t\t} else {\n";
				ClientScript += "\t\t\tif (selectedcol.colSpan != 1) {\n";
				ClientScript += "\t\t\t\tselectedcol.colSpan = selectedcol.colSpan - 1;\n";
				ClientScript += "\t\t\t\tselectedrow.insertCell(index);\n";
				ClientScript += "\t\t\t}\n";
				ClientScript += "\t\t}\n";
				ClientScript += "\t}\n";
				
				ClientScript += "}\n";

				// Thin wrappers that pass the action string checked by modifyColSpan; any string
				// other than 'increaseby1' counts as decrease.
				ClientScript += "function increaseColSpan() {\n";
				ClientScript += "\tmodifyColSpan('increaseby1');\n";
				ClientScript += "}\n";

				ClientScript += "function decreaseColSpan() {\n";
				ClientScript += "\tmodifyColSpan('decreaseby1');\n";
				ClientScript += "}\n";
				

				// Flips the page-wide GuidelinesOn flag. Only tables whose border is 0 are
				// touched. Turning guidelines on sets a dotted #BCBCBC 1px outline on the table
				// and on each of its TD cells through runtimeStyle, not through the style
				// attribute. Turning them off clears those runtime values. Tables that have a
				// border are left alone.
				ClientScript += "function toggleGuidelines() {\n";
				ClientScript += "  \tif (isHTMLMode){alert(\"Please switch to 'Normal' view\");return ;}\n";
				ClientScript += "\tvar elActiveEditor = document.getElementById(actEditor);\n";
				ClientScript += "\tvar oTables = elActiveEditor.getElementsByTagName('TABLE');\n";
				ClientScript += "\tif(GuidelinesOn) {\n";
				ClientScript += "\t\tfor (i=0;i<oTables.length;i++) {\n";
				ClientScript += "\t\t\tif(oTables[i].border == 0) {\n";
				ClientScript += "\t\t\t\toTables[i].runtimeStyle.borderWidth = '';\n";
				ClientScript += "\t\t\t\toTables[i].runtimeStyle.borderColor = '';\n";
				ClientScript += "\t\t\t\toTables[i].runtimeStyle.borderStyle = '';\n";
				ClientScript += "\t\t\t\tfor(j=0;j<oTables[i].getElementsByTagName('TD').length;j++) {\n";
				ClientScript += "\t\t\t\t\toTables[i].getElementsByTagName('TD')[j].runtimeStyle.border = '';\n";
				ClientScript += "\t\t\t\t}\n";
				ClientScript += "\t\t\t}\n";
				ClientScript += "\t\t}\n";
				ClientScript += "\tGuidelinesOn = false;\n";
				ClientScript += "\t} else {\n";
				ClientScript += "\t\tfor (i=0;i<oTables.length;i++) {\n";
				ClientScript += "\t\t\tif(oTables[i].border == 0) {\n";
				ClientScript += "\t\t\t\toTables[i].runtimeStyle.borderWidth = 1;\n";
				ClientScript += "\t\t\t\toTables[i].runtimeStyle.borderColor = '#BCBCBC';\n";
				ClientScript += "\t\t\t\toTables[i].runtimeStyle.borderStyle = 'dotted';\n";
				ClientScript += "\t\t\t\tfor (j=0;j<oTables[i].getElementsByTagName('TD').length;j++)\n";
				ClientScript += "\t\t\t\t\toTables[i].getElementsByTagName('TD')[j].runtimeStyle.border = '#BCBCBC 1 dotted';\n";
				ClientScript += "\t\t\t}\n";
				ClientScript += "\t\t}\n";
				ClientScript += "\t\tGuidelinesOn = true;\n";
				ClientScript += "\t}\n";
				ClientScript += "}\n";

				// Does the "on" half of toggleGuidelines without flipping the flag. It is called
				// after edits that add tables, rows, cells or content, because new elements carry
				// no runtime style. In HTML mode it alerts and returns.
				ClientScript += "function applyGuidelinesIfNeeded() {\n";
				ClientScript += "  \tif (isHTMLMode){alert(\"Please switch to 'Normal' view\");return ;}\n";
				ClientScript += "\tvar elActiveEditor = document.getElementById(actEditor);\n";
				ClientScript += "\tvar oTables = elActiveEditor.getElementsByTagName('TABLE');\n";
				ClientScript += "\tif(GuidelinesOn) {\n";
				ClientScript += "\t\tfor (i=0;i<oTables.length;i++) {\n";
				ClientScript += "\t\t\tif(oTables[i].border == 0) {\n";
				ClientScript += "\t\t\t\toTables[i].runtimeStyle.borderWidth = 1;\n";
				ClientScript += "\t\t\t\toTables[i].runtimeStyle.borderColor = '#BCBCBC';\n";
				ClientScript += "\t\t\t\toTables[i].runtimeStyle.borderStyle = 'dotted';\n";
				ClientScript += "\t\t\t\tfor (j=0;j<oTables[i].getElementsByTagName('TD').length;j++)\n";
				ClientScript += "\t\t\t\t\toTables[i].getElementsByTagName('TD')[j].runtimeStyle.border = '#BCBCBC 1 dotted';\n";
				ClientScript += "\t\t\t}\n";
				ClientScript += "\t\t}\n";
				ClientScript += "\t}\n";
				ClientScript += "}\n";

				
				ClientScript += "</script>";			

				Page.RegisterClientScriptBlock("clientScript" ,ClientScript);
			}

			// The second block is built for every instance. Its function and variable names carry
			// the ClientID or EditorDIV.ClientID prefix so that several editors can exist on one
			// page.
			ClientScript = "";
	
	  ClientScript += "<script language=\"jscript\">\n";
		
		ClientScript += "var " + this.ClientID.ToString() + "lastactionspace = false;\n";


	    //Setup doUndo/doRedo
	    ClientScript += "var " + EditorDIV.ClientID + "history = new Object;\n";
	    ClientScript += EditorDIV.ClientID + "history.items = [];\n";
	    ClientScript += EditorDIV.ClientID + "history.cursor = 0;\n";
	    ClientScript += "var maxhistory = 50;\n";
	    
	    ClientScript += EditorDIV.ClientID + "history.items[0] = '';\n";
		// Sets the instance's starting mode flag from the server-side isHTMLMode value.
		if(isHTMLMode) {
			ClientScript += "var " + this.ClientID.ToString() +"isHTMLMode = true;\n";
		}else {
			ClientScript += "var " + this.ClientID.ToString() +"isHTMLMode = false;\n";
		}			
	    // Does nothing if the editor is already in the requested mode. Going into HTML mode copies
	    // innerHTML into innerText so the markup shows as text. Going back copies innerText into
	    // innerHTML so the text is parsed again. The tab images swap, and the active tab gets a
	    // TabBorderWidth border. Both the instance flag and the page-wide isHTMLMode are updated.
	    ClientScript += "function " + this.ClientID.ToString() + "setMode(bHTMLMode)\n";
	    ClientScript += "{\n";
		ClientScript += "\tvar sHTMLContent;\n";
	    ClientScript += "  \tif (" + this.ClientID.ToString() + "isHTMLMode != bHTMLMode) {;\n";
	    ClientScript += "  \t\t" + this.ClientID.ToString() + "isHTMLMode = bHTMLMode; isHTMLMode = bHTMLMode;\n";
		ClientScript += "\t\tvar elActiveEditor = document.getElementById(actEditor);\n";
	    ClientScript += "  \t\tif (" + this.ClientID.ToString() + "isHTMLMode){ \n";
	    ClientScript += "  \t\t\tsHTMLContent=elActiveEditor.innerHTML;elActiveEditor.innerText=sHTMLContent; " +
					    "document.getElementById(actEditor+'htmltab').src = '" + htmlTabOn + "'; " +
					    "document.getElementById(actEditor+'normaltab').src = '" + normalTabOff + "'; " +
						"document.getElementById(actEditor+'htmltab').style.borderColor = 'rgb(0,32,128)';" +
						"document.getElementById(actEditor+'htmltab').border = '"+ TabBorderWidth +"px'; " +
						"document.getElementById(actEditor+'normaltab').border = '0px'; \n";
	    ClientScript += "\t\t} else {\n";
	    ClientScript += "\t\t\tsHTMLContent=elActiveEditor.innerText;elActiveEditor.innerHTML=sHTMLContent; " +
					    "document.getElementById(actEditor+'htmltab').src = '" + htmlTabOff + "'; " +
					    "document.getElementById(actEditor+'normaltab').src = '" + normalTabOn + "'; " +
						"document.getElementById(actEditor+'normaltab').style.borderColor = 'rgb(0,32,128)';" +
						"document.getElementById(actEditor+'normaltab').border = '"+ TabBorderWidth +"px'; " +
						"document.getElementById(actEditor+'htmltab').border = '0px';\n";
	    // Rebuilding the content from text loses runtime styles. Setting GuidelinesOn to false and
	    // then calling toggleGuidelines turns it back on and reapplies the outlines.
	    ClientScript += "  \t\t\tif(GuidelinesOn) {GuidelinesOn=false;toggleGuidelines();} \n";
	    ClientScript += "\t\t}\n";
	    ClientScript += "\t}\n";
	    ClientScript += "}\n";


	    // Hover and press colors come from server colors converted by ColorTranslator.ToHtml. For
	    // example, Color.FromArgb(255,0,0) becomes "#FF0000". mouseOut and mouseUp restore
	    // BackColor.
	    ClientScript += "function " + this.ClientID.ToString() + "mouseOver(eButton)\n";
	    ClientScript += "\t{\n";
		ClientScript += "\teButton.style.borderColor = \"" + ColorTranslator.ToHtml(_mouseOverBorderColor) + "\";\n";
		ClientScript += "\t}\n";
	    
		ClientScript += "function " + this.ClientID.ToString() + "mouseOut(eButton)\n";
	    ClientScript += "\t{\n";
		ClientScript += "\teButton.style.borderColor = \"" + ColorTranslator.ToHtml(BackColor) + "\";\n";
		ClientScript += "\t}\n";
	    
		ClientScript += "function " + this.ClientID.ToString() + "mouseDown(eButton)\n";
	    ClientScript += "\t{\n";
		ClientScript += "\teButton.style.backgroundColor = \"" + ColorTranslator.ToHtml(_mouseDownColor) + "\";\n";
		ClientScript += "\t}\n";
	    
		ClientScript += "function " + this.ClientID.ToString() + "mouseUp(eButton)\n";
	    ClientScript += "\t{\n";
		ClientScript += "\teButton.style.backgroundColor = \"" + ColorTranslator.ToHtml(BackColor) + "\";\n";
		ClientScript += "\teButton = null; \n";
		ClientScript += "\t}\n";
	    
		// Uses this instance's own editor div rather than actEditor. It copies the div's
		// innerHTML, and the guideline, paragraph and mode flags as '1' or '0', into the elements
		// with ids ClientID + HTMLCONTENT, guidelineson, paragraphon and ishtmlmode. The guideline
		// value is the page-wide GuidelinesOn. It does nothing when the div is missing and returns
		// true.
		ClientScript += "function " + this.ClientID.ToString() + "copyHTML(){\n";
		ClientScript += "\tvar elActiveEditor = document.getElementById('" + EditorDIV.ClientID + "');\n";
		ClientScript += "if (elActiveEditor != null) { ";
		
		ClientScript += "document.getElementById('" + this.ClientID.ToString() + "HTMLCONTENT').value = elActiveEditor.innerHTML;";
		ClientScript += "\tif(GuidelinesOn) {\n";
		ClientScript += "\t\tdocument.getElementById('" + this.ClientID.ToString() + "guidelineson').value = '1';";
		ClientScript += "\t} else {";
		ClientScript += "\t\tdocument.getElementById('" + this.ClientID.ToString() + "guidelineson').value = '0';";
		ClientScript += "\t};";
		ClientScript += "\tif(" + EditorDIV.ClientID + "ParagraphOn) {\n";
		ClientScript += "\t\tdocument.getElementById('" + this.ClientID.ToString() + "paragraphon').value = '1';";
		ClientScript += "\t} else {";
		ClientScript += "\t\tdocument.getElementById('" + this.ClientID.ToString() + "paragraphon').value = '0';";
		ClientScript += "\t};";
		ClientScript += "\tif(" + this.ClientID.ToString() + "isHTMLMode) {\n";
		ClientScript += "\t\tdocument.getElementById('" + this.ClientID.ToString() + "ishtmlmode').value = '1';";
		ClientScript += "\t} else {";
		ClientScript += "\t\tdocument.getElementById('" + this.ClientID.ToString() + "ishtmlmode').value = '0';";
		ClientScript += "\t};";
				
		ClientScript += "\t};";
		ClientScript += "\treturn true;";
		ClientScript += "\n}\n";

	    // When the selection is not inside a table, this opens the insert-table dialog directly.
	    // Otherwise it fills the popup with a copy of the hidden tableMenu markup and shows it 8px
	    // below InsertTableBtn. Example: a button top of 100 and clientHeight of 22 give a popup
	    // top of 130.
	    ClientScript += "function " + this.ClientID.ToString() + "ShowTableMenu()\n";
	    ClientScript += "{\n";
		ClientScript += "  \tif (isHTMLMode){alert(\"Please switch to 'Normal' view\");return ;}\n";
		ClientScript += "\tvar elActiveEditor = document.getElementById(actEditor);\n";
		ClientScript += "  \telActiveEditor.focus()\n";
		ClientScript += "\tvar selectedTable = GetSelectedTable();\n";
		ClientScript += "  \tif (selectedTable == null) {;\n";
		ClientScript += "\t\tShowDialog('TableDialog');\n";
		ClientScript += "  \t} else {;\n";
	    ClientScript += "    var oPopBody = oPopup.document.body;\n";
	    ClientScript += "    var mLeft = GetRealLeft(actEditor+'InsertTableBtn');\n";
	    ClientScript += "    var mTop = GetRealTop(actEditor+'InsertTableBtn') + document.getElementById(actEditor+'InsertTableBtn').clientHeight + " + 8 + ";\n";
	    ClientScript += "    var mWidth = " + TableMenuWidth + ";\n";
	    ClientScript += "    var mHeigth = " + TableMenuHeight + ";\n";
	    ClientScript += "    oPopBody.style.backgroundColor = \"" + ColorTranslator.ToHtml(BackColor) + "\";\n";
	    ClientScript += "    oPopBody.style.border = \"solid black 0px\";\n";
	    ClientScript += "    oPopBody.innerHTML = document.getElementById(actEditor + 'tableMenu').innerHTML;\n";
	    ClientScript += "    oPopup.show(mLeft, mTop, mWidth, mHeigth, document.body);\n";
		ClientScript += "\t}\n";
		ClientScript += "}\n";

	    
	    
		// Any cType other than 'Foreground' selects the background color. The button id is built
		// from cType, for example actEditor + 'ForegroundBtn'. The shared popup is filled from the
		// colorMenu markup and placed 8px below that button.
		ClientScript += "function " + this.ClientID.ToString() + "Color(cType)\n";
	    ClientScript += "{\n";
		ClientScript += "  \tif (isHTMLMode){alert(\"Please switch to 'Normal' view\");return ;}\n";
		ClientScript += "\tvar elActiveEditor = document.getElementById(actEditor);\n";
		ClientScript += "\tif (cType=='Foreground') {\n";
		ClientScript += "\t\tcolorType = 0;\n";
		ClientScript += "\t} else {\n";
		ClientScript += "\t\tcolorType = 1;\n";
		ClientScript += "\t}\n";
	    ClientScript += "    var oPopBody = oPopup.document.body;\n";
	    ClientScript += "    var mLeft = GetRealLeft(actEditor+cType+'Btn');\n";
	    ClientScript += "    var mTop = GetRealTop(actEditor+cType+'Btn') + document.getElementById(actEditor+cType+'Btn').clientHeight + " + 8 + ";\n";
	    ClientScript += "    var mWidth = " + ColorTableWidth + "\n";
	    ClientScript += "    var mHeigth = " + ColorTableHeight + ";\n";
	    ClientScript += "    oPopBody.style.border = \"solid black 0px\";\n";
	    ClientScript += "    oPopBody.innerHTML = document.getElementById(actEditor + 'colorMenu').innerHTML;\n";
	    ClientScript += "    oPopup.show(mLeft, mTop, mWidth, mHeigth, document.body);\n";
	    ClientScript += "}\n";

	    
	    
	    // Saves history before and after the color command, so undo can step back to the state
	    // just before the color change. The clicked element's innerHTML is passed as the color
	    // value, the command goes through cmdExec's default case, and the popup is closed.
	    ClientScript += "function " + this.ClientID.ToString() + "doColor(oColor) {\n";
	    
	    ClientScript += "if (colorType == 1) {\n";
	    ClientScript += "\tmyCommand = 'BackColor';\n";
	    ClientScript += "} else {\n";
	    ClientScript += "\tmyCommand = 'ForeColor';\n";
	    ClientScript += "}\n";
	    
	    ClientScript += EditorDIV.ClientID + "saveCurrentState();\n";
	    ClientScript += "\tcmdExec(myCommand,oColor.innerHTML);\n";
	    ClientScript += "\toPopup.hide();\n";
	    ClientScript += EditorDIV.ClientID + "saveCurrentState();\n";
	    ClientScript += "}\n";

	    
		// Sets the instance's paragraph-break flag from the server-side ParagraphOn value;
		// copyHTML reports it back as '1' or '0'.
		if(ParagraphOn) {
			ClientScript += "var " + EditorDIV.ClientID + "ParagraphOn = true;\n";
		}else {
			ClientScript += "var " + EditorDIV.ClientID + "ParagraphOn = false;\n";
		}
	    // Flips the instance's paragraph flag and swaps the button image: the paragraph image
	    // shows when the flag is on and the break image when it is off. In HTML mode it alerts and
	    // does nothing.
	    ClientScript += "function " + EditorDIV.ClientID + "toggleParagraphBreak() {\n";
		ClientScript += "  \tif (isHTMLMode){alert(\"Please switch to 'Normal' view\");return ;}\n";
		ClientScript += "\tvar elActiveEditor = document.getElementById(actEditor);\n";
	    ClientScript += "\tif(" + EditorDIV.ClientID + "ParagraphOn) {\n";
	    ClientScript += "\t\t" + EditorDIV.ClientID +"ParagraphOn = false;\n";
		ClientScript += "\t\tdocument.getElementById(actEditor+'ParagraphBreakBtn').src = '" + breakButtonImage + "';\n";
	    ClientScript += "\t} else {\n";
	    ClientScript += "\t\t" + EditorDIV.ClientID +"ParagraphOn = true;\n";
		ClientScript += "\t\tdocument.getElementById(actEditor+'ParagraphBreakBtn').src = '" + paragraphButtonImage + "';\n";
	    ClientScript += "\t} \n";
	    ClientScript += "}\n";


		// Records a state only when the editor's innerHTML differs from the slot at the cursor, so
		// repeated calls add nothing. When CallContentChangedFunction is set on the server, the
		// script also calls EWE_ContentChanged, which the page must define. It then moves the
		// cursor on, stores the content and sets the next slot to null. Example: cursor 3 stores
		// into slot 4 and sets slot 5 to null, which ends any redo chain.
		ClientScript += "function " + EditorDIV.ClientID + "saveCurrentState()\n";
	    ClientScript += "{\n";
		ClientScript += "\tvar elActiveEditor = document.getElementById(actEditor);\n";
		ClientScript += "\tif (" + EditorDIV.ClientID + "history.items[" +EditorDIV.ClientID+ "history.cursor] != elActiveEditor.innerHTML) {\n";
		 if (CallContentChangedFunction){
		 ClientScript += "\t\tEWE_ContentChanged();\n";
		  }
	    ClientScript += "\t\t" + EditorDIV.ClientID +"history.cursor = nextval(" + EditorDIV.ClientID + "history.cursor);\n";
	    ClientScript += "\t\t" + EditorDIV.ClientID +"history.items[" + EditorDIV.ClientID + "history.cursor] = elActiveEditor.innerHTML;\n";
	    ClientScript += "\t\t" + EditorDIV.ClientID +"history.items[nextval(" + EditorDIV.ClientID + "history.cursor)] = null;\n";
	    ClientScript += "\t}\n";
	    ClientScript += "}\n";

		
		// For -1 (undo) it first saves the current content so unsaved edits are kept, then steps
		// back if the previous slot is not null. For 1 (redo) it steps forward if the next slot is
		// not null. The slot at the cursor is then written into the editor and guidelines are
		// reapplied. Slots never filled are undefined, and undefined != null is false, so they
		// block a step. Example: at cursor 0 with nothing in slot 51, undo stays at 0.
		ClientScript += "function " + EditorDIV.ClientID + "goHistory(value) {\n";
		ClientScript += "\tvar elActiveEditor = document.getElementById(actEditor);\n";
	    ClientScript += "\tswitch(value) {\n";
	    ClientScript += "\tcase -1:\n";
	    ClientScript += "\t" + EditorDIV.ClientID + "saveCurrentState();\n";
	    ClientScript += "\t\tif (" + EditorDIV.ClientID + "history.items[prevval(" + EditorDIV.ClientID + "history.cursor)] != null) {\n";
	    ClientScript += "\t\t\t" + EditorDIV.ClientID + "history.cursor = prevval(" + EditorDIV.ClientID + "history.cursor);\n";
	    ClientScript += "\t\t}\n";
	    ClientScript += "\t\tbreak;\n";
	    ClientScript += "\tcase 1:\n";
	    ClientScript += "\t\tif (" + EditorDIV.ClientID + "history.items[nextval(" + EditorDIV.ClientID + "history.cursor)] != null) {\n";
	    ClientScript += "\t\t\t" + EditorDIV.ClientID + "history.cursor = nextval(" + EditorDIV.ClientID + "history.cursor);\n";
	    ClientScript += "\t\t}\n";
	    ClientScript += "\t\tbreak;\n";
	    ClientScript += "\t}\n";
	    ClientScript += "\telActiveEditor.innerHTML = " + EditorDIV.ClientID + "history.items[" + EditorDIV.ClientID + "history.cursor];\n";
		ClientScript += "  \tapplyGuidelinesIfNeeded();\n";
		ClientScript += "}\n";

		// Steps back one slot and wraps -1 to maxhistory + 1. Example: prevval(0) gives 51 when
		// maxhistory is 50.
		ClientScript += "function prevval(i) {\n";
		ClientScript += "\tvar j = i;\n";
		ClientScript += "\ti--;\n";
		ClientScript += "\tif (i==-1) {i = maxhistory+1};\n";
		ClientScript += "\treturn i;\n";
		ClientScript += "}\n";

		// Steps forward one slot and wraps maxhistory + 2 to 0. Example: nextval(51) gives 0, so
		// the ring holds 52 slots.
		ClientScript += "function nextval(i) {\n";
		ClientScript += "\tvar j = i;\n";
		ClientScript += "\ti++;\n";
		ClientScript += "\tif (i==(maxhistory+2)) {i = 0};\n";
		ClientScript += "\treturn i;\n";
		ClientScript += "}\n";
		
		
        // Copies the content into the form fields every 100 ms, so the fields hold recent content
        // when the form is submitted.
        ClientScript += "window.setInterval('" + this.ClientID.ToString() + "copyHTML()', 100);\n";
		// After a page load, this retries every 20 ms until actEditor is defined and its element
		// exists. It then applies guidelines once, since reloaded content carries no runtime
		// styles.
		ClientScript += "window.setTimeout('applyGuidelinesAfterPostback()',20);\n";
		ClientScript += "function applyGuidelinesAfterPostback() {\n";
		ClientScript += "\tif (typeof(actEditor) == 'undefined') {window.setTimeout('applyGuidelinesAfterPostback()',20);return;};\n";
		ClientScript += "\tvar elActiveEditor = document.getElementById(actEditor);\n";
		ClientScript += "\tif (elActiveEditor != null) {;\n";
		ClientScript += "\t\tapplyGuidelinesIfNeeded();\n";
		ClientScript += "\t}else{\n";
		ClientScript += "  \t\twindow.setTimeout('applyGuidelinesAfterPostback()',20);\n";
		ClientScript += "\t}\n";
		ClientScript += "}\n";
      ClientScript += "</script>";
		// Keyed by ClientID, so each editor instance registers its own block once.
		Page.RegisterClientScriptBlock(this.ClientID.ToString()+"clientScript" ,ClientScript);



		// The cleanup block is registered under the fixed key "cleanScript". With several editors
		// on a page, only the first registration under that key is kept.
		System.Text.StringBuilder cleanScript = new System.Text.StringBuilder();

		cleanScript.Append("<script language=\"jscript\">\n");
        	cleanScript.Append("function doCleanCode(code) {\n");

		// The C# escapes are doubled, so "\\w" in this source becomes \w in the script. This rule
		// removes a class attribute that directly follows the tag name, with an unquoted value
		// ending at a space, | or >. Example: '<p class=x style="color:red">' becomes '<p
		// style="color:red">', and the next rule then makes it '<p>'.
		cleanScript.Append("\tcode = code.replace(/<([\\w]+) class=([^ |>]*)([^>]*)/gi, \"<$1$3\")    ;\n");
            	// Removes a double-quoted style attribute only when it directly follows the tag
            	// name, after the class rule has had its turn.
            	cleanScript.Append("\tcode = code.replace(/<([\\w]+) style=\"([^\"]*)\"([^>]*)/gi, \"<$1$3\")      ;\n");
            	cleanScript.Append("\tcode = code.replace(/<\\\\?\\??xml[^>]>/gi, \"\")     ;\n"); 
        	// Removes any opening or closing tag whose name has a colon-separated prefix, for
        	// example '<o:p>' and '</o:p>'.
        	cleanScript.Append("\tcode = code.replace(/<\\/?\\w+:[^>]*>/gi, \"\")     ;\n");
            	// Removes paragraphs and spans whose content is only &nbsp; entities and
            	// whitespace. Empty spans go here with their content, before the next rules strip
            	// the span tags themselves.
            	cleanScript.Append("\tcode = code.replace(/<p([^>])*>(&nbsp;)*\\s*<\\/p>/gi,\"\")       ;\n");
            	cleanScript.Append("\tcode = code.replace(/<span([^>])*>(&nbsp;)*\\s*<\\/span>/gi,\"\")  ;\n");

        	// Strips every span and font tag, opening and closing, and keeps the text and markup
        	// between them.
        	cleanScript.Append("\t code = code.replace(/<span[^>]*>/gi, '');     \n");
		cleanScript.Append("\t code = code.replace(/<\\/span>/gi, '');       \n");
		cleanScript.Append("\t code = code.replace(/<font[^>]*>/gi, '');     \n");
		cleanScript.Append("\t code = code.replace(/<\\/font>/gi, '');       \n");


            
		cleanScript.Append("\treturn code;");
		cleanScript.Append("}");
		cleanScript.Append("</script>");
        	Page.RegisterClientScriptBlock("cleanScript", cleanScript.ToString());

}

	}
}
