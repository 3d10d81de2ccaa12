using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace EasyWebEditorControl
{
	/// <summary>
	/// FilePicker. The editor's image source box with a browse button that opens the file manager
	/// page (FileManager.aspx) in a popup. The file manager reads its settings from the session
	/// under this control's ClientID and writes the picked path back into the box.
	/// </summary>
	public class FilePicker : WebControl
	{
		private string uploadDir = "Uploads";
		private string browseImageURL = "/images/browse.gif";
		private string fileManagerURL = "FileManager.aspx";
		private bool allowCreateDirs = false;
		private bool allowDeleteFilesAndDirs = false;
		private bool allowUpload = false;
		private string allowedUploadFileExts = "";
		private long uploadSizeLimit = 0;

		public string UploadDir { get { return uploadDir; } set { uploadDir = value; } }
		public string BrowseImageURL { get { return browseImageURL; } set { browseImageURL = value; } }
		public string FileManagerURL { get { return fileManagerURL; } set { fileManagerURL = value; } }
		public bool AllowCreateDirs { get { return allowCreateDirs; } set { allowCreateDirs = value; } }
		public bool AllowDeleteFilesAndDirs { get { return allowDeleteFilesAndDirs; } set { allowDeleteFilesAndDirs = value; } }
		public bool AllowUpload { get { return allowUpload; } set { allowUpload = value; } }
		public string AllowedUploadFileExts { get { return allowedUploadFileExts; } set { allowedUploadFileExts = value; } }
		public long UploadSizeLimit { get { return uploadSizeLimit; } set { uploadSizeLimit = value; } }

		/// <summary>
		/// The settings go into the session before the page is sent, so the popup finds them.
		/// </summary>
		protected override void OnPreRender(EventArgs e)
		{
			base.OnPreRender(e);
			System.Web.SessionState.HttpSessionState session = Page.Session;
			session[ClientID + "UploadDir"] = uploadDir;
			session[ClientID + "AllowUpload"] = allowUpload;
			session[ClientID + "AllowCreateDirs"] = allowCreateDirs;
			session[ClientID + "AllowDeleteFilesAndDirs"] = allowDeleteFilesAndDirs;
			// The editor has no rename setting: renaming goes with the right to delete.
			session[ClientID + "AllowRenameFilesAndDirs"] = allowDeleteFilesAndDirs;
			session[ClientID + "AllowedUploadFileExtensions"] = allowedUploadFileExts;
			session[ClientID + "UploadSizeLimit"] = uploadSizeLimit;
		}

		protected override void Render(HtmlTextWriter writer)
		{
			string url = ResolveUrl(fileManagerURL) + "?TextBoxID=" + ClientID + "&value=";
			writer.Write("<input type='text' id='" + ClientID + "' name='" + UniqueID + "' size='30'" + (Enabled ? "" : " disabled") + ">");
			writer.Write("<img src='" + ResolveUrl(browseImageURL) + "' border='0' style='cursor:pointer' onclick=\"window.open('" + url +
				"' + escape(document.getElementById('" + ClientID + "').value), 'FileManager', 'width=640,height=480,resizable=yes,scrollbars=yes')\">");
		}
	}
}
