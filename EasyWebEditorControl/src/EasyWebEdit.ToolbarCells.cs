/*
 * Builds parts of the editor's formatting toolbar as server controls and raw HTML. Three
 * near-identical methods fill the shared style, font and size drop-down fields from two-row
 * name/value tables. Each wires its list to client script that runs an editing command between two
 * state saves, then wraps it in a table cell. One helper makes image buttons whose click runs a
 * script command without posting back, and another returns a color option list as HTML text. Each
 * piece checks Enabled and ties client ids to EditorDIV.
 */
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Drawing.Design;
using System.Drawing;
using System.ComponentModel.Design;


namespace EasyWebEditorControl {
	public partial class EasyWebEdit : System.Web.UI.WebControls.WebControl, INamingContainer
	{		
		private string GetColorDropDown()
		{
            // Each six-hex-digit entry becomes one option whose value, label and swatch background
            // are that entry prefixed with '#'.
            string[] colorArray = new string[]{"FF0000", "FFFF00", "00FF00", "00FFFF", "0000FF", "FF00FF", 
                                              "FFFFFF", "F5F5F5", "DCDCDC", "D3D3D3", "C0C0C0",
                                              "A9A9A9", "808080", "696969", "000000", "2F4F4F",
                                              "708090", "778899", "4682B4", "4169E1", "6495ED",
                                              "B0C4DE", "7B68EE", "6A5ACD", "483D8B", "191970",
                                              "000080", "00008B", "0000CD", "1E90FF", "00BFFF",
                                              "87CEFA", "87CEEB", "ADD8E6", "B0E0E6", "F0FFFF",
                                              "E0FFFF", "AFEEEE", "00CED1", "5F9EA0", "48D1CC",
                                              "00FFFF", "40E0D0", "20B2AA", "008B8B", "008080",
                                              "7FFFD4", "66CDAA", "8FBC8F", "3CB371", "2E8B57",
                                              "006400", "008000", "228B22", "32CD32", "00FF00",
                                              "7FFF00", "7CFC00", "ADFF2F", "98FB98", "90EE90",
                                              "00FF7F", "00FA9A", "556B2F", "6B8E23", "808000",
                                              "BDB76B", "B8860B", "DAA520", "FFD700", "F0E68C",
                                              "EEE8AA", "FFEBCD", "FFE4B5", "F5DEB3", "FFDEAD",
                                              "DEB887", "D2B48C", "BC8F8F", "A0522D", "8B4513",
                                              "D2691E", "CD853F", "F4A460", "8B0000", "800000",
                                              "A52A2A", "B22222", "CD5C5C", "F08080", "FA8072",
                                              "E9967A", "FFA07A", "FF7F50", "FF6347", "FF8C00",
                                              "FFA500", "FF4500", "DC143C", "FF0000", "FF1493",
                                              "FF00FF", "FF69B4", "FFB6C1", "FFC0CB", "DB7093",
                                              "C71585", "800080", "8B008B", "9370DB", "8A2BE2",
                                              "4B0082", "9400D3", "9932CC", "BA55D3", "DA70D6",
                                              "EE82EE", "DDA0DD", "D8BFD8", "E6E6FA", "F8F8FF",
                                              "F0F8FF", "F5FFFA", "F0FFF0", "FAFAD2", "FFFACD",
                                              "FFF8DC", "FFFFE0", "FFFFF0", "FFFAF0", "FAF0E6",
                                              "FDF5E6", "FAEBD7", "FFE4C4", "FFDAB9", "FFEFD5",
                                              "FFF5EE", "FFF0F5", "FFE4E1", "FFFAFA"};			
			int i;
			// The first option is labelled with strNone, is preselected, and carries the value
			// None rather than a color.
			string strReturn = "<OPTION value='None' selected>" + strNone;
			for(i=0; i<=colorArray.GetUpperBound(0); i++)
			{
				strReturn+= "<OPTION value='#" + colorArray[i] + "' style='BACKGROUND-COLOR: #" + colorArray[i] + "'>#" + colorArray[i];
			}
			// The fragment closes a SELECT it never opens, so the caller must write the opening
			// tag before it. The options are not closed one by one and are left to the browser's
			// implicit closing.
			strReturn+="</OPTION></SELECT>";
			
			return strReturn;
		}

        /* Helper Methods */
        private ImageButton CreateCommandButton(string command, string altText, string imageURL, string optionalID)
		{
			ImageButton ibutton = new ImageButton();
			if(Enabled)
			{
				// Appending return false stops the image button from posting the form, so only the
				// client command runs. When disabled, the handler only cancels the click.
				ibutton.Attributes.Add("onClick", command + " ;return false;");
			}
			else
			{
				ibutton.Attributes.Add("onClick", "return false;");
			}
			ibutton.ImageUrl = imageURL;
			ibutton.ToolTip = altText;
			ibutton.BorderColor = BackColor;

			// An empty optionalID leaves the button without an id. Otherwise the id is EditorDIV's
			// client id followed by the suffix, so suffix "Bold" gives that client id with Bold
			// appended.
			if(optionalID != "")
			{
				ibutton.Attributes["id"] = this.EditorDIV.ClientID.ToString() + optionalID;
			}
			
			return ibutton;
		}

		private TableCell StyleCell(string activeEditor)
		{
			this.styleDropDown.Font.Size = 8;
			if(Enabled)
			{
				// The handler marks this editor active, saves state, applies formatBlock with the
				// chosen value, then saves again, so the change sits between two saved states.
				this.styleDropDown.Attributes.Add("onChange", "setActiveEditor('" + activeEditor + "');" + EditorDIV.ClientID + "saveCurrentState();cmdExec('formatBlock',this[this.selectedIndex].value);" + EditorDIV.ClientID + "saveCurrentState();");
			}
			else
			{
				this.styleDropDown.Attributes.Add("onChange", "");
			}

			// The header item goes first. Items are appended without clearing, so a second call on
			// the same drop-down would add the whole list again.
			this.styleDropDown.Items.Add(strStyle);
			// Styles is read as two rows: row 0 gives the display text and row 1 the value, one
			// column per entry. For a [2,3] table, GetUpperBound(1) is 2, giving three entries
			// after the header.
			for(int i=0;i<=this.Styles.GetUpperBound(1);i++)
			{
				ListItem li = new ListItem();
				li.Text = this.Styles[0,i];
				li.Value = this.Styles[1,i];
				this.styleDropDown.Items.Add(li);
			}
			// The server ID is built from EditorDIV.ID, while the script above uses
			// EditorDIV.ClientID.
			this.styleDropDown.ID = this.EditorDIV.ID + "styleDropDown";
			this.styleDropDown.Enabled = Enabled;
			TableCell FSTC = new TableCell();
			FSTC.Controls.Add(this.styleDropDown);
			return FSTC;
		}

		private TableCell FontCell(string activeEditor)
		{
			if(Enabled)
			{
				// Same sequence as the style list, but it runs fontname with the chosen value.
				this.fontDropDown.Attributes.Add("onChange", "setActiveEditor('" + activeEditor + "');" + EditorDIV.ClientID + "saveCurrentState();cmdExec('fontname',this[this.selectedIndex].value);" + EditorDIV.ClientID + "saveCurrentState();");
			}
			else
			{
				this.fontDropDown.Attributes.Add("onChange", "");
			}
			this.fontDropDown.Font.Size = 8;
			this.fontDropDown.Items.Add(strFont);
			// Fontnames uses the same two-row text/value layout as Styles.
			for(int i=0;i<=this.Fontnames.GetUpperBound(1);i++)
			{
				ListItem li = new ListItem();
				li.Text = this.Fontnames[0,i];
				li.Value = this.Fontnames[1,i];
				this.fontDropDown.Items.Add(li);
			}
			this.fontDropDown.ID = this.EditorDIV.ID + "fontDropDown";
			this.fontDropDown.Enabled = Enabled;
			TableCell FSTC = new TableCell();
			FSTC.Controls.Add(this.fontDropDown);
			return FSTC;

		}

		private TableCell SizeCell(string activeEditor)
		{
			this.sizeDropDown.Font.Size = 8;
			if(Enabled)
			{
				// Same sequence again, running fontsize with the chosen value.
				this.sizeDropDown.Attributes.Add("onChange", "setActiveEditor('" + activeEditor + "');" + EditorDIV.ClientID + "saveCurrentState();cmdExec('fontsize',this[this.selectedIndex].value);" + EditorDIV.ClientID + "saveCurrentState();");
			}
			else
			{
				this.sizeDropDown.Attributes.Add("onChange", "");
			}

			this.sizeDropDown.Items.Add(strSize);
			// Sizes uses the same layout, and its row 1 values go to fontsize unchanged.
			for(int i=0;i<=this.Sizes.GetUpperBound(1);i++)
			{
				ListItem li = new ListItem();
				li.Text = this.Sizes[0,i];
				li.Value = this.Sizes[1,i];
				this.sizeDropDown.Items.Add(li);
			}
			this.sizeDropDown.ID = this.EditorDIV.ID + "fontsizeDropDown";
			this.sizeDropDown.Enabled = Enabled;
			TableCell FSTC = new TableCell();
			FSTC.Controls.Add(this.sizeDropDown);
			return FSTC;

		}


	}
}
