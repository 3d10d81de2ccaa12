/*
 * Backs a pop-up file browser that lists one directory under an upload root in a paged, sortable
 * DataGrid. Depending on per-caller session flags, it lets the user move between folders, pick a
 * file, upload, create folders, delete and rename. Settings are read from session entries whose
 * keys start with the TextBoxID query value. The current folder, sort column and order, and the
 * row being edited live in ViewState, while the page index lives in session. Each handler changes
 * that state and then calls showFiles to rebuild the grid. Picking a file writes its path into the
 * opener's text box and closes the pop-up, and errors are shown as alert scripts that also close
 * the window.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.IO;
using System.Text;

namespace EasyWebEditor
{
	/// <summary>
	/// A page instance is created per request, so every field below is rebuilt from session and
	/// ViewState on each load.
	/// </summary>
	public class FileManager : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox NewFolderText;
		protected System.Web.UI.HtmlControls.HtmlInputFile fileToUpload;
		protected System.Web.UI.WebControls.Label Header;
		protected System.Web.UI.WebControls.ImageButton GoRoot;
		protected System.Web.UI.WebControls.TextBox setRootTxt;
		protected System.Web.UI.WebControls.ImageButton UpBtn;
		protected System.Web.UI.WebControls.Image imgFSObject;
		protected System.Web.UI.WebControls.DataGrid dgFSList;
		protected System.Web.UI.WebControls.PlaceHolder UploadArea;
		protected System.Web.UI.WebControls.PlaceHolder CreateDirArea;
		protected System.Web.UI.WebControls.Image imgPreview;
		protected System.Web.UI.WebControls.Image imgPreview2;
		protected System.Web.UI.WebControls.Label FileName;
		protected System.Web.UI.WebControls.Label FileModified;
		protected System.Web.UI.WebControls.Label FileSize;
		protected System.Web.UI.WebControls.Label lblFileName;
		protected System.Web.UI.WebControls.Label lblFileModified;
		protected System.Web.UI.WebControls.Label lblFileSize;
		protected System.Web.UI.WebControls.ImageButton ibUpload;
		protected System.Web.UI.WebControls.ImageButton ibNewFolder;
		/// <summary>
		/// Permission flags start off and are switched on only by matching session entries in
		/// Page_Load.
		/// </summary>
		bool _AllowUpload=false;
		bool _AllowCreateDirs=false;
		bool _AllowDelete=false;
		bool _AllowRename=false;
		/// <summary>
		/// When true, incoming paths have the upload root stripped, and SelectFile adds it back to
		/// the chosen file.
		/// </summary>
		bool _UseAppRelPath=true;
		/// <summary>
		/// Virtual path of the upload root; after Page_Load it always ends with '/', so a relative
		/// folder can be appended directly.
		/// </summary>
		string _UploadDir="";
		/// <summary>
		/// Prefix for every session key, so several pickers in one session keep separate settings.
		/// </summary>
		string FPTextBoxID="";

		private void Page_Load(object sender, System.EventArgs e)
		{
			// A missing TextBoxID gives null, and C# concatenation then reads the unprefixed keys
			// such as "UploadDir".
			FPTextBoxID=Request.QueryString["TextBoxID"];
			// Without an upload root nothing else runs: no flags are read and the grid is never
			// bound.
			if (Session[FPTextBoxID+"UploadDir"]==null)
				ReportError("Sorry, cannot get necessary session data.","Check if your web browser and firewall allow cookies.\\nIf everything is OK, report the site administrator about this error.");
			else
			{
				_UploadDir=(string)Session[FPTextBoxID+"UploadDir"];
				// The trailing slash matters because later code builds paths as _UploadDir plus a
				// relative folder.
				_UploadDir=AddSlashIfNotExist(_UploadDir);

				if (Session[FPTextBoxID+"AllowUpload"]!=null)             _AllowUpload=Convert.ToBoolean(Session[FPTextBoxID+"AllowUpload"]);
				if (Session[FPTextBoxID+"AllowCreateDirs"]!=null)        _AllowCreateDirs=Convert.ToBoolean(Session[FPTextBoxID+"AllowCreateDirs"]);
				if (Session[FPTextBoxID+"AllowDeleteFilesAndDirs"]!=null) _AllowDelete=Convert.ToBoolean(Session[FPTextBoxID+"AllowDeleteFilesAndDirs"]);
				if (Session[FPTextBoxID+"AllowRenameFilesAndDirs"]!=null) _AllowRename=Convert.ToBoolean(Session[FPTextBoxID+"AllowRenameFilesAndDirs"]);
				
				// Hiding the areas only affects the page; the upload and folder handlers do not
				// check these flags again.
				UploadArea.Visible=_AllowUpload;
				CreateDirArea.Visible=_AllowCreateDirs;
				
				if (Session[FPTextBoxID+"UseAppRelPath"]!=null)           _UseAppRelPath=Convert.ToBoolean(Session[FPTextBoxID+"UseAppRelPath"]); 

				// Defaults are set only when absent, so a sort chosen by the user survives
				// postbacks; the first view is "FileName DESC".
				if (this.ViewState["SortColumn"]==null)
					this.ViewState["SortColumn"] = "FileName";
				if (this.ViewState["SortOrder"]==null)
					this.ViewState["SortOrder"] = "DESC";

               
				// Registered once under "cScript"; ShowDetails caps the preview at 100 px wide and
				// keeps the ratio, so a 400x300 image shows as 100x75.
				if (!Page.IsClientScriptBlockRegistered("cScript"))
				{
					string strScript="";
					strScript+="<script language=\"javascript\">\n";
					strScript+="function ShowDetails(imgsrc, name, modified, size) {\n";
					strScript+="	var img = new Image();\n";
					strScript+="	img.src = imgsrc;\n";
					strScript+="	if (img.width > 100) {\n";
					strScript+="		document.all.imgPreview.width = '100';\n";
					strScript+="		document.all.imgPreview.height = img.height * (100/img.width);\n";
					strScript+="	} else {\n";
					strScript+="		document.all.imgPreview.width = img.width;\n";
					strScript+="		document.all.imgPreview.height = img.height;\n";
					strScript+="	}\n";
					strScript+="	document.all.imgPreview.src = imgsrc;\n";
					strScript+="	document.all.imgPreview.style.visibility = 'visible';\n";
					strScript+="	document.all.lblFileName.innerText = name;\n";
					strScript+="	document.all.lblFileModified.innerText = modified;\n";
					strScript+="	document.all.lblFileSize.innerText = size;\n";
					strScript+="}\n";

					strScript+="function HideDetails() {\n";
					strScript+="	document.all.imgPreview.src = '';\n";
					strScript+="	document.all.imgPreview.style.visibility = 'hidden';\n";
					strScript+="	document.all.lblFileName.innerText = '';\n";
					strScript+="	document.all.lblFileModified.innerText = '';\n";
					strScript+="	document.all.lblFileSize.innerText = '';\n";
					strScript+="}\n";
					strScript+="</script>\n";
					Page.RegisterClientScriptBlock("cScript", strScript);
				}

				// On the first request the view starts at the root, unless the query value holds
				// an earlier chosen path.
				if (!IsPostBack)
				{
					ViewState["fpUploadFolderRelativePath"]="";
				    // The page index is kept in session so it persists across postbacks and later
				    // openings of the pop-up.
				    if (Session[FPTextBoxID+"CurrentPageIndex"]==null)
						Session[FPTextBoxID+"CurrentPageIndex"]=0;
                    if (Request.QueryString["value"]!=null && Request.QueryString["value"].ToString()!="")
					{
						// Example: value "files/docs/a.txt" with root "files/" gives "files/docs",
						// then "files/docs/", then Substring(6) gives "docs/".
						string parDir=getParentDirectory(Request.QueryString["value"].ToString());
                        parDir=AddSlashIfNotExist(parDir);
						// This drops as many leading characters as the root is long, without
						// checking that the root is actually the prefix.
						if (_UseAppRelPath)
							if (parDir.Length>_UploadDir.Length) parDir=parDir.Substring(_UploadDir.Length);
							else parDir=string.Empty;

						string fullDir=Server.MapPath(_UploadDir+parDir);
						DirectoryInfo Dir=new DirectoryInfo(fullDir);
						// The folder is accepted only if it exists and resolves inside the root;
						// otherwise the view stays at the root.
						if (Dir.Exists && IsInUploadDir(fullDir))
							ViewState["fpUploadFolderRelativePath"]=parDir;
					}
				}
                // Runs on every load, including postbacks, before control events fire; the
                // handlers then call showFiles again after changing state.
                showFiles();
			}
		}

		/// <summary>
		/// Sets the header and navigation buttons, loads the current folder and clamps the page
		/// index. It then fills a DataTable with one row per entry, sorts it through a DataView and
		/// binds the grid.
		/// </summary>
		private void showFiles()
		{
			// Kept as a string so the ToString comparisons and concatenations below never meet
			// null.
			if (ViewState["fpUploadFolderRelativePath"]==null) ViewState["fpUploadFolderRelativePath"]="";
			if (ViewState["fpUploadFolderRelativePath"].ToString()!="")
			{
				Header.Text="<b>"+ViewState["fpUploadFolderRelativePath"].ToString()+"</b> directory.";
				UpBtn.Visible=true;
				GoRoot.Visible=true;
			}
			else
			{ 
				Header.Text="<B>root directory.</b>"; 
				UpBtn.Visible=false;
				GoRoot.Visible=false;
			}
            
			// ValidatePath has already reported the problem when it returns null, so the grid is
			// left unbound.
			DirectoryInfo dir=ValidatePath(_UploadDir+(string)ViewState["fpUploadFolderRelativePath"]);
			if (dir==null) return;


			if (Session[FPTextBoxID+"CurrentPageIndex"]!=null)
			{  
				// Ceiling of entries over page size: 23 entries with PageSize 10 gives 2.3, then 3
				// pages. A stored index of 3 or more falls back to 0.
				float TotalPage=(float)dir.GetFileSystemInfos().Length/(float)dgFSList.PageSize;
				int IntegerPart=(int)TotalPage;
				if (IntegerPart<TotalPage) IntegerPart++;
				// Only the grid's index is reset here; the session value stays until the next page
				// change.
				if ((int)Session[FPTextBoxID+"CurrentPageIndex"]<IntegerPart)
					dgFSList.CurrentPageIndex=(int)Session[FPTextBoxID+"CurrentPageIndex"];
				else
					dgFSList.CurrentPageIndex=0;
			}
	
			FileSystemInfo[] myFSInfo=dir.GetFileSystemInfos();
			DataTable dt=new DataTable();
			dt.Columns.Add(new DataColumn("IsFile",System.Type.GetType("System.Boolean")));
			dt.Columns.Add(new DataColumn("FileName",System.Type.GetType("System.String")));
			dt.Columns.Add(new DataColumn("Size",System.Type.GetType("System.Int32")));
			dt.Columns.Add(new DataColumn("Modified",System.Type.GetType("System.DateTime")));
			foreach (FileSystemInfo fs in myFSInfo)
			{
				DataRow dr;
				dr=dt.NewRow();
				dr["FileName"]=fs.Name;
				dr["Modified"]=fs.LastWriteTime;
			    // The runtime type name decides the row kind; directory rows leave Size empty
			    // (DBNull).
			    switch (fs.GetType().ToString())
				{
				    case "System.IO.DirectoryInfo" :
					{
						dr["IsFile"]=false;
						break;
					}
				    case "System.IO.FileInfo" :
					{
						dr["IsFile"]=true;
						dr["Size"]=((FileInfo)fs).Length;
						break;
					}
				}
				dt.Rows.Add(dr);
			}
			DataView myDataView=dt.DefaultView;
			// Sort string is column then direction, for example "Size ASC".
			myDataView.Sort=(string)ViewState["SortColumn"]+" "+(string)ViewState["SortOrder"];
			dgFSList.DataSource=myDataView;

			// Restoring the edit index keeps the row being renamed in edit mode through every
			// rebind; -1 means none.
			if (ViewState["EditItemIndex"]!=null)
			dgFSList.EditItemIndex=(int)ViewState["EditItemIndex"];

			dgFSList.DataBind();
		}
	   
		/// <summary>
		/// For normal rows, fills the name link, shows delete and rename only when allowed, adds
		/// the image preview hover and a delete confirmation. For every data row it sets the date,
		/// icon, size text and the FSOType attribute that ItemCommand reads back.
		/// </summary>
		private void dgFSList_ItemDataBound(object sender, DataGridItemEventArgs e)
		{
			string strSize="";
			string strImgSrc="";
			string strModified="";
			string strFileSize="";
			string strFileName="";

			if (e.Item.ItemType==ListItemType.Item||
				e.Item.ItemType==ListItemType.AlternatingItem||
				e.Item.ItemType==ListItemType.SelectedItem)
			{
				// Selected rows skip the links and preview; edit rows never enter the outer block.
				if (e.Item.ItemType!=ListItemType.SelectedItem)
				{
					((LinkButton)e.Item.FindControl("lbFileName")).Text=((DataRowView)e.Item.DataItem)["FileName"].ToString();
					((LinkButton)e.Item.FindControl("imbDel")).Visible=_AllowDelete;
					((LinkButton)e.Item.FindControl("imbRen")).Visible=_AllowRename;

					//image attach
					ViewState["fpUploadFolderRelativePath"]=AddSlashIfNotExist(ViewState["fpUploadFolderRelativePath"].ToString());
					// The name also feeds the preview script, so it is read before the image
					// check.
					strFileName=((DataRowView)e.Item.DataItem)["FileName"].ToString();
					// Only files whose extension IsImageFile recognizes get the hover preview.
					if (((bool)((DataRowView)e.Item.DataItem)["isFile"]) && IsImageFile(strFileName))
					{              
						((LinkButton)e.Item.FindControl("lbview")).Visible=true;
						// Virtual URL of the image as the browser loads it, built from the root
						// and the current folder, which now ends with '/'.
						strImgSrc=_UploadDir+ViewState["fpUploadFolderRelativePath"].ToString()+((DataRowView)e.Item.DataItem)["FileName"].ToString();
						strModified="Modified: "+((DataRowView)e.Item.DataItem)["Modified"].ToString();
						strFileSize="Size: "+GetFileSize((int)((DataRowView)e.Item.DataItem)["Size"]);
						((LinkButton)e.Item.FindControl("lbView")).Attributes.Add("onmouseover","ShowDetails('"+JsEscape(strImgSrc)+"', '"+JsEscape(strFileName)+"', '"+JsEscape(strModified)+"', '"+JsEscape(strFileSize)+"');");
						((LinkButton)e.Item.FindControl("lbView")).Attributes.Add("onmouseout","HideDetails()");
					}                    
					else
					((LinkButton)e.Item.FindControl("lbview")).Visible=false;


					// The confirm returns false on Cancel, which stops the postback from firing
					// the Del command.
					LinkButton del=(LinkButton)e.Item.FindControl("imbDel");
					string JavaScriptString="return confirm('Do you want to proceed?');";
					del.Attributes["onclick"]=JavaScriptString;
				}
				((Label)e.Item.FindControl("lbModified")).Text=((DataRowView)e.Item.DataItem)["Modified"].ToString();
				// Folders get the folder icon and "Dir", files get the file icon and a size from
				// GetFileSize.
				Image m_Image=(Image)e.Item.FindControl("imgFSObject");
				if (!(bool)((DataRowView)e.Item.DataItem)["isFile"])
				{
					m_Image.ImageUrl="images/folder.gif";
					m_Image.AlternateText="Folder";
					((Label)e.Item.FindControl("lblSize")).Text="Dir";
					((WebControl)e.Item).Attributes.Add("FSOType","Folder");
				}
				else if ((bool)((DataRowView)e.Item.DataItem)["isFile"]==true)
				{
					m_Image.ImageUrl="images/file.gif";
					m_Image.AlternateText="File";
					strSize=GetFileSize((int)((DataRowView)e.Item.DataItem)["Size"]);
					((Label)e.Item.FindControl("lblSize")).Text=strSize;
					((WebControl)e.Item).Attributes.Add("FSOType","File");    
				}
			}                     
		}

		/// <summary>
		/// Takes the text after the last dot and compares it case-sensitively, so "a.JPG" is not an
		/// image. A name with no dot gives index -1, so the whole name is compared.
		/// </summary>
		private bool IsImageFile(string fName)
		{
			string ext=fName.Substring(fName.LastIndexOf(".")+1);
			if (ext=="gif" || ext=="jpg" || ext=="jpeg" || ext=="jpe" || ext=="png")
				return true;
			else
				return false;
		}

		/// <summary>
		/// Dispatches on CommandName. Del, Rename and Update act only when their flag is set, and
		/// Cancel always acts.
		/// </summary>
		private void dgFSList_ItemCommand(object sender, DataGridCommandEventArgs e)
		{
			string FileOrFolder;
			string FileFolderName;
			// FSOClick opens a folder or selects a file, based on the FSOType attribute set during
			// binding.
			if (e.CommandName=="FSOClick")
			{
				FileOrFolder=((LinkButton)e.Item.FindControl("lbFileName")).Text;
				// A trailing slash is needed so that "docs/" plus "a.txt" forms a valid relative
				// path.
				ViewState["fpUploadFolderRelativePath"]=AddSlashIfNotExist(ViewState["fpUploadFolderRelativePath"].ToString());

				switch (((WebControl)e.Item).Attributes["FSOType"])
				{
				    case "Folder" :
					{
						ChangePath(FileOrFolder);
						showFiles();
						break;
					}
				    case "File" :
					{
						// Passes a path relative to the root, such as "docs/a.txt"; SelectFile
						// adds the root when _UseAppRelPath is set.
						SelectFile((string)ViewState["fpUploadFolderRelativePath"]+FileOrFolder);
						break;
					}
				}
			}   
			else if (e.CommandName=="Del" && _AllowDelete)
			{
				FileFolderName=((LinkButton)e.Item.FindControl("lbFileName")).Text;
				switch (((WebControl)e.Item).Attributes["FSOType"])
				{
				    case "File" :
						// The path comes from the row's link text joined to the current folder,
						// then mapped to disk.
						FileInfo file=new FileInfo((Server.MapPath(_UploadDir+ViewState["fpUploadFolderRelativePath"].ToString()+FileFolderName)));
						try
						{
							if (!IsInUploadDir(file.FullName))
								ReportError("Cannot delete the file.","The file must not be outside the upload directory.");
							else
								file.Delete();
						}
						catch
						{
							ReportError("Cannot delete the file.","The file can be busy, in use by an application \\nor you do not have write permissions for the current directory or for the file.");
						}  
						break;

				    case "Folder" :
						try
						{
							// Delete(true) removes the folder together with everything inside it.
							DirectoryInfo dir=new DirectoryInfo(
								Server.MapPath(_UploadDir
								+ViewState["fpUploadFolderRelativePath"].ToString()
								+FileFolderName));
							if (!IsInUploadDir(dir.FullName))
								ReportError("Could not delete folder.","The folder must not be outside the upload directory.");
							else
								dir.Delete(true);
						}
						catch
						{
							ReportError("Could not delete folder.","Check that the folder exists and you have \\nwrite permissions for the current directory.");
						}  
						break;
				}
				// The grid is rebuilt whether or not the delete succeeded.
				showFiles();
			}
			else if (e.CommandName=="Rename" && _AllowRename) 
			{	
				// Cell 1, control 1 is taken to be the name link. The old name is saved because
				// the edit template replaces the link with a TextBox.
				ViewState["PrevFileFolderName"]=((LinkButton)e.Item.Cells[1].Controls[1]).Text;
				// Saving the index lets showFiles keep this row in edit mode, and saving the type
				// lets Update pick File.Move or Directory.Move.
				ViewState["EditItemIndex"]=e.Item.ItemIndex;
				ViewState["FSOType"]=((WebControl)e.Item).Attributes["FSOType"];
				dgFSList.EditItemIndex=e.Item.ItemIndex;
				showFiles();
			}
			else if (e.CommandName=="Update" && _AllowRename) 
			{	
				// Reads the raw posted value by the TextBox's UniqueID rather than through its
				// Text property.
				string newName=Request.Form[((TextBox)e.Item.Cells[1].Controls[1]).UniqueID];
				string prevName=ViewState["PrevFileFolderName"].ToString();

				// Both names are resolved against the current folder and then mapped to physical
				// paths before the checks.
				newName=_UploadDir+ViewState["fpUploadFolderRelativePath"].ToString()+"/"+newName;
				prevName=_UploadDir+ViewState["fpUploadFolderRelativePath"].ToString()+"/"+prevName;

				newName=Server.MapPath(newName);
				prevName=Server.MapPath(prevName);

				try
				{
					// Both the source and the target must resolve inside the root before anything
					// is moved.
					if (!IsInUploadDir(newName) || !IsInUploadDir(prevName))
						ReportError("An error occured while renaming a file (folder)", "The name must not point outside the upload directory.");
					else
					{
						switch (ViewState["FSOType"].ToString())
						{
							case "File":
								File.Move(prevName, newName);
								break;
							case "Folder":
								Directory.Move(prevName, newName);
								break;
						}
					}
				}
				catch(System.IO.IOException)
				{
					ReportError("An error occured while renaming a file (folder)", "Check if a file(folder) with the same exists.");
				}
				catch(System.Exception)
				{
					ReportError("An error occured while renaming a file (folder)", "Ensure you have enougth write permissions.");
				}
				// Edit mode is cleared whether or not the rename worked.
				dgFSList.EditItemIndex=-1;
				ViewState["EditItemIndex"]=-1;
				showFiles();
			}
			else if (e.CommandName=="Cancel") 
			{
				dgFSList.EditItemIndex=-1;
				ViewState["EditItemIndex"]=-1;
				showFiles();
			}
		}

		/// <summary>
		/// Clicking the current column flips the order; another column changes only the column.
		/// From "FileName DESC", Size gives "Size DESC", and Size again gives "Size ASC".
		/// </summary>
		private void dgFSList_SortCommand(object sender, DataGridSortCommandEventArgs e)
		{
			if (ViewState["SortColumn"].ToString()==e.SortExpression)
				if (ViewState["SortOrder"].ToString()=="ASC")
					ViewState["SortOrder"]="DESC";
				else
					ViewState["SortOrder"]="ASC";
			else
				ViewState["SortColumn"] = e.SortExpression;

			showFiles();
		}

		/// <summary>
		/// The new index goes to session so it persists; showFiles still clamps it to the real page
		/// count.
		/// </summary>
		private void dgFSList_PageChaged(object sender, DataGridPageChangedEventArgs e)
		{
            Session[FPTextBoxID+"CurrentPageIndex"]=e.NewPageIndex;
			dgFSList.CurrentPageIndex=e.NewPageIndex;
			showFiles();
		}

		/// <summary>
		/// Uses decimal units with integer division: 1500 gives "1 Kb", 2500000 gives "2 Mb", and
		/// exactly 1000 gives "1000 b".
		/// </summary>
		private string GetFileSize(long Lenght)
		{
			if (Lenght>1000000)
				return (Lenght/1000000).ToString()+" Mb";
			else if (Lenght>1000)
				return (Lenght/1000).ToString()+" Kb";
			else return Lenght.ToString()+" b";
		}

		/// <summary>
		/// GetFullPath resolves ".." segments and trailing separators are trimmed before comparing
		/// case-insensitively. Requiring a separator after the root means root "C:\site\files" does
		/// not match "C:\site\files2".
		/// </summary>
		private bool IsInUploadDir(string FullPath)
		{
			string root=System.IO.Path.GetFullPath(Server.MapPath(_UploadDir)).TrimEnd('\\','/');
			string target=System.IO.Path.GetFullPath(FullPath).TrimEnd('\\','/');
			return target.Equals(root, StringComparison.OrdinalIgnoreCase)
				|| target.StartsWith(root+System.IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>
		/// Makes text safe inside single-quoted JavaScript strings. Backslashes are doubled first
		/// so later escapes are not doubled again, and &lt; and &gt; become \x3C and \x3E so
		/// "&lt;/script&gt;" cannot end the block.
		/// </summary>
		private string JsEscape(string s)
		{
			if (s==null) return "";
			return s.Replace("\\","\\\\").Replace("'","\\'").Replace("\"","\\\"").Replace("\r","\\r").Replace("\n","\\n").Replace("<","\\x3C").Replace(">","\\x3E");
		}

		/// <summary>
		/// "docs" becomes "docs/". An empty string stays empty, because LastIndexOf gives -1, which
		/// equals Length-1.
		/// </summary>
		private string AddSlashIfNotExist(string str)
		{
			if (str.LastIndexOf("/")!=str.Length-1)
				str+="/";
			return str;
		}

		/// <summary>
		/// "/" goes to the root, "../" goes to the parent, and any other value is appended as a
		/// subfolder, so "docs/" plus "img" gives "docs/img/".
		/// </summary>
		private void ChangePath(string Direction)
		{
			if (Direction=="/") ViewState["fpUploadFolderRelativePath"]="";
			else if (Direction=="../") ViewState["fpUploadFolderRelativePath"]=getParentDirectory((string)ViewState["fpUploadFolderRelativePath"]);
			else ViewState["fpUploadFolderRelativePath"]=ViewState["fpUploadFolderRelativePath"]+Direction+"/";
		}

		/// <summary>
		/// Registers a startup script once per request. If there is no opener the window just
		/// closes; otherwise the opener's element with the TextBoxID id gets the path, and then the
		/// window closes.
		/// </summary>
		public void SelectFile(string FileName) 
		{
            if (_UseAppRelPath) 
				FileName=_UploadDir+FileName;
			//in this case just update caller window and close pop-up.
			if (!Page.IsStartupScriptRegistered("UpdateCaller"))
			{
				StringBuilder StartupScript=new StringBuilder("<script language='javascript'>\n", 2000);
				StartupScript.Append("if (window.opener == null) ");
				StartupScript.Append("  { window.close(); }\n");
				StartupScript.Append("else \n");
				StartupScript.Append("{\n");
				StartupScript.Append("  var vCallerDocument = window.opener.document;\n  var vItem;\n");
				StartupScript.Append("  vItem = vCallerDocument.getElementById('"+JsEscape(Request.QueryString["TextBoxID"])+"');\n");
				StartupScript.Append("  vItem.value = '"+JsEscape(FileName)+"';\n");
				StartupScript.Append("}\n");
				StartupScript.Append("window.close();\n");
				StartupScript.Append("\n</script>");
				Page.RegisterStartupScript("UpdateCaller", StartupScript.ToString());
			}
		}

		/// <summary>
		/// Maps the virtual path and returns the directory only if it exists. Otherwise it reports
		/// an error chosen by exception type and returns null.
		/// </summary>
		private System.IO.DirectoryInfo ValidatePath(string Path)
		{
			try 
			{
				System.IO.DirectoryInfo dir=new DirectoryInfo(Server.MapPath(Path));
				if (dir.Exists) return dir;
				else ReportError("The directory "+Server.MapPath(Path).Replace("\\","\\\\")+" does not exist.","If you set the site root manually, try resetting it to the current directory: ./");
			}
			catch (System.IO.DirectoryNotFoundException ex)
			{
				ReportError("The path could not be found.","Try going to the root directory.");
				ex.ToString();
			}
			catch (System.Security.SecurityException ex)
			{
				ReportError("You do not have permissions to view this directory.","Please, or contact support service.");
				ex.ToString();
			}
			catch (System.ArgumentException ex)
			{
				ReportError("The path has invalid characters.","Try renaming the file and removing non-standard characters.");
				ex.ToString();
			}
			catch (Exception ex)
			{
				ReportError("Could not get directory information.","Try manually resetting the root path to ./");
				ex.ToString();
			}
			return null;
		}

		/// <summary>
		/// "./" gives "../" and an empty string stays empty. Otherwise one trailing slash and then
		/// the last segment are removed: "docs/img/" gives "docs". The result has no trailing
		/// slash, which callers add when needed.
		/// </summary>
		private string getParentDirectory(string RelativePath)
		{
			if (RelativePath=="./") return "../";
			else if (RelativePath=="") return "";
			else
			{
				// kill the trailing slash
				if (RelativePath.LastIndexOf("/") == RelativePath.Length-1) 
					RelativePath = RelativePath.Remove(RelativePath.LastIndexOf("/"),RelativePath.Length-RelativePath.LastIndexOf("/"));
						
				// For "docs/" no slash remains after trimming, so Remove(-1, ...) throws and the
				// catch returns "", which is the root.
				try 
				{
					// kill the file /folder name
					RelativePath = RelativePath.Remove(
						RelativePath.LastIndexOf("/"),
						RelativePath.Length-RelativePath.LastIndexOf("/")
						);
			    return RelativePath;
				}
				catch
				{
					return "";
				}
			}
		}

		/// <summary>
		/// Writes an alert script straight into the response and closes the window, while page
		/// processing continues. Callers pass "\\n" for line breaks and run user text through
		/// JsEscape, since the text lands in single-quoted strings.
		/// </summary>
		private void ReportError(string problem, string suggestion)
		{
            StringBuilder cScript=new StringBuilder("<script language='javascript'>\n");
			cScript.Append("var Msg='There is a problem: \\n';\n");
			cScript.Append("Msg +='"+problem+"\\n';\n");
			cScript.Append("Msg +='Suggestion: \\n"+suggestion+"\\n';\n");
			cScript.Append("alert(Msg);\n");
			cScript.Append("window.close();\n");
			cScript.Append("</script>");
			
			Response.Write(cScript.ToString());
		    
		}
		
		#region Web Form Designer generated code
		/// <summary>
		/// Handlers are wired before base.OnInit so they are in place before Load and postback
		/// events.
		/// </summary>
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.UpBtn.Click += new ImageClickEventHandler(UpBtn_Click);
			this.GoRoot.Click += new ImageClickEventHandler(GoRoot_Click);
			this.ibUpload.Click += new ImageClickEventHandler(ibUpload_Click);
			this.ibNewFolder.Click += new ImageClickEventHandler(ibNewFolder_Click);
			this.dgFSList.ItemCommand += new DataGridCommandEventHandler(dgFSList_ItemCommand);
			this.dgFSList.PageIndexChanged += new DataGridPageChangedEventHandler(dgFSList_PageChaged);
			this.dgFSList.SortCommand+=new DataGridSortCommandEventHandler(dgFSList_SortCommand);
			this.dgFSList.ItemDataBound += new DataGridItemEventHandler(dgFSList_ItemDataBound);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		/// <summary>
		/// Checks the extension against a comma list from session, where an empty list allows any
		/// type, and then the optional size limit. It saves into the current folder only if both
		/// pass and the target stays inside the root.
		/// </summary>
		private void ibUpload_Click(object sender, System.Web.UI.ImageClickEventArgs e)
		{
			bool fileExtOk=false;
			string AllowedUploadFileExtensions = "";
			if (Session[FPTextBoxID+"AllowedUploadFileExtensions"] == null)
				AllowedUploadFileExtensions = "";
			else
				AllowedUploadFileExtensions = Session[FPTextBoxID+"AllowedUploadFileExtensions"].ToString();
			// An empty FileName means no file was chosen in the upload control.
			if (fileToUpload.PostedFile.FileName=="")
				ReportError("No file selected for upload.","Please click Browse and select the file you wish to upload.");
			else
			{
				try
				{
					string strFile=fileToUpload.PostedFile.FileName;
					long Lenght=this.fileToUpload.PostedFile.ContentLength;
					if (AllowedUploadFileExtensions != "")
					{
						char[] delimiter=new char[]{','};
						string[] anExtensions= AllowedUploadFileExtensions.Split(delimiter);
						// When a list is set, a file without an extension never matches it.
						if (System.IO.Path.HasExtension(strFile))
						{
							string UploadedFileExtension=System.IO.Path.GetExtension(strFile);
							UploadedFileExtension=UploadedFileExtension.Replace(".","");
							UploadedFileExtension=UploadedFileExtension.Trim();
							foreach (string sExtension in anExtensions)
							{
								string AllowedApplicationExtension=sExtension.Replace(".","");
								AllowedApplicationExtension=AllowedApplicationExtension.Trim();
								// Dots and spaces are removed and case is ignored, so ".JPG"
								// matches a list entry of " jpg".
								if (UploadedFileExtension.ToLower()==AllowedApplicationExtension.ToLower())
								{ 
									fileExtOk=true;
									break;
								}
							}
						}
					}
					else
					{
						fileExtOk = true;
					}
					// Reporting does not stop the method; fileExtOk stays false, which blocks the
					// save below.
					if (!fileExtOk)
						ReportError("Sorry, this file type is not served.","Please, upload files with the following expensions:\\n"+AllowedUploadFileExtensions);
					long UploadSizeLimit;

					if (Session[FPTextBoxID+"UploadSizeLimit"]!=null)
					{
						// A limit of 0 or less disables the size check.
						UploadSizeLimit = Convert.ToInt32(Session[FPTextBoxID+"UploadSizeLimit"]); 
						if (UploadSizeLimit>0 && Lenght>UploadSizeLimit)
						{
							Response.Write("<script>alert(\"Too large file. Max file size is "+GetFileSize(UploadSizeLimit)+".\"); </script>");
							fileExtOk=false;
						}
					}

					if (fileExtOk)
					{
						// Only the part after the last backslash is kept, since the posted name
						// may be a full client path: "C:\docs\pic.png" becomes "pic.png".
						string strRelativePath=_UploadDir+ViewState["fpUploadFolderRelativePath"].ToString()+"/"+strFile.Remove(0, strFile.LastIndexOf("\\")+1);
						string strFullPath=Server.MapPath(strRelativePath);
						if (!IsInUploadDir(strFullPath))
							ReportError("Upload failed.","The file name must not point outside the upload directory.");
						else
						{
							fileToUpload.PostedFile.SaveAs(strFullPath);	
							showFiles();
						}
					}
				}
				catch
				{
					ReportError("Upload failed.","The file may be too large or \\naccess to the upload directory denied.");
				}
			}
		}
    
		/// <summary>
		/// Builds the new folder under the current one and checks that it resolves inside the root
		/// before creating it; DirectoryInfo.Create does nothing if the folder already exists.
		/// </summary>
		private void ibNewFolder_Click(object sender, System.Web.UI.ImageClickEventArgs e)
		{
			if (NewFolderText.Text=="")
				ReportError("No folder name given for new folder.","Please type in a new folder name.");
			else
			{
				try
				{
					DirectoryInfo myDir=new DirectoryInfo(Server.MapPath(_UploadDir+ViewState["fpUploadFolderRelativePath"].ToString()+"/"+NewFolderText.Text));
					if (!IsInUploadDir(myDir.FullName))
						ReportError("Cannot not create folder: "+JsEscape(NewFolderText.Text.ToString()),"The folder name must not point outside the upload directory");
					else
					{
						myDir.Create();
						showFiles();
					}
				}
				catch
				{
					ReportError("Cannot not create folder: "+JsEscape(NewFolderText.Text.ToString()),"Ensure you have write permissions for the current directory");
				}
			}
		}
        
		/// <summary>
		/// Moves to the parent folder; the button is hidden at the root, where showFiles turns it
		/// off.
		/// </summary>
		private void UpBtn_Click(object sender, System.Web.UI.ImageClickEventArgs e)
		{
			ChangePath("../");
			showFiles();
		}

		/// <summary>
		/// Clears the relative path to return to the upload root and redraws.
		/// </summary>
		private void GoRoot_Click(object sender, System.Web.UI.ImageClickEventArgs e)
		{
			ChangePath("/");
			showFiles();
		}
    }
}
