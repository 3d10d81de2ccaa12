using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing; 
using System.Web;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;


namespace EasyWebEditorControl
{
	public class EasyWebEditDesigner : System.Web.UI.Design.ControlDesigner 
	{ 
		public override bool AllowResize
		{
			get
			{
				return true;
			}
		}

		
		public override string GetDesignTimeHtml()
		{

			// Set a variable equal to our designable control
			EasyWebEdit ewe = (EasyWebEdit)base.Component;
			
			// Set the return property to the html we expect VS.NET to create when lading the component
			string html = base.GetDesignTimeHtml();
			
			// For buttons containing images, we must specify the height and width
			// if we want them to appear the same size as in they do on the client.
		    string buttonHeight = "";
		    switch (ewe.DesignStyle) 
		    {
		    	case "Contemporary small" : buttonHeight = "18"; break;
				case "Contemporary big"   : buttonHeight = "24"; break;
				case "Classic"		    : buttonHeight = "22"; break;
				default : buttonHeight = "24"; break;
			}
			
			// Pseudo-code desciption of the algorithm used to craete appropriate HTML to render on design surface

			// Create a beginning TD with a bordercolor (it gets the border color from the client) containing
			// a 2px gif the exact height as the buttons
			
			
			// Create a table with the same width as it has when runtime and set all color attributes to represent
			// colors that conform to the client settings.
			
			// If ShowCutCopyPasteButtons is true, create a TDspan containing:
				// image buttons for:  cut, copy, paste
				// if ShowWordPasteButton is true, add an image button for Word paste
				// add the beginning TD with bordercolor containing a 2px gif 
			
			// If ShowUndoRedoButtons is true, create a TD containing:
				// undo and redo buttons
				// add the beginning TD with bordercolor containing a 2px gif 
			
			// If ShowJustifyButtons is true, create a TD containing:
				// left, center, right buttons

			// If ShowFontDecorationButtons is true, create a TD containing:
				// bold, italic, underline buttons

			// If either ShowJustifyButtons or ShowFontDecorationButtons are true,
				// add the beginning TD with bordercolor containing a 2px gif 

			// If ShowInsertListButtons is true, create a TD containing:
				// numbered list, bulleted list buttons

			// If ShowIndentOutdentButtons is true, create a TD containing:
				// indent, outdent buttons

			// If either ShowInsertListButtons or ShowIndentOutdentButtons are true,
				// add the beginning TD with bordercolor containing a 2px gif 

			// If ShowColorButtons is true, create a TD containing:
				// textcolor, backcolor buttons
				// add the beginning TD with bordercolor containing a 2px gif 
			
			// If ShowGuidelinesButton is true, add a TD containing:
				// guidelines button
			
			// If ShowParagraphBreakButton is true, add a TD containing:
				// para button
			
		    // close the table containing the buttons and create another table for where the rich text content
		    // of the control will appear
			
			// If ShowStyleList is true, add a TD containing:
				// a style select list (containing two options)
			
			// If ShowFontList is true, add a TD containing:
				// a font select list (containing two options)
				
			// If ShowFontsizeList is true, add a TD containing:
				// a font size select list (containing one option)
			
			// If ShowSubSuperscriptButtons is true, add a TD containing:
				// sub, super buttons
				// add the beginning TD with bordercolor containing a 2px gif 
			
			// If ShowInsertImageButton is true, add a TD containing:
				// image button
			
			// If ShowInsertTableButton is true, add a TD containing:
				// table button
			
			// If either ShowInsertImageButton or ShowInsertTableButton are true,
				// add the beginning TD with bordercolor containing a 2px gif 
			
			// If ShowCreateLinkButton is true, add a TD containing:
				// link button
		
			// If ShowInsertHRButton is true, add a TD containing:
				// hr button
		
		    // close the table containing the buttons, add the mode tabs and copyright text and close the first outer table
			
			string tabEdgeColorOn;
			string tabEdgeColorOff;
			string buttonTDTag;
			
			// The colors of the buttons is determined by the colors on the ewe-live control
			// This is accomplished by using the ColorTranslator class which can take a color
			// and translate it to a hex textual color version that we need.
			// For the separators, we create an average color between the background color and black.
			tabEdgeColorOn = ColorTranslator.ToHtml(ewe.backColor).ToString();
			tabEdgeColorOff = ColorTranslator.ToHtml(ewe.GetIntermediateColor(ewe.backColor, Color.Black)).ToString();
			
			buttonTDTag = "<td style='background-color:" + tabEdgeColorOff + ";border-width:0px;border-style:None;'>";
			buttonTDTag = buttonTDTag + "<td style='background-color:" + tabEdgeColorOff + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:solid;'>";
			buttonTDTag = buttonTDTag + "<img src='" + ewe.imagesLocation + "/VSeparator.gif' height='" + buttonHeight + "' width='2' >";
			buttonTDTag = buttonTDTag + "</td></td>";
			
			// Now that we've set the colors appropriately...
			
			// Make sure the control knows what image should be displayed given the client settings
			ewe.SetEditorImages();
			
			// Start building a giant html string that we return to render on design surface			                  
			html = @"";

			html = html + "<table width='" + ewe.Width + @"' cellspacing='1' cellpadding='1' bordercolor='" + tabEdgeColorOn + "' border='0' style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:4px;border-style:solid;'>";
			html = html + "\t\t<tr><td><table cellspacing='2' cellpadding='0' border='0' style='border-width:0px;'>";
			html = html + "\t\t\t<tr>";
			
			
			// Begin logic to display in the selected properties...
			
			if (ewe.ShowCutCopyPasteButtons)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.cutButtonImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.copyImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.pasteImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				if (ewe.ShowWordPasteButton) html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.wordpasteImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + buttonTDTag;
			}		
			
			if (ewe.ShowUndoRedoButtons)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.UndoImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.redoImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";	
				html = html + buttonTDTag;
			}		
			
			if (ewe.ShowJustifyButtons)
			{			
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.leftImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.centerImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.rightImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
			}
			
			if (ewe.ShowFontDecorationButtons)
			{			
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.boldImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.italicImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.underlineImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
			}

			if (ewe.ShowJustifyButtons || ewe.ShowFontDecorationButtons) 
			{
				html = html + buttonTDTag;
			}	
			
					
			if (ewe.ShowInsertListButtons)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.numListImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.bulletListImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
			}
			
			if (ewe.ShowIndentOutdentButtons)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.indentImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.deindentImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
			}
			
			if (ewe.ShowInsertListButtons || ewe.ShowIndentOutdentButtons) 
			{
				html = html + buttonTDTag;
			}	
			
			
			if (ewe.ShowColorButtons)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.textColorButtonImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.backColorButtonImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + buttonTDTag;
			}			
			
			if (ewe.ShowGuidelinesButton)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.guidelinesButtonImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
			}	
			
			if (ewe.ShowParagraphBreakButton)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.paragraphButtonImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
			}
			
			
			// End logic to display in the selected properties...	

			html = html + "</tr></table>";
			html = html + "<table cellspacing='2' cellpadding='0' border='0' ><tr style='height:20px;'>";
			
			if (ewe.ShowStyleList)
			{
				html = html +"<td><select style='font-size:8pt;'><option value='Style'>Style</option><option value='Definition Term'>Definition Term</option></select></td>";
			}
			
			if (ewe.ShowFontList)
			{
				html = html +"<td><select style='font-size:8pt;'><option value='Font'>Font</option><option value='Times New Roman'>Times New Roman</option></select></td>";
			}
			
			if (ewe.ShowFontsizeList)
			{
				html = html +"<td><select style='font-size:8pt;'><option value='Size'>Size</option><option value='14'>14</option></select></td>";
			}	

			if (ewe.ShowSubSuperscriptButtons)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.subscriptImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.superscriptImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
				html = html + buttonTDTag;
			}
			
	
			if (ewe.ShowInsertImageButton)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.imageImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
			}
			
			if (ewe.ShowInsertTableButton)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.tableImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
			}
		
			if (ewe.ShowInsertImageButton || ewe.ShowInsertTableButton) 
			{
				html = html + buttonTDTag;
			}	
					
			if (ewe.ShowCreateLinkButton)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.linkImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
			}
				
			if (ewe.ShowInsertHRButton)
			{
				html = html + "<td style='background-color:" + tabEdgeColorOn + ";border-color:" + tabEdgeColorOn + ";border-width:1px;border-style:Solid;'><input type='image' src='" + ewe.hrImage + "' border='0' style='border-color:" + tabEdgeColorOn + ";' /></td>";
			}
			
			html = html + "\t\t\t</tr>";
			html = html + "\t\t\t</table></td>";
			html = html + "\t\t\t</tr><tr><td colspan='2'><div style='padding: 5px; HEIGHT: " + ewe.Height + "; WIDTH: 100%; OVERFLOW-Y: auto; OVERFLOW-X: auto;BACKGROUND-COLOR: white; BORDER-WIDTH: 2px; BORDER-STYLE: inset; SCROLLBAR-FACE-COLOR: " + tabEdgeColorOn + ";'></div></td></tr>";

			String tabTabBrClass = "style='border-color:rgb(0,32,128)' border='1px'";
			
			if (ewe.DesignStyle == "Classic")
			{
				tabTabBrClass = " ";
			}

			html = html + "<tr><td>";
			html = html + "<table cellspacing=0 cellpadding=0 border=0 width='100%'><tr><td><img src='/images/Spacer.gif' width='20' height='1'>";
			if (ewe.ShowModeTabs)
			{
				html = html + "<SPAN style='cursor:hand'><img src='" + ewe.normalTabOn + "' " + tabTabBrClass + "></SPAN>";
				html = html + "<SPAN><img src='" + ewe.htmlTabOff + "' border='0'></SPAN>";
			}
			html = html + "</td><td align='right'>";
			html = html + "<span style='font-family:Arial;font-size:10px;'>EasyWebEdit &copy; 2003&nbsp;</span>";
			html = html + "</td></tr></table>";
			html = html + "</td></tr>";
			html = html +"</table>";
			return html;		
		}

	}
}
