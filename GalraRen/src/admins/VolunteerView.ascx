<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.VolunteerView" %>
<asp:Label id="lblError" runat="server" Visible="False" />
<asp:Panel id="pnlViewCensus" runat="server">
<table>
<tr><td>First name</td><td><asp:Label id="txtFirstName" runat="server" /></td></tr>
<tr><td>Last name</td><td><asp:Label id="txtLastName" runat="server" /></td></tr>
<tr><td>Daughter</td><td><asp:Label id="txtDaughter" runat="server" /></td></tr>
<tr><td>Graduation year</td><td><asp:Label id="txtGraduationYear" runat="server" /></td></tr>
<tr><td>Address</td><td><asp:Label id="txtAddress" runat="server" /></td></tr>
<tr><td>City</td><td><asp:Label id="txtCity" runat="server" /></td></tr>
<tr><td>State</td><td><asp:Label id="txtState" runat="server" /></td></tr>
<tr><td>Zip/postal code</td><td><asp:Label id="txtZipPostalCode" runat="server" /></td></tr>
<tr><td>Phone</td><td><asp:Label id="txtPhone" runat="server" /></td></tr>
<tr><td>Wireless</td><td><asp:Label id="txtWireless" runat="server" /></td></tr>
<tr><td>E-mail</td><td><asp:Label id="txtEmail" runat="server" /></td></tr>
</table>
<h3>Tasks</h3>
<table>
<tr><td><asp:CheckBox id="chkArtWorks" runat="server" Text="Art works" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkArtsEntertainment" runat="server" Text="Arts entertainment" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkHomeFolders" runat="server" Text="Home folders" Enabled="False" /></td><td><asp:ListBox id="lstHomeFolders" runat="server" Rows="5" Enabled="False"><asp:ListItem>Monday</asp:ListItem><asp:ListItem>Tuesday</asp:ListItem><asp:ListItem>Wednesday</asp:ListItem><asp:ListItem>Thursday</asp:ListItem><asp:ListItem>Friday</asp:ListItem></asp:ListBox></td></tr>
<tr><td><asp:CheckBox id="chkYearbook" runat="server" Text="Yearbook" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkLostandFound" runat="server" Text="Lost and found" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkLunchRoomSupervisor" runat="server" Text="Lunch room supervisor" Enabled="False" /></td><td><asp:ListBox id="lstLunchRoomSupervisor" runat="server" Rows="5" Enabled="False"><asp:ListItem>Monday</asp:ListItem><asp:ListItem>Tuesday</asp:ListItem><asp:ListItem>Wednesday</asp:ListItem><asp:ListItem>Thursday</asp:ListItem><asp:ListItem>Friday</asp:ListItem></asp:ListBox></td></tr>
<tr><td><asp:CheckBox id="chkLunchRoom" runat="server" Text="Lunch room" Enabled="False" /></td><td><asp:ListBox id="lstLunchRoom" runat="server" Rows="5" Enabled="False"><asp:ListItem>Monday</asp:ListItem><asp:ListItem>Tuesday</asp:ListItem><asp:ListItem>Wednesday</asp:ListItem><asp:ListItem>Thursday</asp:ListItem><asp:ListItem>Friday</asp:ListItem></asp:ListBox></td></tr>
<tr><td><asp:CheckBox id="chkArtsandEntertainment" runat="server" Text="Arts and entertainment" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkBulletinBoard" runat="server" Text="Bulletin board" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkFineArtsFair" runat="server" Text="Fine arts fair" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkMentorMoms" runat="server" Text="Mentor moms" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkNewsletterandDirectory" runat="server" Text="Newsletter and directory" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkPublishingCenter" runat="server" Text="Publishing center" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkTeachersAidGroup" runat="server" Text="Teachers' aid group" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkUniformCloset" runat="server" Text="Uniform closet" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkAfterschooloreveningtasks" runat="server" Text="After school or evening tasks" Enabled="False" /></td><td><asp:ListBox id="lstAfterschooloreveningtasks" runat="server" Rows="5" Enabled="False"><asp:ListItem>Monday</asp:ListItem><asp:ListItem>Tuesday</asp:ListItem><asp:ListItem>Wednesday</asp:ListItem><asp:ListItem>Thursday</asp:ListItem><asp:ListItem>Friday</asp:ListItem></asp:ListBox></td></tr>
<tr><td><asp:CheckBox id="chkCommitteetasksatschool" runat="server" Text="Committee tasks at school" Enabled="False" /></td><td><asp:ListBox id="lstCommitteetasksatschool" runat="server" Rows="5" Enabled="False"><asp:ListItem>Monday</asp:ListItem><asp:ListItem>Tuesday</asp:ListItem><asp:ListItem>Wednesday</asp:ListItem><asp:ListItem>Thursday</asp:ListItem><asp:ListItem>Friday</asp:ListItem></asp:ListBox></td></tr>
<tr><td><asp:CheckBox id="chkPhoneCalls" runat="server" Text="Phone calls" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkComputertasksortyping" runat="server" Text="Computer tasks or typing" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkHospitality" runat="server" Text="Hospitality" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkOther" runat="server" Text="Other" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkBookFair" runat="server" Text="Book fair" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkBoxTopsLabels" runat="server" Text="Box tops labels" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkGrandparentsDay" runat="server" Text="Grandparents day" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkMagazineSale" runat="server" Text="Magazine sale" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkMarketDay" runat="server" Text="Market day" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkMiniRaffle" runat="server" Text="Mini raffle" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkSantasWorkshopCrafts" runat="server" Text="Santa's workshop crafts" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkSantasWorkshopSales" runat="server" Text="Santa's workshop sales" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkRightToReadWeek" runat="server" Text="Right to read week" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkGradeK3assistduringclass" runat="server" Text="Grade K-3 assist during class" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkGrade4568assistwithLibrarytasks" runat="server" Text="Grade 4-5-6-8 assist with library tasks" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkThursday1130130" runat="server" Text="Thursday 11:30-1:30" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkFriday1130130" runat="server" Text="Friday 11:30-1:30" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkOccasionalMondayTuesdayorWednesday1130130" runat="server" Text="Occasional Monday, Tuesday or Wednesday 11:30-1:30" Enabled="False" /></td><td></td></tr>
<tr><td><asp:CheckBox id="chkPublicity" runat="server" Text="Publicity" Enabled="False" /></td><td></td></tr>
<tr><td>Greeter days</td><td><asp:ListBox id="lstDaysGreeters" runat="server" Rows="5" Enabled="False"><asp:ListItem>Monday</asp:ListItem><asp:ListItem>Tuesday</asp:ListItem><asp:ListItem>Wednesday</asp:ListItem><asp:ListItem>Thursday</asp:ListItem><asp:ListItem>Friday</asp:ListItem></asp:ListBox></td></tr>
</table>
<p>Comments: <asp:Label id="txtcomments" runat="server" /></p>
</asp:Panel>
