/*
 * Exposes the editor's image URLs, mouse colours and HTML content, and builds individual toolbar
 * cells. OnInit applies size and colour defaults, reads the posted hidden fields into the session
 * and the mode flags, resets the shared counter to zero and calls SetEditorImages, which rebuilds
 * each listed image path from imagesLocation and designstyle. AddCellAttributes and AddSeparator
 * both number their element IDs from that counter and advance it, so the IDs depend on the order
 * in which cells are built after OnInit. Session entries and form fields are keyed by ClientID
 * plus a suffix, so several editors on one page keep separate content.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;


namespace EasyWebEditorControl {
	public partial class EasyWebEdit : System.Web.UI.WebControls.WebControl, System.Web.UI.INamingContainer {
		
		/// <summary>
		/// Each image property reads or writes its field directly, with no checks on the value.
		/// SetEditorImages, called from OnInit, reassigns every field it lists, so a value assigned
		/// through one of these properties before OnInit runs is replaced.
		/// </summary>
		[Category ("Images"), Browsable (false), Description ("The Background Color Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string BackColorButtonImage {
			get {
				return backColorButtonImage;
			}
			set {
				backColorButtonImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Guidelines Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string GuidelinesButtonImage {
			get {
				return guidelinesButtonImage;
			}
			set {
				guidelinesButtonImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Paragraph Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string ParagraphButtonImage {
			get {
				return paragraphButtonImage;
			}
			set {
				paragraphButtonImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Break Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string BreakButtonImage {
			get {
				return breakButtonImage;
			}
			set {
				breakButtonImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Cut Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string CutButtonImage {
			get {
				return cutButtonImage;
			}
			set {
				cutButtonImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Bold Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string BoldImage {
			get {
				return boldImage;
			}
			set {
				boldImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Italic Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string ItalicImage {
			get {
				return italicImage;
			}
			set {
				italicImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Underline Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string UnderlineImage {
			get {
				return underlineImage;
			}
			set {
				underlineImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Left Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string LeftImage {
			get {
				return leftImage;
			}
			set {
				leftImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Center Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string CenterImage {
			get {
				return centerImage;
			}
			set {
				centerImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Right Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string RightImage {
			get {
				return rightImage;
			}
			set {
				rightImage = value;
			}
		}
		
		/// <summary>
		/// The property is named NmListImage, but it reads and writes numListImage, which
		/// SetEditorImages sets to the Numlist.gif path.
		/// </summary>
		[Category ("Images"), Browsable (false), Description ("The Numbered List Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string NmListImage {
			get {
				return numListImage;
			}
			set {
				numListImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Bullet List Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string BulletListImage {
			get {
				return bulletListImage;
			}
			set {
				bulletListImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Indent Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string IndentImage {
			get {
				return indentImage;
			}
			set {
				indentImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Deindent Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string DeindentImage {
			get {
				return deindentImage;
			}
			set {
				deindentImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Copy Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string CopyImage {
			get {
				return copyImage;
			}
			set {
				copyImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Paste Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string PasteImage {
			get {
				return pasteImage;
			}
			set {
				pasteImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The WordPaste Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string WordPasteImage {
			get {
				return wordpasteImage;
			}
			set {
				wordpasteImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Undo Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string UndoImage {
			get {
				return undoImage;
			}
			set {
				undoImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Redo Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string RedoImage {
			get {
				return redoImage;
			}
			set {
				redoImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Subscript Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string SubscriptImage {
			get {
				return subscriptImage;
			}
			set {
				subscriptImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Superscript Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string SuperscriptImage {
			get {
				return superscriptImage;
			}
			set {
				superscriptImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Link Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string LinkImage {
			get {
				return linkImage;
			}
			set {
				linkImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Horizontal Rule Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string HrImage {
			get {
				return hrImage;
			}
			set {
				hrImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Image Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string ImageImage {
			get {
				return imageImage;
			}
			set {
				imageImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Table Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string TableImage {
			get {
				return tableImage;
			}
			set {
				tableImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Tabledown Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string TableDownImage {
			get {
				return tableDownImage;
			}
			set {
				tableDownImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Modify Table Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string ModifyTableImage {
			get {
				return modifytableImage;
			}
			set {
				modifytableImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Modify Cell Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string ModifyCellImage {
			get {
				return modifycellImage;
			}
			set {
				modifycellImage = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Insert Column After Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string InsertColAfter {
			get {
				return insertColAfter;
			}
			set {
				insertColAfter = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Insert Column Before Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string InsertColBefore {
			get {
				return insertColBefore;
			}
			set {
				insertColBefore = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Insert Row Above Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string InsertRowAbove {
			get {
				return insertRowAbove;
			}
			set {
				insertRowAbove = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Insert Row Below Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string InsertRowBelow {
			get {
				return insertRowBelow;
			}
			set {
				insertRowBelow = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Delete Row Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string DeleteRow {
			get {
				return deleteRow;
			}
			set {
				deleteRow = value;
			}
		}	
		
		[Category ("Images"), Browsable (false), Description ("The Delete Col Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string DeleteCol {
			get {
				return deleteCol;
			}
			set {
				deleteCol = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Increase Colspan Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string IncreaseColspan {
			get {
				return increaseColspan;
			}
			set {
				increaseColspan = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The Decrease Colspan Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string DecreaseColspan {
			get {
				return decreaseColspan;
			}
			set {
				decreaseColspan = value;
			}
		}
		
		/// <summary>
		/// The four tab image properties hold an off and an on path for the normal view and the
		/// HTML view, and SetEditorImages rebuilds all four.
		/// </summary>
		[Category ("Images"), Browsable (false), Description ("The NormalTab off Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string NormalTabOff {
			get {
				return normalTabOff;
			}
			set {
				normalTabOff = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The NormalTab on Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string NormalTabOn {
			get {
				return normalTabOn;
			}
			set {
				normalTabOn = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The HtmlTab off Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string HtmlTabOff {
			get {
				return htmlTabOff;
			}
			set {
				htmlTabOff = value;
			}
		}
		
		[Category ("Images"), Browsable (false), Description ("The HtmlTab on Image"), Editor (typeof (System.Web.UI.Design.ImageUrlEditor), typeof (System.Drawing.Design.UITypeEditor))]
		public string HtmlTabOn {
			get {
				return htmlTabOn;
			}
			set {
				htmlTabOn = value;
			}
		}
		
		/// <summary>
		/// OnInit sets all three mouse colours, so a value assigned through these properties before
		/// OnInit is overwritten.
		/// </summary>
		[Category ("Appearance"), Browsable (false), Description ("Border Color of image on mouseover.")]
		public Color MouseOverBorderColor {
			get {
				return _mouseOverBorderColor;
			}
			set {
				_mouseOverBorderColor = value;
			}
		}
		
		[Category ("Appearance"), Browsable (false), Description ("Background Color of image on mouseover.")]
		public Color MouseOverButtonColor {
			get {
				return _mouseOverButtonColor;
			}
			set {
				_mouseOverButtonColor = value;
			}
		}
		
		[Category ("Appearance"), Browsable (false), Description ("Color of image on mousedown.")]
		public Color MouseDownColor {
			get {
				return _mouseDownColor;
			}
			set {
				_mouseDownColor = value;
			}
		}

		/// <summary>
		/// The content is held in session state under ClientID plus "HTMLValue", not in view state,
		/// so it stays with the user's session rather than the page.
		/// </summary>
		[Category ("Data"), Description ("The HTML value of the Editor")]
		[Browsable (false)]
		public string HTMLValue {
			get {
				// The stored text is HTML-decoded on the way out. For example, a stored
				// "&lt;b&gt;" is returned as "<b>". When no session entry exists, the helper
				// returns an empty string, so the getter never has null to decode.
				return HttpUtility.HtmlDecode(this.GetHTMLValueSession()).ToString();
			}
			set {
				// The setter stores the value as given, with no encoding. The getter decodes on
				// every read, so the value written here and the value read back can differ.
				HttpContext.Current.Session[this.ClientID.ToString() + "HTMLValue"] = value;
				// The editor div is filled from the session entry just written, so the rendered
				// content matches what a later read of the session would see.
				this.EditorDIV.InnerHtml = HttpContext.Current.Session[this.ClientID.ToString() + "HTMLValue"].ToString();
			}
		}



		// Methods
		protected override void OnInit (EventArgs e) {
			// The base class is initialised first, so Page and ClientID are available for the
			// session and form lookups below.
			base.OnInit (e);
			
			// These colours are fixed values set on every init, so they reset whatever was set
			// through the mouse colour properties before this point.
			this._mouseOverBorderColor = Color.FromArgb(8, 36, 107);
			this._mouseOverButtonColor = this.BackColor;
			this._mouseDownColor = Color.FromArgb(155, 155, 155);
					
			// A 600 by 300 pixel size and a LightBlue background are applied only where no value
			// was set, so sizes and colours given in markup or code are kept.
			if (this.Width.IsEmpty) {
				this.Width = Unit.Pixel (600);
			}
			if (this.Height.IsEmpty) {
				this.Height = Unit.Pixel (300);
			}
			if (this.BackColor.IsEmpty) {
				this.BackColor = Color.LightBlue;
			}
			
			// Guidelines start on, and paragraph mode starts from breakModeParagraph. On a
			// postback, the form fields below can then override each flag.
			this.GuidelinesOn = true;			
			if (this.breakModeParagraph) {
				this.ParagraphOn = true;
			}
			else {
				this.ParagraphOn = false;
			}
			
			// HTML mode is forced off here. It is turned back on only when the postback carries
			// "1" in the ishtmlmode field.
			this.isHTMLMode = false;

			// The session content is cleared on every init, including the first request. On a
			// postback, it is then refilled only if the HTMLCONTENT field was posted, so a
			// postback without that field leaves the content empty.
			HttpContext.Current.Session[this.ClientID.ToString() + "HTMLValue"] = "".ToString();

			if (this.Page.IsPostBack) {
				// Each form field name is ClientID plus a fixed suffix. For example, an editor
				// whose ClientID is "Editor1" reads "Editor1HTMLCONTENT".
				if (this.Page.Request.Form[this.ClientID.ToString() + "HTMLCONTENT"] != null) {
					HttpContext.Current.Session[this.ClientID.ToString() + "HTMLValue"] = this.Page.Request.Form[this.ClientID.ToString() + "HTMLCONTENT"].ToString();
				}
				if (this.Page.Request.Form[this.ClientID.ToString() + "guidelineson"] != null) {
					// Only the exact value "0" turns guidelines off. A missing field or any other
					// value leaves them on.
					if (this.Page.Request.Form[this.ClientID.ToString() + "guidelineson"].ToString() == "0") {
						this.GuidelinesOn = false;
					}
				}
				// Paragraph mode checks for both "0" and "1". Any other value, or no field at all,
				// keeps the default taken from breakModeParagraph.
				if (this.Page.Request.Form[this.ClientID.ToString() + "paragraphon"] != null) {
					if (this.Page.Request.Form[this.ClientID.ToString() + "paragraphon"].ToString() == "0") {
						this.ParagraphOn = false;
					}
					else if (this.Page.Request.Form[this.ClientID.ToString() + "paragraphon"].ToString() == "1") {
						this.ParagraphOn = true;
					}
				}
				if (this.Page.Request.Form[this.ClientID.ToString() + "ishtmlmode"] != null) {
					if (this.Page.Request.Form[this.ClientID.ToString() + "ishtmlmode"].ToString() == "1") {
						this.isHTMLMode = true;
					}
				}

			}

			
			// Resetting the counter makes cell and separator IDs start from zero on each request,
			// so the same build order produces the same IDs on every postback.
			this.counter = 0;
			// This call comes after all the flags are read. Image paths are therefore rebuilt on
			// every init from the current imagesLocation and designstyle.
			this.SetEditorImages();
		}

		private string GetHTMLValueSession() {
			// When the session has no entry for this control, an empty string is returned instead
			// of null, which keeps HTMLValue's decode call safe.
			if (HttpContext.Current.Session[this.ClientID.ToString() + "HTMLValue"] != null) {
				return HttpContext.Current.Session[this.ClientID.ToString() + "HTMLValue"].ToString();
			}
			else {
				return "".ToString();
			}
		}
		
		public void SetEditorImages () {
			string tmpStr;
			
			// The design style only chooses the prefix that is placed before each file name. The
			// small and big contemporary styles add "1" or "2" after the slash, and the classic
			// style adds nothing. Any other style name falls back to the small prefix.
			switch (designstyle) {
				case DESIGN_STYLE_CONTEMPORARY_SMALL:
					tmpStr = imagesLocation + "/1";
					break;
				case DESIGN_STYLE_CONTEMPORARY_BIG:
					tmpStr = imagesLocation + "/2";
					break;
				case DESIGN_STYLE_CLASSIC:
					tmpStr = imagesLocation + "/";
					break;
				default:
					tmpStr = imagesLocation + "/1";
					break;
			}
			
			// For example, with imagesLocation "/images" and the small style, tmpStr is
			// "/images/1", so printImage becomes "/images/1Print.gif". The classic style gives
			// "/images/Print.gif" instead. saveButtonImage is not among the fields assigned here.
			this.printImage = tmpStr + "Print.gif";
			this.textColorButtonImage = tmpStr + "Fgcolor.gif";
			this.backColorButtonImage = tmpStr + "Highlight.gif";
			this.guidelinesButtonImage = tmpStr + "Guidelines.gif";
			this.paragraphButtonImage = tmpStr + "P.gif";
			this.breakButtonImage = tmpStr + "BR.gif";
			this.cutButtonImage = tmpStr + "Cut.gif";
			this.boldImage = tmpStr + "Bold.gif";
			this.italicImage = tmpStr + "Italic.gif";
			this.underlineImage = tmpStr + "Underline.gif";
			this.leftImage = tmpStr + "Left.gif";
			this.centerImage = tmpStr + "Center.gif";
			this.rightImage = tmpStr + "Right.gif";
			this.numListImage = tmpStr + "Numlist.gif";
			this.bulletListImage = tmpStr + "Bullist.gif";
			this.indentImage = tmpStr + "Indent.gif";
			this.deindentImage = tmpStr + "Deindent.gif";
			this.copyImage = tmpStr + "Copy.gif";
			this.pasteImage = tmpStr + "Paste.gif";
			this.wordpasteImage = tmpStr + "WordPaste.gif";
			this.undoImage = tmpStr + "Undo.gif";
			this.redoImage = tmpStr + "Redo.gif";
			this.subscriptImage = tmpStr + "Subscript.gif";
			this.superscriptImage = tmpStr + "Superscript.gif";
			this.linkImage = tmpStr + "Link.gif";
			this.hrImage = tmpStr + "Hr.gif";
			this.imageImage = tmpStr + "Image.gif";
			this.tableImage = tmpStr + "Table.gif";
			this.tableDownImage = tmpStr + "TableDown.gif";
			
			this.modifytableImage = tmpStr + "button_modify_table.gif";
			this.modifycellImage = tmpStr + "button_modify_cell.gif";
			this.insertColAfter = tmpStr + "button_insert_col_after.gif";
			this.insertColBefore = tmpStr + "button_insert_col_before.gif";
			this.insertRowAbove = tmpStr + "button_insert_row_above.gif";
			this.insertRowBelow = tmpStr + "button_insert_row_below.gif";
			this.deleteRow = tmpStr + "button_delete_row.gif";
			this.deleteCol = tmpStr + "button_delete_col.gif";
			this.increaseColspan = tmpStr + "button_increase_colspan.gif";
			this.decreaseColspan = tmpStr + "button_decrease_colspan.gif";
			
			this.normalTabOff = tmpStr + "Normaltabtransp.gif";
			this.normalTabOn = tmpStr + "Normaltabon.gif";
			this.htmlTabOff = tmpStr + "Htmltabtransp.gif";
			this.htmlTabOn = tmpStr + "Htmltabon.gif";
		}

		
		/// <summary>
		/// This method wraps one button in a new cell that calls per-control client functions on
		/// mouse up, down, over and out. The function names are prefixed with ClientID, so for
		/// "Editor1" the mouse-over handler is "Editor1mouseOver(this)". Each call uses the current
		/// counter value and then increases it by one.
		/// </summary>
		private TableCell AddCellAttributes (ImageButton theButton) {
			
			TableCell theCell = new TableCell();
			
			theCell.Attributes.Add ("onmouseup", this.ClientID.ToString() + "mouseUp(this)");
			theCell.Attributes.Add ("onmousedown", this.ClientID.ToString() + "mouseDown(this)");
			theCell.Attributes.Add ("onmouseover", this.ClientID.ToString() + "mouseOver(this)");
			theCell.Attributes.Add ("onmouseout", this.ClientID.ToString() + "mouseOut(this)");
			
			// The border is 1 pixel wide and the same colour as the background, so it is hidden
			// until the client mouse handlers change its colour. This keeps the layout from
			// shifting when a button is highlighted.
			theCell.BackColor = this.BackColor;
			theCell.BorderWidth = Unit.Pixel(1);
			theCell.BorderStyle = BorderStyle.Solid;
			theCell.BorderColor = this.BackColor;

			theCell.Attributes.Add("class", "EditBTN");
			
			theCell.Controls.Add(theButton);
			// The ID contains ClientID and the counter, which keeps button cells apart both within
			// one editor and between editors. For example, the third button cell built is
			// "Editor1imageCell2".
			theCell.ID = this.ClientID.ToString() + "imageCell" + this.counter;
			this.counter += 1;
			
			return theCell;
		}
		
		/// <summary>
		/// This method builds a vertical separator: an outer cell that holds a one-cell table, with
		/// a separator image inside. The inner cell's border, in the toolbar background colour,
		/// pads the image vertically toward the cell height.
		/// </summary>
		private TableCell AddSeparator (int CellHeight, int SeparatorHeight) {

			TableCell returnCell = new TableCell();

			returnCell.BackColor = this.BackColor;
			returnCell.BorderWidth = Unit.Pixel(0);
			returnCell.BorderStyle = BorderStyle.None;
			// This second assignment replaces the background set a few lines above, so the outer
			// cell ends up in the darkened midpoint colour.
			returnCell.BackColor = GetIntermediateColor(BackColor, Color.Black);
			// The attribCell ID, the SeparatorImg ID and the SeparatorCell ID below all use the
			// same counter value, and the counter is increased only once per separator.
			returnCell.ID = this.ClientID.ToString() + "attribCell" + this.counter;

			TableCell secondLevelCell = new TableCell();

			// Half of the height difference becomes the border on every side, truncated by integer
			// division. For example, a CellHeight of 24 and a SeparatorHeight of 16 give a 4-pixel
			// border, and a difference of 9 also gives 4.
			secondLevelCell.BorderWidth = Unit.Pixel((CellHeight-SeparatorHeight)/2);
			secondLevelCell.BorderColor = this.BackColor;
			secondLevelCell.BackColor = GetIntermediateColor(BackColor, Color.Black);

			// The separator image path is built from imagesLocation directly, with no design-style
			// prefix. Every design style therefore uses the same VSeparator.gif.
			secondLevelCell.Controls.Add (new LiteralControl("<img src='" + this.imagesLocation + "/VSeparator.gif' height='" + SeparatorHeight + "' width='2' id=" + this.ClientID.ToString() + "SeparatorImg" + this.counter.ToString() + ">"));

			secondLevelCell.ID = this.ClientID.ToString() + "SeparatorCell" + this.counter;
			this.counter += 1;

			Table theTable = new Table();
			TableRow theRow = new TableRow();

			// The inner table has no border, padding or spacing, so the only space around the
			// image comes from the inner cell's border.
			theTable.BorderWidth = Unit.Pixel(0);
			theTable.CellPadding = 0;
			theTable.CellSpacing = 0;

			theRow.BorderWidth = Unit.Pixel(0);
			theRow.Cells.Add (secondLevelCell);
			theTable.Rows.Add (theRow);

			returnCell.Controls.Add(theTable);

			return returnCell;
		}
		/// <summary>
		/// This method averages each RGB channel of the two colours, using integer division. For
		/// example, LightBlue (173, 216, 230) with Black gives (86, 108, 115). FromArgb with three
		/// arguments always gives full alpha, whatever the alpha of the inputs.
		/// </summary>
		public Color GetIntermediateColor(Color C1, Color C2) {
			int R1 = C1.R;
			int R2 = C2.R;

			int G1 = C1.G;
			int G2 = C2.G;

			int B1 = C1.B;
			int B2 = C2.B;

			Color retcolor = Color.FromArgb((R1 + R2) / 2, (G1 + G2) / 2, (B1 + B2) / 2);

			return retcolor;
		}
	}
}
