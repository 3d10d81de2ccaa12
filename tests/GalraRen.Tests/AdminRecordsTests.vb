Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The admin's views of the records the public forms store, and the technology survey report.
''' The report counts every survey entry, so it runs apart from PublicFormsTests, which saves one.</summary>
<Collection("survey entries")>
Public Class AdminRecordsTests
    ''' <summary>
    ''' User controls render ids such as Prefix_lblName, so any prefix ending in _id matches and the
    ''' first match wins. A missing label and an empty label both give "", which is why pairs like
    ''' ("lblYrGraduate2", "") pass either way.
    ''' </summary>
    Private Shared Function Label(page As String, id As String) As String
        Return Regex.Match(page, "<span id=""[^""]*_" & id & """>([^<]*)</span>").Groups(1).Value
    End Function

    <Fact>
    Public Sub TheCensusViewShowsAHouseholdEnteredThroughTheCensusForm()
        ' A fixed prefix plus Site.Unique keeps this record's last name apart from others, for the
        ' MAX(ID) lookup below.
        Dim name = "Census" & Site.Unique("")
        Dim visitor As New Site()
        visitor.GetPage("CensusForm.aspx")
        Dim fields As New Dictionary(Of String, String) From {
            {"txtLName", name}, {"txtFName1", "Ann"}, {"txtAddress1", "1 Elm Street"}, {"txtPhone1", "555-0101"}, {"txtEmail1", "ann@example.org"},
            {"txtEmployment1", "Bank"}, {"txtJobTitle1", "Clerk"}, {"txtTalent1", "Singing"}, {"rblGraduate1", "True"}, {"txtYrGraduate1", "1990"},
            {"txtMarital1", "Married"}, {"txtFName2", "Bob"}, {"txtMaidenName", "Jones"}, {"rblGraduate2", "False"},
            {"txtChild1", "Cal"}, {"txtAge1", "7"}, {"txtSchool1", "GalraRen"}, {"txtChild2", "Dee"}, {"txtAge2", "9"}, {"txtSchool2", "Parish school"},
            {"rblRemove", "False"}, {"chkLeftParish", "on"}, {"txtReason", "We moved away."}}
        ' The fields sit inside the CensusForm1 control, so ToDictionary puts that prefix on each
        ' key before the post.
        Assert.Contains("your census form was saved", visitor.Click("CensusForm1$btnSave", fields.ToDictionary(Function(f) "CensusForm1$" & f.Key, Function(f) f.Value)))
        Dim id = Site.Sql("SELECT MAX(ID) FROM as_Census WHERE LName = '" & name & "'").Trim()

        ' A new Site with no login opens the admin view, and the asserts below run on what it
        ' returns.
        Dim page = New Site().GetPage("admins/ViewCensus.aspx?ID=" & id)
        ' The graduate answers True and False show as Yes and No. The second adult sent no year
        ' and the third child no name, so both labels are empty.
        For Each shown In {("lblLName", name), ("lblFName1", "Ann"), ("lblEmployment1", "Bank"), ("lblJobTitle1", "Clerk"), ("lblGraduate1", "Yes"),
                           ("lblYrGraduate1", "1990"), ("lblFName2", "Bob"), ("lblMaidenName", "Jones"), ("lblGraduate2", "No"), ("lblYrGraduate2", ""),
                           ("lblChild1", "Cal"), ("lblAge1", "7"), ("lblChild2", "Dee"), ("lblSchool2", "Parish school"), ("lblChild3", ""), ("lblReason", "We moved away.")}
            Assert.Equal(shown.Item2, Label(page, shown.Item1))
        Next
        ' The chkLeftParish box that was sent on brings up the left-parish title.
        Assert.StartsWith("We have left", Label(page, "lblLeftTitle"))
        ' A graduate flag with no value is not a Yes.
        Site.Sql("UPDATE as_Census SET GalraRenGraduate2 = NULL WHERE ID = " & id)
        Assert.Equal("No", Label(New Site().GetPage("admins/ViewCensus.aspx?ID=" & id), "lblGraduate2"))
    End Sub

    <Fact>
    Public Sub ThePicnicViewShowsAReservationOfSomeoneWhoIsNoAlumnus()
        Dim name = "Picnic" & Site.Unique("")
        Dim visitor As New Site()
        visitor.GetPage("PicnicForm.aspx")
        Dim fields As New Dictionary(Of String, String) From {
            {"txtLName", name}, {"txtNoAttendingAdult", "2"}, {"txtNoAttendingChild", "3"}, {"txtPhone_Code", "555"}, {"txtPhone", "0102"},
            {"rblAlumns", "NO"}, {"txtGraduationYear", ""}, {"txtMaidName", ""}, {"rblFormer", "YES"}, {"txtPosition", "Librarian"},
            {"txtPosYears", "5"}, {"txtComment", "We bring chairs."}}
        ' Same prefixing as the census form, here with PicnicForm1.
        Assert.Contains("your picnic reservation was saved", visitor.Click("PicnicForm1$btnSave", fields.ToDictionary(Function(f) "PicnicForm1$" & f.Key, Function(f) f.Value)))
        Dim id = Site.Sql("SELECT MAX(ID) FROM as_PicnicForm WHERE LastName = '" & name & "'").Trim()

        ' No graduation year is stored for someone who is no alumnus.
        Dim page = New Site().GetPage("admins/ViewPicnicForm.aspx?ID=" & id)
        ' The area code and number are shown joined as "(555) 0102".
        For Each shown In {("lblLName", name), ("lblNoAttendingsAdult", "2"), ("lblNoAttendingsChild", "3"), ("lblPhone", "(555) 0102"), ("lblAlumnus", "NO"),
                           ("lblYrGraduate", ""), ("lblFormer", "YES"), ("lblFormerPos", "Librarian"), ("lblFormerPosYears", "5"), ("lblComments", "We bring chairs.")}
            Assert.Equal(shown.Item2, Label(page, shown.Item1))
        Next
    End Sub

    <Fact>
    Public Sub TheAlumniViewShowsAnAlumnusEnteredThroughTheAlumniForm()
        Dim name = "Alumnus" & Site.Unique("")
        Dim visitor As New Site()
        visitor.GetPage("AlumniForm.aspx")
        Dim fields As New Dictionary(Of String, String) From {
            {"txtLName", name}, {"txtFName", "Al"}, {"txtMaidenName", ""}, {"txtGraduationYear", "1985"}, {"txtPhone_Code", "555"}, {"txtPhone", "0199"},
            {"txtEmail", "al@example.org"}, {"txtPAddress1", "2 Oak Road"}, {"txtPCity", "Springfield"}, {"txtPState", "IL"}, {"txtPZipcode", "62701"},
            {"txtPCountry", "USA"}, {"txtCAddress1", "3 Pine Road"}, {"txtCCity", "Shelbyville"}, {"txtCState", "IL"}, {"txtCZipcode", "62565"},
            {"txtCCountry", "USA"}, {"txtHighSchool", "Central High"}, {"txtGraduationCollege", "State College"}, {"txtComment", "Hello to all."}}
        ' Same prefixing as the other forms, here with AlumniForm1.
        Assert.Contains("your alumni form was saved", visitor.Click("AlumniForm1$btnSave", fields.ToDictionary(Function(f) "AlumniForm1$" & f.Key, Function(f) f.Value)))
        Dim id = Site.Sql("SELECT MAX(ID) FROM as_AlumniForm WHERE LastName = '" & name & "'").Trim()

        Dim page = New Site().GetPage("admins/AlumniView.aspx?ID=" & id)
        ' The phone is shown in the same "(code) number" form as on the picnic view.
        For Each shown In {("lblLName", name), ("lblFName", "Al"), ("lblYrGraduate", "1985"), ("lblPhone", "(555) 0199"), ("lblEmail", "al@example.org"),
                           ("lblPAddress1", "2 Oak Road"), ("lblPCity", "Springfield"), ("lblCAddress1", "3 Pine Road"), ("lblCCity", "Shelbyville"),
                           ("lblCZipcode", "62565"), ("lblComments", "Hello to all.")}
            Assert.Equal(shown.Item2, Label(page, shown.Item1))
        Next
    End Sub

    <Fact>
    Public Sub TheVolunteerViewShowsAParentsOfferWithItsTasksAndTimes()
        ' No page takes volunteer offers: the record is typed in.
        Dim name = "Volunteer" & Site.Unique("")
        ' The insert and SELECT LAST_INSERT_ID() go in one Sql call, so its output is the new ID.
        ' The value 1 in HomeFolders, LunchRoom and BookFair marks those tasks as chosen.
        Dim id = Site.Sql("INSERT INTO as_Parent_Volunteer (FirstName, LastName, Address, City, State, ZipPostalCode, Phone, Wireless, Email, comments, " &
                          "HomeFolders, timeHomeFolders, LunchRoom, timeLunchRoom, BookFair) VALUES ('Vera', '" & name & "', '1 Main Street', 'Springfield', " &
                          "'IL', '62701', '555-0100', '555-0101', 'vera@example.org', 'Happy to help', 1, 'Tuesday', 1, 'Friday', 1); SELECT LAST_INSERT_ID()").Trim()

        ' This view's labels are named txt..., and Label still finds them by their id suffix.
        Dim page = New Site().GetPage("admins/ViewVolunteerForm.aspx?ID=" & id)
        For Each shown In {("txtFirstName", "Vera"), ("txtLastName", name), ("txtCity", "Springfield"), ("txtWireless", "555-0101"), ("txtcomments", "Happy to help")}
            Assert.Equal(shown.Item2, Label(page, shown.Item1))
        Next
        For Each task In {"HomeFolders", "LunchRoom", "BookFair"}
            Assert.Matches("id=""VolunteerView1_chk" & task & """ type=""checkbox""[^>]*checked=""checked""", page)
        Next
        Assert.DoesNotMatch("id=""VolunteerView1_chkYearbook"" type=""checkbox""[^>]*checked", page)
        ' Newlines become spaces because the pattern's dot does not cross lines without
        ' Singleline. The tempered (?:(?!</select>).)* keeps the match inside this one select, so
        ' a selected option of another list cannot satisfy it.
        Assert.Matches("id=""VolunteerView1_lstHomeFolders""[^>]*>(?:(?!</select>).)*<option selected=""selected"" value=""Tuesday"">", page.Replace(vbLf, " "))
        Assert.Matches("id=""VolunteerView1_lstLunchRoom""[^>]*>(?:(?!</select>).)*<option selected=""selected"" value=""Friday"">", page.Replace(vbLf, " "))
    End Sub

    <Theory>
    <InlineData("ViewCensus.aspx", "No census data found !")>
    <InlineData("ViewPicnicForm.aspx", "No parish picnic registration record data found !")>
    <InlineData("ViewVolunteerForm.aspx", "No Volunteer record data found !")>
    <InlineData("AlumniView.aspx", "No alumni record data found !")>
    Public Sub AnUnknownRecordShowsItsMessageInsteadOfTheRecord(page As String, message As String)
        ' The ID 2000000000 is used as one no record has, so each view takes its not-found path.
        Dim shown = New Site().GetPage("admins/" & page & "?ID=2000000000")
        Assert.Contains(message, shown)
        ' The same panel id is checked as absent on every one of the four pages.
        Assert.DoesNotContain("pnlViewCensus", shown)
    End Sub

    <Fact>
    Public Sub TheSurveyReportCountsTheAnswersSortsTheEntriesAndExportsThemAsCsv()
        ' Later runs sort after earlier ones.
        Dim name = "Zzz" & DateTime.UtcNow.ToString("yyyyMMddHHmmssfff")
        Dim visitor As New Site()
        visitor.GetPage("Technology_Servey.aspx")
        ' A survey with a question left unanswered is not saved, and no error text shows.
        Dim page = visitor.Click("Servey1$btnPostServey", New Dictionary(Of String, String) From {{"Servey1$txtFirstName", "Tom"}, {"Servey1$txtLastName", name}})
        Assert.Contains("Your survey was not saved.", page)
        Assert.DoesNotContain("Exception", page)
        ' One without a recommendation is saved.
        Assert.Contains("your survey was saved", visitor.Click("Servey1$btnPostServey", New Dictionary(Of String, String) From {
            {"Servey1$txtFirstName", "Ann"}, {"Servey1$txtLastName", "Aaa" & name}, {"Servey1$Q1", "rdbQ11"}, {"Servey1$Q2", "rdbQ21"}, {"Servey1$Q3", "rdbQ31"}, {"Servey1$Q4", "rdbQ41"}}))
        Assert.Contains("your survey was saved", visitor.Click("Servey1$btnPostServey", New Dictionary(Of String, String) From {
            {"Servey1$txtFirstName", "Tom"}, {"Servey1$txtLastName", name}, {"Servey1$Q1", "rdbQ12"}, {"Servey1$Q2", "rdbQ21"},
            {"Servey1$Q3", "rdbQ33"}, {"Servey1$Q4", "rdbQ43"}, {"Servey1$txtrecomendation", "More laptops, please"}}))

        Dim admin As New Site()
        page = admin.GetPage("admins/MgrTechnologyServey.aspx")
        ' The summary shows each answer's count and its share of all entries.
        Dim total = CInt(Site.Sql("SELECT COUNT(*) FROM as_Technology_Servey"))
        ' Example: n = 3 and total = 8 give 37.5. Math.Round rounds halves to the even number, so
        ' the text reads "(3)(38%)". The four answers are joined by <br /> in this fixed order.
        Dim expected = String.Join("<br />", {"Must have", "Nice to have", "Unnecessary", "Undecided"}.Select(Function(answer)
            Dim n = CInt(Site.Sql("SELECT COUNT(*) FROM as_Technology_Servey WHERE Question1 = '" & answer & "'"))
            Return answer & "(" & n & ")(" & Math.Round(n / total * 100) & "%)"
        End Function))
        Assert.Contains(">" & expected & "</span>", page)

        ' Last name, twice: descending, so this entry (Zz...) comes first.
        Dim sortByLastName = Regex.Match(page, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Last name</a>").Groups(1).Value
        admin.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", sortByLastName}, {"__EVENTARGUMENT", ""}})
        page = admin.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", sortByLastName}, {"__EVENTARGUMENT", ""}})
        ' The first row that begins with a <td> cell is taken, its leading whitespace skipped. It
        ' must start with this entry's first name, last name and answer.
        Assert.Matches("^<td>Tom</td><td>" & name & "</td><td>Nice to have<br>", Regex.Match(page, "<tr>\s*(<td>[^<]*</td>(?:(?!</tr>).)*)", RegexOptions.Singleline).Groups(1).Value)

        ' Export is a postback as well, and the response body is the CSV text itself.
        Dim csv = admin.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkExport"}, {"__EVENTARGUMENT", ""}})
        Assert.StartsWith("id,FirstName,LastName,Question1,Question2,Question3,Question4,Question5,IP," & vbCrLf, csv)
        ' Each value is quoted and followed by a comma, and the line ends with CRLF. The last
        ' field (the IP) is only required to be non-empty.
        Assert.Matches("""\d+"",""Tom"",""" & name & """,""Nice to have"",""Completely"",""Do not teach basic skills"",""Lagging"",""More laptops, please"",""[^""]+""," & vbCrLf, csv)
    End Sub
End Class
