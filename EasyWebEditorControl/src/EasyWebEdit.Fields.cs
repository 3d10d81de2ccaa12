/*
 * Holds the per-instance state of the EasyWebEdit web control: the layout tables and editor div,
 * one table cell per toolbar button or group separator, the caption strings, feature switches,
 * file-management limits and image paths. Every value is a field initializer, so each new control
 * starts with the same full-toolbar, English-captioned defaults. The captions and paths are plain
 * mutable fields, so a language or image-folder change has to overwrite each one. Two nested
 * string converters give a property grid a fixed list of choices, one of languages and one of
 * design styles, built from the class's constants.
 */
using System;
using System.ComponentModel;
using System.Web.UI;
using System.Drawing;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace EasyWebEditorControl
{
	public partial class EasyWebEdit : WebControl, INamingContainer 
	{	
		/// <summary>
		/// Field initializers run for each construction, so every control instance gets its own
		/// Table objects. Internal access lets the rest of the assembly fill them with rows and
		/// cells.
		/// </summary>
		internal Table mainTable = new Table();
		internal Table editorTable = new Table();
		internal Table editorTable2 = new Table();
		internal Table editorTable3 = new Table();
		/// <summary>
		/// Runtime toggle state for the guidelines and paragraph modes. Both start off, independent
		/// of the show flags further down.
		/// </summary>
		internal bool GuidelinesOn = false;
		internal bool ParagraphOn = false;
		/// <summary>
		/// The only public field here, so page code can read or flip the HTML mode directly,
		/// without going through a property.
		/// </summary>
		public  bool isHTMLMode = false;
		/// <summary>
		/// HtmlGenericControl built with "div" renders as a div element. Its tag cannot be changed
		/// later through this constructor argument.
		/// </summary>
		internal HtmlGenericControl EditorDIV = new HtmlGenericControl("div");
        /// <summary>
        /// The three lists start with no items, so anything shown in them has to be added after
        /// construction.
        /// </summary>
        private DropDownList styleDropDown = new DropDownList();
		private DropDownList fontDropDown = new DropDownList();
		private DropDownList sizeDropDown = new DropDownList();

        /// <summary>
        /// Each button and each group separator gets its own TableCell, because an ASP.NET control
        /// can sit in only one Controls collection at a time. Adding one cell to a second row would
        /// move it out of the first.
        /// </summary>
        private TableCell printButtonCell = new TableCell();
		private TableCell printSeparatorCell = new TableCell();

		private TableCell cutButtonCell = new TableCell();
		private TableCell copyButtonCell = new TableCell();
		private TableCell pasteButtonCell = new TableCell();
		private TableCell wordpasteButtonCell = new TableCell();
		private TableCell cutcopypasteSeparatorCell = new TableCell();

		private TableCell undoButtonCell = new TableCell();
		private TableCell redoButtonCell = new TableCell();
		private TableCell undoredoSeparatorCell = new TableCell();

		private TableCell leftalignButtonCell = new TableCell();
		private TableCell centeralignButtonCell = new TableCell();
		private TableCell rightalignButtonCell = new TableCell();

		private TableCell boldButtonCell = new TableCell();
		private TableCell italicButtonCell = new TableCell();
		private TableCell underlineButtonCell = new TableCell();
		private TableCell fontdecorationjustifySeparatorCell = new TableCell();
		
        private TableCell numlistButtonCell = new TableCell();
		private TableCell bulletlistButtonCell = new TableCell();
		private TableCell indentButtonCell = new TableCell();
		private TableCell deindentButtonCell = new TableCell();
		private TableCell insertlistindentoutdentSeparatorCell = new TableCell();
		
        private TableCell textColorButtonCell = new TableCell();
		private TableCell backColorButtonCell = new TableCell();
		private TableCell colorSeparatorCell = new TableCell();

		/// <summary>
		/// Unlike most groups above, the guidelines and paragraph cells have no separator cell of
		/// their own.
		/// </summary>
		private TableCell guidelinesButtonCell = new TableCell();		
		private TableCell paragraphbreakButtonCell = new TableCell();	
		
		private TableCell subscriptButtonCell = new TableCell();
		private TableCell superscriptButtonCell = new TableCell();
		private TableCell subsuperscriptSeparatorCell = new TableCell();

		private TableCell insertimageButtonCell = new TableCell();
		private TableCell inserttableButtonCell = new TableCell();
		private TableCell insertimagetableSeparatorCell = new TableCell();
		
        /// <summary>
        /// The link and horizontal-rule cells likewise come without a separator cell.
        /// </summary>
        private TableCell createlinkButtonCell = new TableCell();
		private TableCell insertHrButtonCell = new TableCell();
		
		private TableCell styleButtonCell = new TableCell();
		private TableCell fontButtonCell = new TableCell();
		private TableCell fontsizeButtonCell = new TableCell();
				
		/// <summary>
		/// Caption strings, defaulting to English to match the language field below. They are
		/// private and not readonly, so they can be reassigned in place.
		/// </summary>
		private string strPrint = "Print";
		private string strCut = "Cut";
		private string strCopy = "Copy";
		private string strPaste = "Paste";
		private string strPasteFromWord = "Paste from Word";
		private string strUndo = "Undo";
		private string strRedo = "Redo";
		private string strLeftJustify = "Left Justify";
		private string strCenter = "Center";
		private string strRightJustify = "Right Justify";
		private string strBoldText = "Bold Text";
		private string strItalicText = "Italic Text";
		private string strUnderlineText = "Underline Text";
		private string strInsertNumberedList = "Insert Numbered List";
		private string strInsertUnorderedList = "Insert Unordered List";
		private string strIndentText = "Indent Text";
		private string strOutdentText = "Outdent Text";
		private string strForegroundColor = "Foreground Color";
		private string strBackgroundColor = "Background Color";
		private string strGuidelinesOnOff = "Guidelines on/off";
		/// <summary>
		/// This caption holds literal angle brackets, so wherever it is written into markup it has
		/// to be HTML-encoded to show as text.
		/// </summary>
		private string strToggleBrP = "Toggle <P>/<BR>";
		private string strSubscriptText = "Subscript Text";
		private string strSuperscriptText = "Superscript Text";
		private string strInsertImage = "Insert Image";
		private string strInsertTable = "Insert Table";
		private string strCreateLink = "Create Link";
		private string strHorizontalRow = "Horizontal Row";
		private string strStyle = "Style";
		private string strFont = "Font";
		private string strSize = "Size";
		private string strNormal = "Normal";
        private string strNone = "None";

        /// <summary>
        /// Captions for the image-properties fields and their Cancel and Apply actions.
        /// </summary>
        private string strImageSource = "Images source";
		private string strAlternativeText = "Alternative text";
		private string strHeight = "Height";
		private string strWidth = "Width";
		private string strAlignment = "Alignment";
		private string strHorizontalSpace = "Horizontal space";
		private string strVerticalSpace = "Vertical space";
		private string strBorder = "Border";
		private string strCancel = "Cancel";
		private string strApply = "Apply";
		private string strLeft = "Left";
		private string strRight = "Right";

        /// <summary>
        /// Captions for the file list: columns, per-file actions, upload and folder creation.
        /// </summary>
        private string strSelectAFile = "Select a file";
		private string strRootDirectory = "Root Directory";
		private string strUploadAFile = "Upload a file";
		private string strCreateNewFolder = "Create new folder";
		private string strFileName = "File name";
		private string strModified = "Modified";
		private string strAction = "Action";
		private string strDelete = "Delete";
		private string strRename = "Rename";
		private string strView = "View";
		private string strUpdate = "Update";

        /// <summary>
        /// Captions for the new-table settings: size, border and cell spacing.
        /// </summary>
        private string strRows = "Rows";
		private string strColumns = "Columns";
		private string strTableAttributes = "Table attributes";
		private string strBorderSize = "Border size";
		private string strBorderColor = "Border color";
		private string strCellPadding = "Cell padding";
		private string strCellSpacing = "Cell spacing";
        
		/// <summary>
		/// Captions for the per-table and per-cell editing commands: properties, row and column
		/// insert or delete, and column span.
		/// </summary>
		private string strEditTableProperties = "Edit table properties";
		private string strEditCellProperties = "Edit cell properties";
		private string strInsertColumnRight = "Insert column to the right";
		private string strInsertColumnLeft = "Insert column to the left";
		private string strInsertRowAbove = "Insert row above";
		private string strInsertRowBelow = "Insert row below";
		private string strDeleteRow = "Delete row";
		private string strDeleteColumn = "Delete column";
		private string strIncreaseColumnSpan = "Increase column span";
		private string strDecreaseColumnSpan = "Decrease column span";
		private string strHorizontalAlignment = "Horizontal alignment";
		
		/// <summary>
		/// Two distinct TableRow instances, each with its own Cells collection, so the same cell
		/// cannot appear in both.
		/// </summary>
		private TableRow headerRow1 = new TableRow();
		private TableRow headerRow2 = new TableRow();		

		/// <summary>
		/// One picker per editor instance. It is created here whether or not the image button is
		/// shown.
		/// </summary>
		private FilePicker ImageFilePicker = new FilePicker();

		private string language = "English";
		/// <summary>
		/// Both image locations start as "/images". The button image paths below spell out that
		/// same prefix as literal text, so changing these two fields alone leaves those paths
		/// pointing at /images.
		/// </summary>
		internal string realImagesLocation = "/images";
		internal string imagesLocation = "/images";
		/// <summary>
		/// Lowercase field, distinct from the inherited WebControl.BackColor property. Setting one
		/// does not change the other.
		/// </summary>
		internal Color backColor = Color.LightBlue;
		/// <summary>
		/// Separate from the inherited Enabled property in the same way.
		/// </summary>
		internal bool enabled = true;
		internal bool rightToLeft = false;
		/// <summary>
		/// Every show flag starts true, so a new editor shows the full toolbar. Each part must be
		/// switched off explicitly.
		/// </summary>
		internal bool showUndoRedoButtons = true;
		internal bool showPrintButton = true;
		internal bool showCutCopyPasteButtons = true;
		internal bool showWordPasteButton = true;
		/// <summary>
		/// The one default-off switch in this block.
		/// </summary>
		internal bool callContentChangedFunction = false;
		internal bool showJustifyButtons = true;
		internal bool showFontDecorationButtons = true;
		internal bool showInsertListButtons = true;
		internal bool showIndentOutdentButtons = true;
		internal bool showColorButtons = true;
		internal bool showGuidelinesButton = true;
		/// <summary>
		/// breakModeParagraph defaults to true while ParagraphOn (declared above) starts false. These are
		/// separate fields, and nothing shown here keeps them in step.
		/// </summary>
		internal bool breakModeParagraph = true;
		internal bool showParagraphBreakButton = true;
		internal bool showStyleList = true;
		internal bool showFontList = true;
		internal bool showFontsizeList = true;
		internal bool showSubSuperscriptButtons = true;
		internal bool showInsertImageButton = true;
		internal bool showInsertTableButton = true;
		internal bool showCreateLinkButton = true;
		internal bool showInsertHRButton = true;
		/// <summary>
		/// A bare page name with no leading slash, unlike the image paths.
		/// </summary>
		internal string fileManager = "FileManager.aspx";
		internal string fileUploadDir = "Uploads";
		/// <summary>
		/// All three file-management permissions start off. Directory creation, deletion and upload
		/// must each be granted on its own.
		/// </summary>
		internal bool allowDirectoryCreation = false;
		internal bool allowFileDeletion = false;
		internal bool allowFileUpload = false;
		/// <summary>
		/// A comma-separated list without dots or spaces, holding four entries by default.
		/// </summary>
		internal string allowedUploadFileExtensions = "gif,jpg,jpeg,png";
		/// <summary>
		/// Declared long, so limits beyond the int range fit.
		/// </summary>
		internal long maxUploadSize = 100;
		/// <summary>
		/// Has no access modifier, so it is private. It starts as "Contemporary small", which may
		/// or may not match one of the style constants offered by StyleConverter.
		/// </summary>
		string designstyle = "Contemporary small";
		/// <summary>
		/// Each path below is root-relative under /images. The tab images come in Off and On pairs
		/// for the normal and HTML tabs.
		/// </summary>
		internal string printImage = "/images/1Print.gif";
		internal string saveButtonImage = "/images/1Save.gif";
		internal string textColorButtonImage = "/images/1Fgcolor.gif";
		internal string backColorButtonImage = "/images/1Highlight.gif";
		internal string guidelinesButtonImage = "/images/1Guidelines.gif";
		internal string paragraphButtonImage = "/images/1P.gif";
		internal string breakButtonImage = "/images/1BR.gif";
		internal string cutButtonImage = "/images/1Cut.gif";
		internal string boldImage = "/images/1Bold.gif";
		internal string italicImage = "/images/1Italic.gif";
		internal string underlineImage = "/images/1Underline.gif";
		internal string leftImage = "/images/1Left.gif";
		internal string centerImage = "/images/1Center.gif";
		internal string rightImage = "/images/1Right.gif";
		internal string numListImage = "/images/1Numlist.gif";
		internal string bulletListImage = "/images/1Bullist.gif"; 
		internal string indentImage = "/images/1Indent.gif";
		internal string deindentImage = "/images/1Deindent.gif";
		internal string copyImage = "/images/1Copy.gif";
		internal string pasteImage = "/images/1Paste.gif";
		internal string wordpasteImage = "/images/1WordPaste.gif"; 
		internal string undoImage = "/images/1Undo.gif";
		internal string redoImage = "/images/1Redo.gif";
		internal string subscriptImage = "/images/1Subscript.gif";
		internal string superscriptImage = "/images/1Superscript.gif";
		internal string linkImage = "/images/1Link.gif";
		internal string hrImage = "/images/1Hr.gif";
		internal string imageImage = "/images/1Image.gif";
		internal string tableImage = "/images/1Table.gif";
		internal string tableDownImage = "/images/1TableDown.gif";
		internal string modifytableImage = "/images/1button_modify_table.gif";
		internal string modifycellImage = "/images/1button_modify_cell.gif";
		internal string insertColAfter = "/images/1button_insert_col_after.gif";
		internal string insertColBefore = "/images/1button_insert_col_before.gif";
		internal string insertRowAbove = "/images/1button_insert_row_above.gif";
		internal string insertRowBelow = "/images/1button_insert_row_below.gif";
		internal string deleteRow = "/images/1button_delete_row.gif";
		internal string deleteCol = "/images/1button_delete_col.gif";
		internal string increaseColspan = "/images/1button_increase_colspan.gif";
		internal string decreaseColspan = "/images/1button_decrease_colspan.gif";
		internal string normalTabOff = "/images/1Normaltabtransp.gif";
		internal string normalTabOn = "/images/1Normaltabon.gif";
		internal string htmlTabOff = "/images/1Htmltabtransp.gif";
		internal string htmlTabOn = "/images/1Htmltabon.gif";

		/// <summary>
		/// Returning true from GetStandardValuesSupported makes a property grid show a dropdown.
		/// GetStandardValuesExclusive is not overridden and keeps TypeConverter's false, so free
		/// text can still be typed.
		/// </summary>
		internal class LanguageConverter : StringConverter
		{
			public override bool GetStandardValuesSupported(ITypeDescriptorContext context) 
			{ 
				return true; 
			} 

			public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) 
			{ 
				// The same static collection is returned on every call, whatever context is
				// passed.
				return defaultStyles; 
			} 
			
			/// <summary>
			/// Despite its name, this field holds the 18 language constants. It is built once per
			/// type, and the array order is the order a designer lists them.
			/// </summary>
			private static readonly TypeConverter.StandardValuesCollection defaultStyles = 
			  new TypeConverter.StandardValuesCollection(new string[] 
			{LANGUAGE_ENGLISH, LANGUAGE_SPANISH, LANGUAGE_FRENCH, LANGUAGE_ITALIAN, LANGUAGE_RUSSIAN, LANGUAGE_GERMAN,
				  LANGUAGE_DUTCH, LANGUAGE_POLISH, LANGUAGE_SWEDISH, LANGUAGE_NORWEGIAN, LANGUAGE_DANISH, 
				  LANGUAGE_GREEK, LANGUAGE_PORTUGUESE, LANGUAGE_TURKISH, 
				  LANGUAGE_ISLANDIC, LANGUAGE_PERSIAN, LANGUAGE_FINNISH, LANGUAGE_AZERBAIJANI});
		}
		// Create a custom type converter to specify, // that the designer will use to provide values for autocompletion.
		internal class StyleConverter : StringConverter
		{
			/// <summary>
			/// Same pattern as LanguageConverter, with the dropdown enabled but not exclusive.
			/// </summary>
			public override bool GetStandardValuesSupported(ITypeDescriptorContext context) 
			{ 
				return true; 
			} 

			public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) 
			{ 
				return defaultStyles; 
			} 
			
			/// <summary>
			/// Three design-style constants, listed in this order.
			/// </summary>
			private static readonly TypeConverter.StandardValuesCollection defaultStyles = 
			  new TypeConverter.StandardValuesCollection(new string[] 
			{DESIGN_STYLE_CONTEMPORARY_SMALL, DESIGN_STYLE_CONTEMPORARY_BIG, DESIGN_STYLE_CLASSIC});
		}

		/// <summary>
		/// The field initializers above run before the base WebControl constructor and this empty
		/// body, so every default is already in place when the body runs.
		/// </summary>
		public EasyWebEdit() 
		{ 
			             
		}

    }
}
