<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.Technology_Servey" %>
<p>First name <asp:TextBox id="txtFirstName" runat="server" /> Last name <asp:TextBox id="txtLastName" runat="server" /></p>
<p>1. Is technology in the classroom a must?<br />
<asp:RadioButton id="rdbQ11" runat="server" GroupName="Q1" Text="Must have" />
<asp:RadioButton id="rdbQ12" runat="server" GroupName="Q1" Text="Nice to have" />
<asp:RadioButton id="rdbQ13" runat="server" GroupName="Q1" Text="Unnecessary" />
<asp:RadioButton id="rdbQ14" runat="server" GroupName="Q1" Text="Undecided" /></p>
<p>2. How comfortable are you with computers?<br />
<asp:RadioButton id="rdbQ21" runat="server" GroupName="Q2" Text="Completely" />
<asp:RadioButton id="rdbQ22" runat="server" GroupName="Q2" Text="Somewhat" />
<asp:RadioButton id="rdbQ23" runat="server" GroupName="Q2" Text="Uncomfortable" />
<asp:RadioButton id="rdbQ24" runat="server" GroupName="Q2" Text="Undecided" /></p>
<p>3. Should computer skills be taught separately or within the subjects?<br />
<asp:RadioButton id="rdbQ31" runat="server" GroupName="Q3" Text="Separate" />
<asp:RadioButton id="rdbQ32" runat="server" GroupName="Q3" Text="Integrated" />
<asp:RadioButton id="rdbQ33" runat="server" GroupName="Q3" Text="Do not teach basic skills" />
<asp:RadioButton id="rdbQ34" runat="server" GroupName="Q3" Text="Undecided" /></p>
<p>4. How does our school's technology compare with others?<br />
<asp:RadioButton id="rdbQ41" runat="server" GroupName="Q4" Text="Superior" />
<asp:RadioButton id="rdbQ42" runat="server" GroupName="Q4" Text="Competitive" />
<asp:RadioButton id="rdbQ43" runat="server" GroupName="Q4" Text="Lagging" />
<asp:RadioButton id="rdbQ44" runat="server" GroupName="Q4" Text="Undecided" /></p>
<p>Your recommendation<br /><asp:TextBox id="txtrecomendation" runat="server" TextMode="MultiLine" /></p>
<asp:Button id="btnPostServey" runat="server" Text="Submit" />
