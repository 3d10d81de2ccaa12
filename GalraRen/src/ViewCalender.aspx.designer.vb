Partial Public Class ViewCalender

    '''<summary>
    '''daViewPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents daViewPage As Global.System.Data.SqlClient.SqlDataAdapter

    '''<summary>
    '''txtPageName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPageName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rfvPageName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rfvPageName As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''dlChildPages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dlChildPages As Global.System.Web.UI.WebControls.DataList

    '''<summary>
    '''btnUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''daChildPageLinks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents daChildPageLinks As Global.System.Data.SqlClient.SqlDataAdapter

    '''<summary>
    '''DsChildPageLinks1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DsChildPageLinks1 As Global.GalraRen.dsChildPageLinks

    '''<summary>
    '''DsViewPage1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DsViewPage1 As Global.GalraRen.dsViewPage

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
    '''btnTopPicUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnTopPicUpdate As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TopPicture control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TopPicture As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''ECalender control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ECalender As Global.System.Web.UI.WebControls.Calendar

    '''<summary>
    '''EventList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EventList As Global.System.Web.UI.WebControls.DataList

    '''<summary>
    '''daEvents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents daEvents As Global.System.Data.SqlClient.SqlDataAdapter

    '''<summary>
    '''cmdGetEvent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdGetEvent As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''cmdInsEvent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdInsEvent As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''cmdSetEvents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdSetEvents As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''cmdDelEvent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdDelEvent As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''DsEvents1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DsEvents1 As Global.GalraRen.dsEvents

    '''<summary>
    '''daAllEvents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents daAllEvents As Global.System.Data.SqlClient.SqlDataAdapter

    '''<summary>
    '''cmdAllEvents control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdAllEvents As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''DsAllEvents1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DsAllEvents1 As Global.GalraRen.dsAllEvents

    '''<summary>
    '''SqlConn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SqlConn As Global.System.Data.SqlClient.SqlConnection

    '''<summary>
    '''cmdGetViewPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdGetViewPage As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''cmdGetChildPages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdGetChildPages As Global.System.Data.SqlClient.SqlCommand

    '''<summary>
    '''AddEvent1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AddEvent1 As Global.GalraRen.AddEvent
End Class
