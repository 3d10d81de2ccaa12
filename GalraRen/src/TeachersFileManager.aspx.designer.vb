Partial Public Class TeachersFileManager

    '''<summary>
    '''Directory_listing control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Directory_listing As Global.System.Web.UI.WebControls.DataList

    '''<summary>
    '''display_name2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents display_name2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''display_name1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents display_name1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''display_name3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents display_name3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''display_name4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents display_name4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''display_name5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents display_name5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''uploadedFile1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uploadedFile1 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''uploadedFile2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uploadedFile2 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''uploadedFile3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uploadedFile3 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''uploadedFile4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uploadedFile4 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''uploadedFile5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uploadedFile5 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''upload_files control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents upload_files As Global.System.Web.UI.WebControls.Button
End Class
