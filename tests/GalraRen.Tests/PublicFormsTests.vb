Imports Xunit

''' <summary>The visitors' forms save their row, mail the admin's list and tell their host page.</summary>
<Collection("survey entries")>
Public Class PublicFormsTests
    ''' <summary>Opens the page and clicks its button with the given fields, each named inside the control.</summary>
    Private Shared Function Submit(url As String, control As String, button As String, fields As Dictionary(Of String, String)) As String
        ' A new Site per submission starts from a blank form, and each field key and the button
        ' get the control prefix. With control AlumniForm1$ the key txtLName posts as
        ' AlumniForm1$txtLName; Census.aspx passes an empty prefix for its top-level fields.
        Dim browser As New Site()
        browser.GetPage(url)
        Return browser.Click(control & button, fields.ToDictionary(Function(kv) control & kv.Key, Function(kv) kv.Value))
    End Function

    ''' <summary>One message to the address whose body has the text.</summary>
    Private Shared Sub AssertMailed(address As String, text As String)
        ' The pattern needs the To line for the address, then the escaped text before any END
        ' MESSAGE marker, so the text must sit in that same message and not in a later one in the
        ' log.
        Assert.Matches("To: <" & address & ">(?:(?!END MESSAGE)[\s\S])*" & System.Text.RegularExpressions.Regex.Escape(text), Site.MailLog())
    End Sub

    Private Shared Function Count(table As String, where As String) As String
        ' Returns the count as trimmed text, which callers compare with the string 0.
        Return Site.Sql("SELECT COUNT(*) FROM " & table & " WHERE " & where).Trim()
    End Function

    <Fact>
    Public Sub TheCensusPageSavesTheHouseholdWithItsChildrenAndMailsTheCensusList()
        Dim name = Site.Unique("Census")
        ' The radio value True is stored as 1 and rblRemove False as IsArchive 0; the row comes
        ' back tab-separated in the selected column order.
        Submit("Census.aspx", "", "btnSave", New Dictionary(Of String, String) From {
            {"txtLName", name}, {"txtFName1", "Ann"}, {"rblGraduate1", "True"}, {"txtYrGraduate1", "1990"}, {"txtMarital1", "Married"},
            {"txtFName2", "Bob"}, {"txtEmployment2", "Bakery"}, {"rblGraduate2", "False"}, {"txtYrGraduate2", "1988"}, {"txtMarital2", "Married"},
            {"txtChild1", "Tom"}, {"txtAge1", "7"}, {"txtSchool1", "GalraRen"}, {"txtChild2", " "}, {"txtAge2", "3"}, {"rblRemove", "False"}})
        Dim row = Site.Sql("SELECT FName1, GalraRenGraduate1, GraduateDate1, FName2, PlaceofEmployment2, MaritalStatus2, IsArchive FROM as_Census WHERE LName = '" & name & "'")
        Assert.Equal("Ann" & vbTab & "1" & vbTab & "1990" & vbTab & "Bob" & vbTab & "Bakery" & vbTab & "Married" & vbTab & "0", row.Trim())
        ' A child without a name is left out.
        Assert.Equal("Tom" & vbTab & "7" & vbTab & "GalraRen", Site.Sql("SELECT ChildName, Age, School FROM as_Children c JOIN as_Census p ON p.ID = c.CensusID WHERE p.LName = '" & name & "'").Trim())
        AssertMailed("census@localhost", "filled by <B> " & name & " </b>")

        ' One person alone, with no year of graduation, and a child without an age.
        Dim alone = Site.Unique("Census")
        ' The result Cy|| shows both graduation dates coming back empty. The child with an empty
        ' age is still saved, with age 0, unlike on CensusForm.aspx.
        Submit("Census.aspx", "", "btnSave", New Dictionary(Of String, String) From {
            {"txtLName", alone}, {"txtFName1", "Cy"}, {"rblGraduate1", "False"}, {"rblGraduate2", "False"}, {"txtChild1", "Sue"}, {"txtAge1", ""}, {"rblRemove", "False"}})
        Assert.Equal("Cy||", Site.Sql("SELECT CONCAT(FName1, '|', GraduateDate1, '|', GraduateDate2) FROM as_Census WHERE LName = '" & alone & "'").Trim())
        Assert.Equal("Sue" & vbTab & "0", Site.Sql("SELECT ChildName, Age FROM as_Children c JOIN as_Census p ON p.ID = c.CensusID WHERE p.LName = '" & alone & "'").Trim())
        AssertMailed("census@localhost", "filled by <B> " & alone & " </b>")
    End Sub

    <Fact>
    Public Sub TheCensusFormNeedsALastNameAndSavesChildrenWithAnAge()
        Dim first = Site.Unique("First")
        ' The keys carry the full CensusForm1$ names because this test clicks with its own browser
        ' instead of Submit. txtLName is left out so the first save fails.
        Dim fields As New Dictionary(Of String, String) From {
            {"CensusForm1$txtFName1", first}, {"CensusForm1$txtJobTitle1", "Clerk"}, {"CensusForm1$rblGraduate1", "True"}, {"CensusForm1$txtYrGraduate1", "1990"},
            {"CensusForm1$rblGraduate2", "False"}, {"CensusForm1$rblRemove", "False"}, {"CensusForm1$chkLeftParish", "on"}, {"CensusForm1$txtReason", "Moved away"},
            {"CensusForm1$txtChild1", "Tom"}, {"CensusForm1$txtAge1", "7 years"}, {"CensusForm1$txtChild2", "Sue"}, {"CensusForm1$txtAge2", ""}}
        Dim browser As New Site()
        browser.GetPage("CensusForm.aspx")
        Dim page = browser.Click("CensusForm1$btnSave", fields)
        Assert.Contains("<span id=""lblMessage"">Your census form was not saved.</span>", page)
        Assert.Contains("<span id=""CensusForm1_lblError"">", page)
        ' Nothing with this first name may be stored while the last name is missing.
        Assert.Equal("0", Count("as_Census", "FName1 = '" & first & "'"))

        ' The visitor adds the last name and sends the form again.
        Dim name = Site.Unique("Census")
        ' The same browser clicks again from the error page, now with the last name added to the
        ' shared dictionary.
        fields("CensusForm1$txtLName") = name
        page = browser.Click("CensusForm1$btnSave", fields)
        Assert.Contains("<span id=""lblMessage"">Thank you: your census form was saved.</span>", page)
        Assert.DoesNotContain("CensusForm1_lblError", page)
        Assert.Equal(first & vbTab & "Clerk" & vbTab & "Moved away", Site.Sql("SELECT FName1, PlacementTitle1, ReasonToLeave FROM as_Census WHERE LName = '" & name & "'").Trim())
        ' A child without an age is left out; the age is read from the text's leading number.
        Assert.Equal("Tom" & vbTab & "7", Site.Sql("SELECT ChildName, Age FROM as_Children c JOIN as_Census p ON p.ID = c.CensusID WHERE p.LName = '" & name & "'").Trim())
        AssertMailed("census@localhost", "filled by <B> " & name & " </b>")
    End Sub

    ''' <summary>
    ''' Builds a set of fields that passes every check; each case takes a fresh copy and breaks one
    ''' field.
    ''' </summary>
    Private Shared Function Alumni(name As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {"txtLName", name}, {"txtFName", "Amy"}, {"txtGraduationYear", "1999"}, {"txtPhone_Code", "555"}, {"txtPhone", "1234567"},
            {"txtEmail", "amy@example.com"}, {"txtPCity", "Galway"}, {"txtHighSchool", "Central High"}, {"txtGraduationCollege", "State College"}}
    End Function

    <Fact>
    Public Sub TheAlumniFormChecksItsFieldsSavesAndMailsTheAlumniList()
        Dim name = Site.Unique("Alumna")
        Dim fields = Alumni(name)
        ' An empty high school shows its error label and the form is not saved.
        fields("txtHighSchool") = ""
        Dim page = Submit("AlumniForm.aspx", "AlumniForm1$", "btnSave", fields)
        Assert.Contains("<span id=""lblMessage"">Your alumni form was not saved.</span>", page)
        Assert.Contains("id=""AlumniForm1_lblHighSchoolError""", page)
        fields = Alumni(name)
        fields("txtEmail") = "amy at example"
        page = Submit("AlumniForm.aspx", "AlumniForm1$", "btnSave", fields)
        Assert.Contains("<span id=""AlumniForm1_lblEmailError"">Invalid email address was entered</span>", page)
        ' Neither rejected submission stored a row under this last name.
        Assert.Equal("0", Count("as_AlumniForm", "LastName = '" & name & "'"))

        ' A top-level domain of more than four letters is a valid address.
        fields = Alumni(name)
        fields("txtEmail") = "amy@galway.school"
        page = Submit("AlumniForm.aspx", "AlumniForm1$", "btnSave", fields)
        Assert.Contains("<span id=""lblMessage"">Thank you: your alumni form was saved.</span>", page)
        ' PhoneExt holds the three-digit txtPhone_Code value.
        Assert.Equal("Amy" & vbTab & "1999" & vbTab & "555" & vbTab & "Galway" & vbTab & "Central High" & vbTab & "State College",
                     Site.Sql("SELECT FirstName, YearGraduated, PhoneExt, PermCity, HighSchool, GraduationCollege FROM as_AlumniForm WHERE LastName = '" & name & "'").Trim())
        ' The mail names the first name before the last one.
        AssertMailed("alumni@localhost", "filled by <B>Amy " & name & "</b>")
    End Sub

    ''' <summary>
    ''' Answering YES to both alumnus and former staff makes the graduation year and the position
    ''' years required.
    ''' </summary>
    Private Shared Function Picnic(name As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {"txtLName", name}, {"txtNoAttendingAdult", "2"}, {"txtNoAttendingChild", "3"}, {"txtPhone_Code", "555"}, {"txtPhone", "7654321"},
            {"rblAlumns", "YES"}, {"txtGraduationYear", "1985"}, {"rblFormer", "YES"}, {"txtPosition", "Coach"}, {"txtPosYears", "4"}}
    End Function

    <Fact>
    Public Sub ThePicnicFormChecksWhatItsAnswersNeedSavesAndMailsThePicnicList()
        Dim name = Site.Unique("Picnic")
        ' Blanking each field in turn must fail: the child count, the year an alumnus must give,
        ' and the years a former staff member must give.
        For Each missing In {"txtNoAttendingChild", "txtGraduationYear", "txtPosYears"}
            Dim fields = Picnic(name)
            fields(missing) = ""
            Assert.Contains("<span id=""lblMessage"">Your picnic reservation was not saved.</span>", Submit("PicnicForm.aspx", "PicnicForm1$", "btnSave", fields))
        Next
        Assert.Equal("0", Count("as_PicnicForm", "LastName = '" & name & "'"))

        ' Neither alumnus nor former staff: the year and the position may stay empty. A family
        ' of adults books no children.
        Dim plain = Picnic(name)
        plain("rblAlumns") = "NO" : plain("txtGraduationYear") = ""
        plain("rblFormer") = "NO" : plain("txtPosition") = "" : plain("txtPosYears") = ""
        ' Zero children is a valid answer, unlike an empty child count.
        plain("txtNoAttendingChild") = "0"
        Assert.Contains("<span id=""lblMessage"">Thank you: your picnic reservation was saved.</span>", Submit("PicnicForm.aspx", "PicnicForm1$", "btnSave", plain))
        Assert.Contains("<span id=""lblMessage"">Thank you: your picnic reservation was saved.</span>", Submit("PicnicForm.aspx", "PicnicForm1$", "btnSave", Picnic(name)))
        ' Rows come back in ID order. The plain reservation is first, with no children, Alumnus
        ' and Former 0 and GraduateYear NULL; the full one follows with 3 children, both flags 1
        ' and year 1985.
        Assert.Equal("2" & vbTab & "0" & vbTab & "0" & vbTab & "NULL" & vbTab & "0" & vbLf & "2" & vbTab & "3" & vbTab & "1" & vbTab & "1985" & vbTab & "1",
                     Site.Sql("SELECT AttendingsAdult, AttendingsChildren, Alumnus, GraduateYear, Former FROM as_PicnicForm WHERE LastName = '" & name & "' ORDER BY ID").Trim())
        ' Only the start of the mailed line is checked, up to the space after the last name.
        AssertMailed("picnic@localhost", "filled by <B>" & name & " ")
    End Sub

    <Fact>
    Public Sub TheTechnologySurveyNeedsEveryAnswerSavesTheChosenTextsAndMailsTheSurveyList()
        Dim name = Site.Unique("Survey")
        ' Q4 is left unanswered, so the first submission must fail. The radio ids such as rdbQ11
        ' are posted as the values of the groups Q1 to Q3.
        Dim answers As New Dictionary(Of String, String) From {
            {"txtFirstName", "Sam"}, {"txtLastName", name}, {"Q1", "rdbQ11"}, {"Q2", "rdbQ22"}, {"Q3", "rdbQ33"}, {"txtrecomendation", "More ""laptops"""}}
        Assert.Contains("<span id=""lblMessage"">Your survey was not saved.</span>", Submit("Technology_Servey.aspx", "Servey1$", "btnPostServey", answers))
        Assert.Equal("0", Count("as_Technology_Servey", "LastName = '" & name & "'"))

        answers("Q4") = "rdbQ44"
        Assert.Contains("<span id=""lblMessage"">Thank you: your survey was saved.</span>", Submit("Technology_Servey.aspx", "Servey1$", "btnPostServey", answers))
        ' The chosen radios are saved as their answer texts, and the double quotes of the
        ' recommendation come back as single quotes.
        Assert.Equal("Sam" & vbTab & "Must have" & vbTab & "Somewhat" & vbTab & "Do not teach basic skills" & vbTab & "Undecided" & vbTab & "More 'laptops'",
                     Site.Sql("SELECT FirstName, Question1, Question2, Question3, Question4, Question5 FROM as_Technology_Servey WHERE LastName = '" & name & "'").Trim())
        AssertMailed("survey@localhost", "filled by <B>Sam " & name & "</b>")
    End Sub
End Class
