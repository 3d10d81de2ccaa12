Partial Public MustInherit Class CensusView

    '''<summary>
    '''lblError control.
    '''</summary>
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlViewCensus control.
    '''</summary>
    Protected WithEvents pnlViewCensus As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblLName control.
    '''</summary>
    Protected WithEvents lblLName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblFName1 control.
    '''</summary>
    Protected WithEvents lblFName1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAddress1 control.
    '''</summary>
    Protected WithEvents lblAddress1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblPhone1 control.
    '''</summary>
    Protected WithEvents lblPhone1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblEmployment1 control.
    '''</summary>
    Protected WithEvents lblEmployment1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblJobTitle1 control.
    '''</summary>
    Protected WithEvents lblJobTitle1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblEmail1 control.
    '''</summary>
    Protected WithEvents lblEmail1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblGraduate1 control.
    '''</summary>
    Protected WithEvents lblGraduate1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblYrGraduate1 control.
    '''</summary>
    Protected WithEvents lblYrGraduate1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblMarital1 control.
    '''</summary>
    Protected WithEvents lblMarital1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTalent1 control.
    '''</summary>
    Protected WithEvents lblTalent1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblFName2 control.
    '''</summary>
    Protected WithEvents lblFName2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblMaidenName control.
    '''</summary>
    Protected WithEvents lblMaidenName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAddress2 control.
    '''</summary>
    Protected WithEvents lblAddress2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblPhone2 control.
    '''</summary>
    Protected WithEvents lblPhone2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblEmployment2 control.
    '''</summary>
    Protected WithEvents lblEmployment2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblJobTitle2 control.
    '''</summary>
    Protected WithEvents lblJobTitle2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblEmail2 control.
    '''</summary>
    Protected WithEvents lblEmail2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblGraduate2 control.
    '''</summary>
    Protected WithEvents lblGraduate2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblYrGraduate2 control.
    '''</summary>
    Protected WithEvents lblYrGraduate2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblMarital2 control.
    '''</summary>
    Protected WithEvents lblMarital2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTalent2 control.
    '''</summary>
    Protected WithEvents lblTalent2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblChild1 control.
    '''</summary>
    Protected WithEvents lblChild1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAge1 control.
    '''</summary>
    Protected WithEvents lblAge1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSchool1 control.
    '''</summary>
    Protected WithEvents lblSchool1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblChild2 control.
    '''</summary>
    Protected WithEvents lblChild2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAge2 control.
    '''</summary>
    Protected WithEvents lblAge2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSchool2 control.
    '''</summary>
    Protected WithEvents lblSchool2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblChild3 control.
    '''</summary>
    Protected WithEvents lblChild3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAge3 control.
    '''</summary>
    Protected WithEvents lblAge3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSchool3 control.
    '''</summary>
    Protected WithEvents lblSchool3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblChild4 control.
    '''</summary>
    Protected WithEvents lblChild4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAge4 control.
    '''</summary>
    Protected WithEvents lblAge4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSchool4 control.
    '''</summary>
    Protected WithEvents lblSchool4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblChild5 control.
    '''</summary>
    Protected WithEvents lblChild5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAge5 control.
    '''</summary>
    Protected WithEvents lblAge5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSchool5 control.
    '''</summary>
    Protected WithEvents lblSchool5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLeftTitle control.
    '''</summary>
    Protected WithEvents lblLeftTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblReason control.
    '''</summary>
    Protected WithEvents lblReason As Global.System.Web.UI.WebControls.Label
End Class
