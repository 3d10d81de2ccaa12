/*
 * Holds the configuration surface of the EasyWebEdit editor control: most properties keep their
 * value in a private field, and the setter immediately pushes it into a child control, such as the
 * Visible flag of a toolbar cell, the Enabled state of a drop-down, an attribute on EditorDIV, or
 * a setting on ImageFilePicker. Because those setters dereference child controls, the children
 * must already exist before any of these properties is assigned. The font-name, style and size
 * tables are kept in session state under a key built from the control's ClientID, so each editor
 * on a page has its own lists, and built-in defaults are returned until something is stored.
 * ShowModeTabs is the only property kept in ViewState. ImagesLocation and DesignStyle both call
 * SetEditorImages after updating their fields. The file also declares layout fields for the table
 * menu and dialogs, and constants naming the design styles and languages.
 */
namespace EasyWebEditorControl
{
	using System;
	using System.IO;
	using System.Drawing;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.ComponentModel;

	/// <summary>
	/// EasyWebEdit. An Online HTML-editor for ASP.NET.
	/// </summary>
	[
	ValidationProperty("HTMLValue"),
	ToolboxBitmap(typeof(System.Drawing.Bitmap)),
	ToolboxData("<{0}:EasyWebEdit runat=server></{0}:EasyWebEdit>"),
	Designer(typeof(EasyWebEditDesigner))
	]
	public partial class EasyWebEdit : System.Web.UI.WebControls.WebControl, INamingContainer
	{
		#region properties
		/// <summary>
		/// Two-row table of font choices, with the entries paired by column index. By default both
		/// rows are identical, so each font's label and value are the same string.
		/// </summary>
		[Browsable(false)]
		public string[,] Fontnames
		{
			get
			{
				// A new default array is built on every read, so a caller that changes the
				// returned defaults affects nothing later. An array read back from session state
				// is the same stored object, so changes to it do persist.
				string[,] result = new string[2, 10] 
								{
									{"Arial", "Arial Black", "Arial Narrow", "Comic Sans MS", "Courier New", "System", "Tahoma", "Times New Roman", "Verdana", "Wingdings"},
									{"Arial", "Arial Black", "Arial Narrow", "Comic Sans MS", "Courier New", "System", "Tahoma", "Times New Roman", "Verdana", "Wingdings"}
								};

				// The key is ClientID plus a fixed suffix, so two editors keep separate lists.
				// Reading it needs a current request with session state available. A stored value
				// replaces the defaults completely, and a stored object that is not a string[,]
				// makes the cast throw.
				object o = System.Web.HttpContext.Current.Session[this.ClientID.ToString() + "Fontnames"];
				if (o != null)
				{
					return (string[,])o;    
				}
    
				return result;
			}
			
			set
			{
				// Assigning null stores null under the key, so the getter falls back to the
				// built-in defaults again.
				System.Web.HttpContext.Current.Session[this.ClientID.ToString() + "Fontnames"] = value;
			}
		}
		
		[Browsable(false)]
		public string[,] Styles
		{
			get
			{
				// Row 0 holds the labels shown to the user, and row 1 holds the block tag for each
				// label in the same column. For example, column 1 pairs "Heading 1" with "<H1>".
				string[,] result = new string[2, 8]
				{
					{"Normal", "Heading 1", "Heading 2", "Heading 3", "Heading 4", "Heading 5", "Address", "Formatted"},
					{"<P>", "<H1>", "<H2>", "<H3>", "<H4>", "<H5>", "<address>", "<pre>"}
				};

				// Same per-editor session lookup as Fontnames, with the suffix "Styles", and a
				// stored array overrides all eight defaults.
				object o = System.Web.HttpContext.Current.Session[this.ClientID.ToString() + "Styles"];
				if (o != null)
				{
					return (string[,])o;    
				}
    
				return result;
			}
			
			set
			{
				System.Web.HttpContext.Current.Session[this.ClientID.ToString() + "Styles"] = value;
			}
		}
		
		[Browsable(false)]
		public string[,] Sizes
		{
			get
			{
				// Defaults are the seven sizes "1" to "7", with the same string in both rows.
				string[,] result = new string[2, 7]
									{
										{"1", "2", "3", "4", "5", "6", "7"},
										{"1", "2", "3", "4", "5", "6", "7"}
									};

				// Per-editor session lookup with the suffix "Styles" replaced by "Sizes". A stored
				// value takes precedence over the defaults.
				object o = System.Web.HttpContext.Current.Session[this.ClientID.ToString() + "Sizes"];
				if (o != null)
				{
					return (string[,])o;    
				}
    
				return result;
			}
			
			set
			{
				System.Web.HttpContext.Current.Session[this.ClientID.ToString() + "Sizes"] = value;
			}
		}
		
		private const int DROPDOWN_MARGIN = 8;

		/// <summary>
		/// Plain field-backed value, and LanguageConverter supplies the choices offered in the
		/// designer.
		/// </summary>
		[ TypeConverter(typeof(LanguageConverter)),
		Category("Appearance")
		]
		public string Language
		{   
			get { return language; }
			set { language = value; }
		}

		[ Category("Appearance"), Browsable(true),
		Description("The location of the images")
		]
		public string ImagesLocation
		{   
			// Returns the location exactly as it was assigned, including any "~/" prefix.
			get { return realImagesLocation; }
			set 
			{ 
				realImagesLocation = value;
				// String.Replace removes every "~/" occurrence, not only a leading one, so
				// "~/images/" becomes "images/". A null value throws here, before either
				// SetEditorImages or imagesLocation sees it.
				imagesLocation = realImagesLocation.Replace("~/", "");

				// Called only after both location fields are updated.
				SetEditorImages();
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies backcolor of the editor")
		]	
		public override System.Drawing.Color BackColor
		{
			// Overrides the base property with a private field, so this getter and setter bypass
			// the WebControl implementation.
			get { return backColor; }
			set { backColor = value; }
		}

		
		[ Category("Behavior"), Browsable(true),
		Description("Enabled state of the control")
		]
		public override bool Enabled
		{
			get { return enabled; }
			set 
			{ 
				// The field is stored first, and then the value is applied to all three drop-downs
				// and to the editing area.
				enabled = value;

				styleDropDown.Enabled = value;
				fontDropDown.Enabled = value;
				sizeDropDown.Enabled = value;
				// Boolean.ToString yields "True" or "False", and that string becomes the
				// contentEditable attribute value.
				EditorDIV.Attributes["contentEditable"] = value.ToString();

				// Disabling strips the four mouse handlers from every cell of both toolbar rows,
				// so clicks and hovers on the buttons run no script.
				if (!(value))
				{
					for (int i = 0; i < headerRow1.Cells.Count; i++)
					{
						headerRow1.Cells[i].Attributes.Remove("onmouseup");
						headerRow1.Cells[i].Attributes.Remove("onmousedown");
						headerRow1.Cells[i].Attributes.Remove("onmouseover");
						headerRow1.Cells[i].Attributes.Remove("onmouseout");
					}
					
					for (int i = 0; i < headerRow2.Cells.Count; i++)
					{
						headerRow2.Cells[i].Attributes.Remove("onmouseup");
						headerRow2.Cells[i].Attributes.Remove("onmousedown");
						headerRow2.Cells[i].Attributes.Remove("onmouseover");
						headerRow2.Cells[i].Attributes.Remove("onmouseout");
					}
				}
				else
				{
					for (int i = 0; i < headerRow1.Cells.Count; i++)
					{
						// Handler names are prefixed with ClientID, so each editor calls its own
						// functions. For example, ClientID "Editor1" produces
						// "Editor1mouseUp(this)".
						headerRow1.Cells[i].Attributes.Add("onmouseup", this.ClientID.ToString() + "mouseUp(this)");
						headerRow1.Cells[i].Attributes.Add("onmousedown", this.ClientID.ToString() + "mouseDown(this)");
						headerRow1.Cells[i].Attributes.Add("onmouseover", this.ClientID.ToString() + "mouseOver(this)");
						headerRow1.Cells[i].Attributes.Add("onmouseout", this.ClientID.ToString() + "mouseOut(this)");
					}
					
					// The second toolbar row gets the same four handlers as the first one.
					for (int i = 0; i < headerRow2.Cells.Count; i++)
					{
						headerRow2.Cells[i].Attributes.Add("onmouseup", this.ClientID.ToString() + "mouseUp(this)");
						headerRow2.Cells[i].Attributes.Add("onmousedown", this.ClientID.ToString() + "mouseDown(this)");
						headerRow2.Cells[i].Attributes.Add("onmouseover", this.ClientID.ToString() + "mouseOver(this)");
						headerRow2.Cells[i].Attributes.Add("onmouseout", this.ClientID.ToString() + "mouseOut(this)");
					}
				}
			}
		}

		
		[ Category("Behavior"), Browsable(false),
		Description("Specifies whether the text direction is right to left. "),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool RightToLeft
		{
			// The right to left setting
			get { return rightToLeft; }
			set 
			{
				rightToLeft = value;
				// The dir attribute always ends up set explicitly, either to "rtl" or "ltr", and
				// is never left absent.
				EditorDIV.Attributes.Remove("dir");
				if (value == true)
				{
					EditorDIV.Attributes["dir"] = "rtl".ToString();
				}
				else
				{
					EditorDIV.Attributes["dir"] = "ltr".ToString();
				}
			}
		}

		
		
		
		[ Category("Behavior"), Browsable(true),
		Description("Specifies whether the Design and HTML mode tabs are shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowModeTabs
		{
			get
			{
				// Backed by ViewState rather than a field, so the value travels with the page
				// state. An unset entry reads as true.
				object o = this.ViewState["ShowModeTabs"];
				return (o == null) ? true : (bool)o;
			}
			
			set
			{
				this.ViewState["ShowModeTabs"] = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the undo and redo buttons are shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowUndoRedoButtons
		{
			// The Show Undo and Redo Buttons
			get { return showUndoRedoButtons; }
			set
			{
				// The undo cell, the redo cell and their separator are hidden together, so no
				// stray separator is left behind.
				showUndoRedoButtons = value;
				undoButtonCell.Visible = value;
				redoButtonCell.Visible = value;
				undoredoSeparatorCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the print button is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowPrintButton
		{
			// The Show Print Button
			get { return showPrintButton; }
			set
			{
				showPrintButton = value;
				// The print button cell and its separator are toggled together.
				printButtonCell.Visible = value;
				printSeparatorCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the cut, copy and paste buttons are shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowCutCopyPasteButtons
		{
			// The Show Cut, Copy and Paste Buttons
			get { return showCutCopyPasteButtons; }
			set
			{
				showCutCopyPasteButtons = value;
				// Cut, copy, paste and their shared separator are toggled as a group.
				cutButtonCell.Visible = value;
				copyButtonCell.Visible = value;
				pasteButtonCell.Visible = value;
				cutcopypasteSeparatorCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the word paste button is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowWordPasteButton
		{
			// The Show Word Paste Button
			get { return showWordPasteButton; }
			set
			{
				showWordPasteButton = value;
				// Only the button cell is toggled, because this button has no separator of its
				// own.
				wordpasteButtonCell.Visible = value;
			}
		}

		
		[ Category("Behavior"), Browsable(true),
		Description("Specifies whether the client side function ContentChanged is called."),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool CallContentChangedFunction
		{
			get { return callContentChangedFunction; }
			// Plain field-backed flag, and the setter touches no child control.
			set { callContentChangedFunction = value; }
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the left justify, center and right justify buttons are shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowJustifyButtons
		{
			get { return showJustifyButtons; }
			set
			{
				// Hides only the three alignment cells. The separator next to them,
				// fontdecorationjustifySeparatorCell, is controlled by ShowFontDecorationButtons
				// instead.
				showJustifyButtons = value;		
				leftalignButtonCell.Visible = value;
				centeralignButtonCell.Visible = value;
				rightalignButtonCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the bold, italic and underline buttons are shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowFontDecorationButtons
		{
			get { return showFontDecorationButtons; }
			set
			{
				// Besides bold, italic and underline, this also toggles the separator shared with
				// the justify buttons.
				showFontDecorationButtons = value;
				boldButtonCell.Visible = value;
				italicButtonCell.Visible = value;
				underlineButtonCell.Visible = value;
				fontdecorationjustifySeparatorCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the insert unordered list and insert numbered list buttons are shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowInsertListButtons
		{
			get { return showInsertListButtons; }
			set
			{
				// Only the two list cells are toggled. The separator after the list and indent
				// group belongs to ShowIndentOutdentButtons.
				showInsertListButtons = value;
				numlistButtonCell.Visible = value;
				bulletlistButtonCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the indent and outdent buttons are shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowIndentOutdentButtons
		{
			get { return showIndentOutdentButtons; }
			set
			{
				// Toggles the indent and outdent cells plus the separator that closes the list and
				// indent group.
				showIndentOutdentButtons = value;
				indentButtonCell.Visible = value;
				deindentButtonCell.Visible = value;
				insertlistindentoutdentSeparatorCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the foreground color and background color buttons are shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowColorButtons
		{
			get { return showColorButtons; }
			set
			{
				// The text-colour cell, the back-colour cell and their separator are toggled
				// together.
				showColorButtons = value;

				textColorButtonCell.Visible = value;
				backColorButtonCell.Visible = value;
				colorSeparatorCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the Guidelines button is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowGuidelinesButton
		{
			get { return showGuidelinesButton; }
			set
			{
				showGuidelinesButton = value;
				// Only the guidelines cell is toggled.
				guidelinesButtonCell.Visible = value;
			}
		}


		[ Category("Behavior"), Browsable(true),
		Description("Specifies the startup breakmode for the editor.  Default is true (paragraph)."),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool BreakModeParagraph
		{
			// Field only, and the setter does not change any child control.
			get { return breakModeParagraph; }
			set { breakModeParagraph = value; }
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the Paragraph/Break button is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowParagraphBreakButton
		{
			get { return showParagraphBreakButton; }
			set
			{
				showParagraphBreakButton = value;
				// Only the paragraph/break cell is toggled.
				paragraphbreakButtonCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the list of styles is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowStyleList
		{
			get { return showStyleList; }
			set
			{
				showStyleList = value;
				// Hides the cell holding the style list. Enabled, by contrast, acts on
				// styleDropDown itself.
				styleButtonCell.Visible = value;
			}
		}
	
		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the list of fontnames is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowFontList
		{
			get { return showFontList; }
			set
			{
				showFontList = value;
				// Toggles the cell holding the font list, separate from fontDropDown's Enabled
				// state.
				fontButtonCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the list of fontsizes is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowFontsizeList
		{
			get { return showFontsizeList; }
			set
			{
				showFontsizeList = value;
				// Toggles the cell holding the size list.
				fontsizeButtonCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the subscript and superscript buttons are shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowSubSuperscriptButtons
		{
			get { return showSubSuperscriptButtons; }
			set
			{
				// The subscript cell, the superscript cell and their separator are toggled
				// together.
				showSubSuperscriptButtons = value;
				subscriptButtonCell.Visible = value;
				superscriptButtonCell.Visible = value;
				subsuperscriptSeparatorCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the insert image button is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowInsertImageButton
		{
			get { return showInsertImageButton; }
			set
			{
				showInsertImageButton = value;
				// Only the image cell is toggled. The separator after the image and table group
				// belongs to ShowInsertTableButton.
				insertimageButtonCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the insert table button is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowInsertTableButton
		{
			get { return showInsertTableButton; }
			set
			{
				showInsertTableButton = value;
				// Also hides the separator shared with the insert-image button.
				inserttableButtonCell.Visible = value;
				insertimagetableSeparatorCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the create link button is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowCreateLinkButton
		{
			get { return showCreateLinkButton; }
			set
			{
				showCreateLinkButton = value;
				// Only the create-link cell is toggled.
				createlinkButtonCell.Visible = value;
			}
		}

		
		[ Category("Appearance"), Browsable(true),
		Description("Specifies whether the horizontal row button is shown"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool ShowInsertHRButton
		{
			get { return showInsertHRButton; }
			set
			{
				// Only the horizontal-rule cell is toggled.
				showInsertHRButton = value;
				insertHrButtonCell.Visible = value;
			}
		}

		
		[ Category("FileManager"), Browsable(true),
		Description("The location of the File Manager"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public string FileManager
		{
			get { return fileManager; }
			// Field only, and nothing is forwarded to ImageFilePicker.
			set { fileManager = value; }
		}
		
		[ Category("FileManager"), Browsable(true),
		Description("Base directory for uploaded files"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public string FileUploadDir
		{
			get { return fileUploadDir; }
			set 
			{   
				fileUploadDir = value; 
				// Forwarded to ImageFilePicker at assignment time, so the picker holds whatever
				// value was assigned last.
				ImageFilePicker.UploadDir = fileUploadDir;
			}
		}
		
		[ Category("FileManager"), Browsable(true),
		Description("Specifies whether directories are allowed to be created"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool AllowDirectoryCreation
		{
			get { return allowDirectoryCreation; }
			set 
			{
				allowDirectoryCreation = value;
				// Mirrored into the picker's AllowCreateDirs setting when assigned.
				ImageFilePicker.AllowCreateDirs = value;
			}
		}
		
		[ Category("FileManager"), Browsable(true),
		Description("Specifies whether deletion of files and directories is allowed"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool AllowFileDeletion
		{
			get { return allowFileDeletion; }
			set 
			{
				allowFileDeletion = value;
				// Mirrored into the picker's AllowDeleteFilesAndDirs setting when assigned.
				ImageFilePicker.AllowDeleteFilesAndDirs = value;
			}
		}
		
		[ Category("FileManager"), Browsable(true),
		Description("Specifies whether uploading of files is allowed"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public bool AllowFileUpload
		{
			get { return allowFileUpload; }
			set 
			{
				allowFileUpload = value;
				// Mirrored into the picker's AllowUpload setting when assigned.
				ImageFilePicker.AllowUpload = value;
			}
		}
		
		[ Category("FileManager"), Browsable(true),
		Description("Base directory for uploaded files"),
		Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public string AllowedUploadFileExtensions
		{
			get { return allowedUploadFileExtensions; }
			set 
			{
				allowedUploadFileExtensions = value;
				// The string is passed to the picker unchanged, with no parsing or validation at
				// this point.
				ImageFilePicker.AllowedUploadFileExts = value;
			}
		}
		
		[ Category("FileManager"), Browsable(true),
		Description("If set, restricts size of files that can be uploaded (in bytes)")
		]
		public long MaxUploadSize
		{
			get { return maxUploadSize; }
			set 
			{
				maxUploadSize = value;
				// The limit is a byte count held as a long and copied straight into
				// ImageFilePicker.UploadSizeLimit.
				ImageFilePicker.UploadSizeLimit = value;
			}
		}

		[ TypeConverter(typeof(StyleConverter)),
		Category("Appearance")
		]
		public string DesignStyle
		{   
			get { return designstyle; }
			set 
			{
				// SetEditorImages runs after the new style is stored, which matches the order used
				// by the ImagesLocation setter.
				designstyle = value;
				SetEditorImages();
			}
		}


		[ Category("Images"), Browsable(false),
		Description("The Save Button"),
		Editor(typeof(System.Web.UI.Design.ImageUrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public string SaveButtonImage
		{
			// Browsable(false) keeps the image properties below out of the designer's property
			// grid, although they stay settable in code and markup.
			get { return saveButtonImage; }
			set { saveButtonImage = value; }
		}

		[ Category("Images"), Browsable(false),
		Description("The Print Image"),
		Editor(typeof(System.Web.UI.Design.ImageUrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public string PrintImage
		{
			get { return printImage; }
			set { printImage = value; }
		}


		[ Category("Images"), Browsable(false),
		Description("The Text Color Image"),
		Editor(typeof(System.Web.UI.Design.ImageUrlEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public string TextColorButtonImage
		{
			get { return textColorButtonImage; }
			set { textColorButtonImage = value; }
		}
		#endregion

		#region WEB CONTROL CODE
		#region constants, language
		/// <summary>
		/// Layout values for the table menu, the dialogs and the colour table. These are strings
		/// except the two Color fields and the two int heights.
		/// </summary>
		private string TableMenuTable;
		private string TableMenuRow;
		private string TableBackcolor;
		private string TableStyle;
		private string TableCol1Style;
		private string TableCol2Style;
		private string TableCol1Color;
		private string TableDialog;
		private string EditTableDialog;
		private string CellDialog;
		private string DialogWidth;
		private string DialogFontsize;
		private string DialogCellpadding;
		private string DialogTitleFontColor;
		private Color DialogBackColor;
		private Color DialogBackColor2;
		private string DialogStyle;
		private string TableMenuHeight;
		private string TableMenuWidth;
		private string TabBorderWidth;
		private string TableMenuTableFontsize;
		private int HeaderRowHeight;
		private int SeparatorHeight;
		private string ColorTableWidth;
		private string ColorTableHeight;
		private string ColorTableCellSize;

		/// <summary>
		/// Design style names, internal so that other types in the assembly can refer to them.
		/// </summary>
		internal const string DESIGN_STYLE_CONTEMPORARY_SMALL = "Contemporary small";
		internal const string DESIGN_STYLE_CONTEMPORARY_BIG = "Contemporary big";
		internal const string DESIGN_STYLE_CLASSIC = "Classic";

		/// <summary>
		/// Language names, used as exact strings.
		/// </summary>
		internal const string LANGUAGE_ENGLISH = "English";
		internal const string LANGUAGE_SPANISH = "Spanish";
		internal const string LANGUAGE_FRENCH = "French";
		internal const string LANGUAGE_ITALIAN = "Italian";
		internal const string LANGUAGE_RUSSIAN = "Russian";
		internal const string LANGUAGE_GERMAN = "German";
		internal const string LANGUAGE_DUTCH = "Dutch";
		internal const string LANGUAGE_POLISH = "Polish";
		internal const string LANGUAGE_SWEDISH = "Swedish";
		internal const string LANGUAGE_NORWEGIAN = "Norwegian";
		internal const string LANGUAGE_DANISH = "Danish";
		internal const string LANGUAGE_GREEK = "Greek";
		internal const string LANGUAGE_PORTUGUESE = "Portuguese";
		internal const string LANGUAGE_TURKISH = "Turkish";
		internal const string LANGUAGE_ISLANDIC = "Islandic";
		internal const string LANGUAGE_PERSIAN = "Persian";
		internal const string LANGUAGE_FINNISH = "Finnish";
		internal const string LANGUAGE_AZERBAIJANI = "Azerbaijani";

		/// <summary>
		/// Colours for toolbar feedback on mouse-over and mouse-down, internal so that other types
		/// in the assembly can read them.
		/// </summary>
		internal Color _mouseOverBorderColor;
		internal Color _mouseOverButtonColor;
		internal Color _mouseDownColor;

		#endregion

		
		#region Page load
		/// <summary>
		/// Starts at zero for each new instance of the control.
		/// </summary>
		private int counter = 0;
		#endregion       
		#endregion
	}
}
