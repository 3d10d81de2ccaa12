Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' The control's markup inherits from this class. Each protected field below is linked to the
''' markup control whose ID matches its name. Page_Load fills those controls read-only from one
''' volunteer row.
''' </summary>
Public MustInherit Class VolunteerView
    Inherits UserControl

    ''' <summary>
    ''' Throws when val matches no item in ctrl, or when val is Nothing from a failed cast. There is
    ''' no handler here, so the error passes up to Page_Load's On Error Resume Next, which skips
    ''' that one selection. The list then keeps its markup default and loading goes on with the next
    ''' field.
    ''' </summary>
    Private Sub SelectSelected(ByVal ctrl As ListControl, ByVal val As String)
        ctrl.SelectedValue = val
    End Sub

    ''' <summary>
    ''' Reads the ID from the query string or form, fetches the matching row, and copies each column
    ''' into the control of the same name. Text goes through HtmlEncode, flags set checkboxes, and
    ''' time values select list items.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any runtime error inside this handler makes execution continue at the next statement. A
        ' NULL column or a missing column therefore leaves only its own control unchanged, and
        ' every later field still loads.
        On Error Resume Next
        Dim intID As Integer
        ' A missing ID gives Nothing, and CInt(Nothing) is 0. A non-numeric ID such as "abc"
        ' raises an error, the assignment is skipped, and intID stays 0. Either way the next line
        ' leaves the control showing its markup defaults.
        intID = CInt(Request("ID"))
        If intID = 0 Then Exit Sub

        Dim dbSQL As New SqlClient.SqlCommand
        Dim dbConn As New SqlClient.SqlConnection
        ' The connection string comes from the appSettings key sConnection in the application's
        ' configuration file.
        dbConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")

        With dbSQL
            ' intID is an Integer, so the appended text is only its digits and possible sign. For
            ' example, ID=12 gives "...where ParentVolunteerId=12". Only the first row read is
            ' used.
            .CommandText = "Select * from as_Parent_Volunteer where ParentVolunteerId=" & intID
            .Connection = dbConn
            .CommandType = CommandType.Text
            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
            Dim dbDR As SqlClient.SqlDataReader
            dbDR = .ExecuteReader()

            ' No matching row means the record does not exist. The message is shown and the
            ' details panel is hidden, so empty fields never appear.
            If Not dbDR.Read() Then
                ' This text is assigned without HtmlEncode, so the label renders its markup as
                ' HTML.
                lblError.Text = "<BR><p align=center><span class=maintitle2><b>No Volunteer record data found !</b></span></p><BR>"
                lblError.Visible = True
                pnlViewCensus.Visible = False
                ' The close here is needed because Exit Sub skips the close after End If.
                If dbConn.State = ConnectionState.Open Then dbConn.Close()
                Exit Sub
            Else
                ' Labels render Text as raw HTML, so HtmlEncode makes stored values such as "<b>"
                ' display as literal characters. A NULL column is DBNull, which cannot be cast to
                ' String; the error is resumed, and the label keeps its markup text.
                txtFirstName.Text = Server.HtmlEncode(CType(dbDR("FirstName"), String))
                txtLastName.Text = Server.HtmlEncode(CType(dbDR("LastName"), String))
                txtAddress.Text = Server.HtmlEncode(CType(dbDR("Address"), String))
                txtCity.Text = Server.HtmlEncode(CType(dbDR("City"), String))
                txtState.Text = Server.HtmlEncode(CType(dbDR("State"), String))
                txtZipPostalCode.Text = Server.HtmlEncode(CType(dbDR("ZipPostalCode"), String))
                txtPhone.Text = Server.HtmlEncode(CType(dbDR("Phone"), String))
                txtWireless.Text = Server.HtmlEncode(CType(dbDR("Wireless"), String))
                txtEmail.Text = Server.HtmlEncode(CType(dbDR("Email"), String))
                txtcomments.Text = Server.HtmlEncode(CType(dbDR("comments"), String))
                ' Each flag column must hold a value that converts to Boolean. DBNull raises an
                ' error that is resumed, leaving the checkbox at its markup default.
                chkArtWorks.Checked = CType(dbDR("ArtWorks"), Boolean)
                chkArtsEntertainment.Checked = CType(dbDR("ArtsEntertainment"), Boolean)
                chkHomeFolders.Checked = CType(dbDR("HomeFolders"), Boolean)
                ' Each time column selects the list item whose value equals the stored string. The
                ' item must already exist in the markup's item list for the selection to take
                ' effect.
                SelectSelected(lstHomeFolders, CType(dbDR("timeHomeFolders"), String))
                chkYearbook.Checked = CType(dbDR("Yearbook"), Boolean)
                chkLostandFound.Checked = CType(dbDR("LostandFound"), Boolean)
                chkLunchRoomSupervisor.Checked = CType(dbDR("LunchRoomSupervisor"), Boolean)
                SelectSelected(lstLunchRoomSupervisor, CType(dbDR("timeLunchRoomSupervisor"), String))
                chkLunchRoom.Checked = CType(dbDR("LunchRoom"), Boolean)
                SelectSelected(lstLunchRoom, CType(dbDR("timeLunchRoom"), String))
                chkArtsandEntertainment.Checked = CType(dbDR("ArtsandEntertainment"), Boolean)
                chkBulletinBoard.Checked = CType(dbDR("BulletinBoard"), Boolean)
                chkFineArtsFair.Checked = CType(dbDR("FineArtsFair"), Boolean)
                chkMentorMoms.Checked = CType(dbDR("MentorMoms"), Boolean)
                chkNewsletterandDirectory.Checked = CType(dbDR("NewsletterandDirectory"), Boolean)
                chkPublishingCenter.Checked = CType(dbDR("PublishingCenter"), Boolean)
                chkTeachersAidGroup.Checked = CType(dbDR("TeachersAidGroup"), Boolean)
                chkUniformCloset.Checked = CType(dbDR("UniformCloset"), Boolean)
                chkAfterschooloreveningtasks.Checked = CType(dbDR("Afterschooloreveningtasks"), Boolean)
                SelectSelected(lstAfterschooloreveningtasks, CType(dbDR("timeAfterschooloreveningtasks"), String))

                chkCommitteetasksatschool.Checked = CType(dbDR("Committeetasksatschool"), Boolean)
                SelectSelected(lstCommitteetasksatschool, CType(dbDR("timeCommitteetasksatschool"), String))
                chkPhoneCalls.Checked = CType(dbDR("PhoneCalls"), Boolean)
                chkComputertasksortyping.Checked = CType(dbDR("Computertasksortyping"), Boolean)
                chkHospitality.Checked = CType(dbDR("Hospitality"), Boolean)
                chkOther.Checked = CType(dbDR("Other"), Boolean)
                chkBookFair.Checked = CType(dbDR("BookFair"), Boolean)
                chkBoxTopsLabels.Checked = CType(dbDR("BoxTopsLabels"), Boolean)
                chkGrandparentsDay.Checked = CType(dbDR("GrandparentsDay"), Boolean)
                chkMagazineSale.Checked = CType(dbDR("MagazineSale"), Boolean)
                chkMarketDay.Checked = CType(dbDR("MarketDay"), Boolean)
                chkMiniRaffle.Checked = CType(dbDR("MiniRaffle"), Boolean)
                chkSantasWorkshopCrafts.Checked = CType(dbDR("SantasWorkshopCrafts"), Boolean)
                chkSantasWorkshopSales.Checked = CType(dbDR("SantasWorkshopSales"), Boolean)
                chkRightToReadWeek.Checked = CType(dbDR("RightToReadWeek"), Boolean)
                chkGradeK3assistduringclass.Checked = CType(dbDR("GradeK3assistduringclass"), Boolean)
                chkGrade4568assistwithLibrarytasks.Checked = CType(dbDR("Grade4568assistwithLibrarytasks"), Boolean)
                ' The columns in this final group map one to one onto checkboxes of the same name.
                ' Their order only decides which controls are still filled if an earlier statement
                ' errors.
                chkThursday1130130.Checked = CType(dbDR("Thursday1130130"), Boolean)
                chkFriday1130130.Checked = CType(dbDR("Friday1130130"), Boolean)
                chkOccasionalMondayTuesdayorWednesday1130130.Checked = CType(dbDR("OccasionalMondayTuesdayorWednesday1130130"), Boolean)

            End If
            ' Reached only after a row was read and copied. The reader is left to close along with
            ' its connection.
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End With

    End Sub

    Private Sub InitializeComponent()

    End Sub


    ''' <summary>
    ''' Shows the "not found" message. It is only made visible when the query returns no row.
    ''' </summary>
    Protected WithEvents lblError As Label
    ''' <summary>
    ''' Despite the txt prefix, these are Labels, so the values are displayed rather than edited.
    ''' </summary>
    Protected WithEvents txtFirstName As Label
    Protected WithEvents txtLastName As Label
    Protected WithEvents txtDaughter As Label
    Protected WithEvents txtGraduationYear As Label
    Protected WithEvents txtAddress As Label
    Protected WithEvents txtCity As Label
    Protected WithEvents txtState As Label
    Protected WithEvents txtZipPostalCode As Label
    Protected WithEvents txtPhone As Label
    Protected WithEvents txtWireless As Label
    Protected WithEvents txtEmail As Label
    Protected WithEvents chkArtWorks As CheckBox
    Protected WithEvents chkArtsEntertainment As CheckBox
    Protected WithEvents chkHomeFolders As CheckBox
    Protected WithEvents chkYearbook As CheckBox
    Protected WithEvents chkLostandFound As CheckBox
    Protected WithEvents chkLunchRoomSupervisor As CheckBox
    Protected WithEvents lstLunchRoomSupervisor As ListBox
    Protected WithEvents chkLunchRoom As CheckBox
    Protected WithEvents lstLunchRoom As ListBox
    Protected WithEvents chkArtsandEntertainment As CheckBox
    Protected WithEvents chkBulletinBoard As CheckBox
    Protected WithEvents chkFineArtsFair As CheckBox
    Protected WithEvents chkMentorMoms As CheckBox
    Protected WithEvents chkNewsletterandDirectory As CheckBox
    Protected WithEvents chkPublishingCenter As CheckBox
    Protected WithEvents chkTeachersAidGroup As CheckBox
    Protected WithEvents chkUniformCloset As CheckBox
    Protected WithEvents chkAfterschooloreveningtasks As CheckBox
    Protected WithEvents lstAfterschooloreveningtasks As ListBox
    Protected WithEvents chkCommitteetasksatschool As CheckBox
    Protected WithEvents lstCommitteetasksatschool As ListBox
    Protected WithEvents chkPhoneCalls As CheckBox
    Protected WithEvents chkComputertasksortyping As CheckBox
    Protected WithEvents chkHospitality As CheckBox
    Protected WithEvents chkOther As CheckBox
    Protected WithEvents chkBookFair As CheckBox
    Protected WithEvents chkBoxTopsLabels As CheckBox
    Protected WithEvents chkGrandparentsDay As CheckBox
    Protected WithEvents chkMagazineSale As CheckBox
    Protected WithEvents chkMarketDay As CheckBox
    Protected WithEvents chkMiniRaffle As CheckBox
    Protected WithEvents chkSantasWorkshopCrafts As CheckBox
    Protected WithEvents chkSantasWorkshopSales As CheckBox
    Protected WithEvents chkRightToReadWeek As CheckBox
    Protected WithEvents chkGradeK3assistduringclass As CheckBox
    Protected WithEvents chkGrade4568assistwithLibrarytasks As CheckBox
    Protected WithEvents chkThursday1130130 As CheckBox
    Protected WithEvents chkFriday1130130 As CheckBox
    Protected WithEvents chkOccasionalMondayTuesdayorWednesday1130130 As CheckBox
    Protected WithEvents lstDaysGreeters As ListBox
    Protected WithEvents chkPublicity As CheckBox
    Protected WithEvents txtcomments As Label
    Protected WithEvents lstHomeFolders As ListBox
    ''' <summary>
    ''' Wraps the volunteer details. It is hidden when the ID matches no row, so only lblError
    ''' shows.
    ''' </summary>
    Protected WithEvents pnlViewCensus As Panel
End Class
