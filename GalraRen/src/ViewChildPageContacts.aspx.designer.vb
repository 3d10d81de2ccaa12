Option Explicit On
Option Strict On

Partial Public Class ViewChildPageContacts

    '''<summary>
    '''daContactLinks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents daContactLinks As Global.System.Data.SqlClient.SqlDataAdapter

    '''<summary>
    '''DsContactLinks1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DsContactLinks1 As Global.GalraRen.dsContactLinks

    '''<summary>
    '''Conn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Conn As Global.System.Data.SqlClient.SqlConnection

    '''<summary>
    '''cmdCL_Select control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdCL_Select As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''cmdCL_Update control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdCL_Update As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''daChildPageLinks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents daChildPageLinks As Global.System.Data.SqlClient.SqlDataAdapter

    '''<summary>
    '''cmdCPL_Select control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdCPL_Select As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''daViewPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents daViewPage As Global.System.Data.SqlClient.SqlDataAdapter

    '''<summary>
    '''cmdVP_Select control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdVP_Select As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''daViewChildPages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents daViewChildPages As Global.System.Data.SqlClient.SqlDataAdapter

    '''<summary>
    '''cmdVCP_Select control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdVCP_Select As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''daParentPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents daParentPage As Global.System.Data.SqlClient.SqlDataAdapter

    '''<summary>
    '''cmdPP_Select control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdPP_Select As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''DsViewChildPages1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DsViewChildPages1 As Global.GalraRen.dsViewChildPages

    '''<summary>
    '''DsViewPage1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DsViewPage1 As Global.GalraRen.dsViewPage

    '''<summary>
    '''DsParentPage1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DsParentPage1 As Global.GalraRen.dsParentPage

    '''<summary>
    '''DsChildPageLinks1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DsChildPageLinks1 As Global.GalraRen.dsChildPageLinks

    '''<summary>
    '''txtPageName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPageName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cmdCL_Delete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdCL_Delete As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''daRelatedContacts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents daRelatedContacts As Global.System.Data.SqlClient.SqlDataAdapter

    '''<summary>
    '''SqlSelectCommand1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SqlSelectCommand1 As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''SqlInsertCommand1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SqlInsertCommand1 As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''SqlUpdateCommand1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SqlUpdateCommand1 As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''SqlDeleteCommand1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SqlDeleteCommand1 As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''DsGetRelatedContacts1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DsGetRelatedContacts1 As Global.GalraRen.dsGetRelatedContacts

    '''<summary>
    '''btnTopPicUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnTopPicUpdate As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TopPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TopPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''TopPicture control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TopPicture As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''pnlPageHeading control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlPageHeading As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlPageBodyLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlPageBodyLeft As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''RightPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RightPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''imgRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgRight As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''txtImageDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtImageDesc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnRightPicUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnRightPicUpdate As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''RightPicture control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RightPicture As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''DataGrid2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DataGrid2 As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''btnUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblPageID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPageID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DG_RelatedLinks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DG_RelatedLinks As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''DG_RelatedContacts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DG_RelatedContacts As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''AddRelContact1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AddRelContact1 As Global.GalraRen.AddRelatedContact

    '''<summary>
    '''pnlLinks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlLinks As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlContacts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlContacts As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''imgTop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgTop As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''lnkTopPicRemove control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkTopPicRemove As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkRightPicRemove control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkRightPicRemove As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblPageHeading control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPageHeading As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPageHeading control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPageHeading As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DDL_Teachers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDL_Teachers As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lnkClassAssignments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkClassAssignments As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkViewCalendar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkViewCalendar As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''hlnkManageLinks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlnkManageLinks As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''AddRelLinks1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AddRelLinks1 As Global.GalraRen.AddRelatedLinks

    '''<summary>
    '''EWE1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EWE1 As Global.EasyWebEditorControl.EasyWebEdit

    '''<summary>
    '''dlSubPages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dlSubPages As Global.System.Web.UI.WebControls.DataList

    '''<summary>
    '''Counter1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Counter1 As Global.GalraRen.Counter
End Class
