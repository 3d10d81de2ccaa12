/*
 * A user control that collects a coach's details and 20 player rows, then writes them to the
 * database named by the "Tourny" app setting. On the first request Page_Load binds the Players
 * grid to a numbered 20-row table. On each later request it reloads the connection string so
 * Button2_Click can use it. Button2 works as a two-state button. With the text "Save", a click
 * inserts a coach row, finds its CoachID, inserts one player row per grid item, and then relabels
 * the button "Update". With "Update", a click rewrites the coach row matched by email and password
 * and replaces that coach's players with the grid's contents.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing.Printing;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Configuration;

namespace Tournamant
{
	/// <summary>
	/// Summary description for CoachSignUp1.
	/// </summary>
	public class CoachSignUp1 : System.Web.UI.UserControl
	{
		protected System.Web.UI.WebControls.Label Confirmation;
		protected System.Web.UI.WebControls.TextBox SchoolName;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.TextBox Coach;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.WebControls.TextBox Grade;
		protected System.Web.UI.WebControls.TextBox AB;
		protected System.Web.UI.WebControls.TextBox Address;
		protected System.Web.UI.WebControls.TextBox City;
		protected System.Web.UI.WebControls.TextBox Zip;
		protected System.Web.UI.WebControls.TextBox Email;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator3;
		protected System.Web.UI.WebControls.RegularExpressionValidator RegularExpressionValidator1;
		protected System.Web.UI.WebControls.TextBox Password;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator4;
		protected System.Web.UI.WebControls.TextBox ConfirmPassword;
		protected System.Web.UI.WebControls.RequiredFieldValidator Requiredfieldvalidator5;
		protected System.Web.UI.WebControls.CompareValidator CompareValidator1;
		protected System.Web.UI.WebControls.TextBox HomePhone;
		protected System.Web.UI.WebControls.TextBox CellPhone;
		protected System.Web.UI.WebControls.TextBox Signature;
		/// <summary>
		/// Stays empty until Page_Load runs; both branches of Button2_Click rely on the value set
		/// there.
		/// </summary>
		private string ConnectionString="";
		protected System.Web.UI.WebControls.DataGrid Players;
		protected System.Web.UI.HtmlControls.HtmlTable CoachInfo;
		protected System.Web.UI.HtmlControls.HtmlTable GridTab;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Read on every request, postbacks included, because the click handler runs after Load
			// and needs the value on each postback.
			ConnectionString	= ConfigurationSettings.AppSettings.Get("Tourny");
		
			// Bound only on the first request; rebinding on a postback would recreate the rows and
			// drop what the user typed before Button2_Click reads it.
			if (!IsPostBack)
			{
				// SrNo holds the visible row number; the Match column is added but never given a
				// value.
				DataTable dt=new DataTable();
				DataColumn dc= new DataColumn();
				dc.ColumnName="SrNo";

				dt.Columns.Add(dc);

				dc= new DataColumn();
				dc.ColumnName="Match";
				dt.Columns.Add(dc);

						

				// l runs from 1 to 20, so the grid always gets 20 rows with SrNo "1" through "20".
				for(int l=1;l<21;l++)
				{
					DataRow dr=dt.NewRow();
					dr[0]=l.ToString();
                	dt.Rows.Add(dr);
                
				}
				
				Players.DataSource=dt;
				Players.DataBind();

			}
		}


		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Button2.Click += new System.EventHandler(this.Button2_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		protected System.Web.UI.WebControls.Button Button2;

		/// <summary>
		/// Picks its action from the button's current caption, which carries the Save/Update state
		/// across postbacks.
		/// </summary>
		private void Button2_Click(object sender, System.EventArgs e)
		{
			if(Button2.Text=="Save")
			{
			


			
			SqlConnection con=new SqlConnection();
			SqlCommand cmd=new SqlCommand();
			// Holds one parameter per form field plus the two timestamps; each is also added to
			// cmd as it is built.
			SqlParameter[] paramColl=new SqlParameter[14];

			try
			{
				con.ConnectionString=ConnectionString;
				paramColl[0]=new SqlParameter();
				paramColl[0].ParameterName="@SchoolName";
				paramColl[0].Value=SchoolName.Text;
				cmd.Parameters.Add(paramColl[0]);

				paramColl[1]=new SqlParameter();
                paramColl[1].ParameterName="@Coach";
				paramColl[1].Value=Coach.Text;
				cmd.Parameters.Add(paramColl[1]);

				paramColl[2]=new SqlParameter();
				paramColl[2].ParameterName="@Grade";
				paramColl[2].Value=Grade.Text;
				cmd.Parameters.Add(paramColl[2]);

				paramColl[3]=new SqlParameter();
				paramColl[3].ParameterName="@AB";
				paramColl[3].Value=AB.Text;
				cmd.Parameters.Add(paramColl[3]);

				paramColl[4]=new SqlParameter();
				paramColl[4].ParameterName="@Address";
				paramColl[4].Value=Address.Text;
				cmd.Parameters.Add(paramColl[4]);
	
				paramColl[5]=new SqlParameter();
				paramColl[5].ParameterName="@City";
				paramColl[5].Value=City.Text;
				cmd.Parameters.Add(paramColl[5]);

				paramColl[6]=new SqlParameter();
				paramColl[6].ParameterName="@Zip";
				paramColl[6].Value=Zip.Text;
				cmd.Parameters.Add(paramColl[6]);

				paramColl[7]=new SqlParameter();
				paramColl[7].ParameterName="@EMail";
				paramColl[7].Value=Email.Text;
				cmd.Parameters.Add(paramColl[7]);

				paramColl[8]=new SqlParameter();
				paramColl[8].ParameterName="@Password";
				paramColl[8].Value=Password.Text;
				cmd.Parameters.Add(paramColl[8]);

				paramColl[9]=new SqlParameter();
				paramColl[9].ParameterName="@HomePhone";
				paramColl[9].Value=HomePhone.Text;
				cmd.Parameters.Add(paramColl[9]);

				paramColl[10]=new SqlParameter();
				paramColl[10].ParameterName="@CellPhone";
				paramColl[10].Value=CellPhone.Text;
				cmd.Parameters.Add(paramColl[10]);

				paramColl[11]=new SqlParameter();
				paramColl[11].ParameterName="@CreatedDate";
				// Created and modification dates are both taken from the server clock at the
				// moment of saving.
				paramColl[11].Value=DateTime.Now;
				cmd.Parameters.Add(paramColl[11]);

				paramColl[12]=new SqlParameter();
				paramColl[12].ParameterName="@ModificationDate";
				paramColl[12].Value=DateTime.Now;
				cmd.Parameters.Add(paramColl[12]);

				paramColl[13]=new SqlParameter();
				paramColl[13].ParameterName="@Signature";
				paramColl[13].Value=Signature.Text;
				cmd.Parameters.Add(paramColl[13]);
                
				
				// The insert has no column list, so the values must follow the table's column
				// order. @SchoolName fills both the first and the last position, giving 15 values
				// from 14 parameters.
				string sqlQuery="insert into TournyCoaches values(@SchoolName,@Coach,@Grade,@AB,@Address,@City,@Zip,@EMail,@Password,@HomePhone,@CellPhone,@CreatedDate,@ModificationDate,@Signature,@SchoolName)";

				cmd.CommandText=sqlQuery;
				cmd.CommandType=CommandType.Text;
				con.Open();
				cmd.Connection=con;
				cmd.ExecuteNonQuery();
				SqlCommand cmd1=new SqlCommand();
				// Finds the new coach's key by email and coach name on the same open connection.
				// If several rows match, the first one returned is used.
				cmd1.CommandText="select CoachID from tournyCoaches where EMail=@EMail and Coach=@Coach";
				cmd1.Parameters.Add(new SqlParameter("@EMail",Email.Text));
				cmd1.Parameters.Add(new SqlParameter("@Coach",Coach.Text));
				cmd1.CommandType=CommandType.Text;
				cmd1.Connection=con;
				// With no match, ExecuteScalar returns null and Convert.ToInt32 turns it into 0,
				// so the id > 0 test skips the player inserts.
				int id=Convert.ToInt32(cmd1.ExecuteScalar());
				if (id > 0)
				{
					// Inserts one TournyPlayers row for every grid item, including rows the user
					// left blank, each tied to the CoachID just found.
					for (int i=0 ; i < Players.Items.Count; i++ )
					{
						SqlParameter[] paramColl1=new SqlParameter[4];
						SqlCommand cmd2=new SqlCommand();

                        paramColl1[0]=new SqlParameter();
                        paramColl1[0].ParameterName="@CoachID";
                        paramColl1[0].Value=id;
                        cmd2.Parameters.Add(paramColl1[0]);
				
						paramColl1[1]=new SqlParameter();
				        paramColl1[1].ParameterName="@PlayerName";
						// The PName, PID and Comments text boxes are looked up by ID inside the
						// row's second cell; the cast fails if that control is not a TextBox.
						paramColl1[1].Value=((TextBox)Players.Items[i].Cells[1].FindControl("PName")).Text;
						cmd2.Parameters.Add(paramColl1[1]);

						paramColl1[2]=new SqlParameter();
						paramColl1[2].ParameterName="@PlayerID";
						paramColl1[2].Value=((TextBox)Players.Items[i].Cells[1].FindControl("PID")).Text;
						cmd2.Parameters.Add(paramColl1[2]);
	
						paramColl1[3]=new SqlParameter();
						paramColl1[3].ParameterName="@Comments";
						paramColl1[3].Value=((TextBox)Players.Items[i].Cells[1].FindControl("Comments")).Text;
						cmd2.Parameters.Add(paramColl1[3]);

						string sqlQuery1="insert into TournyPlayers values(@CoachID,@PlayerName,@PlayerID,@Comments)";

						cmd2.Connection=con;
						cmd2.CommandType=CommandType.Text;
						cmd2.CommandText=sqlQuery1;
						cmd2.ExecuteNonQuery();
				  }




				}


				// Only reached when every insert succeeded. Changing the caption to "Update" sends
				// the next click down the update branch.
				con.Close();
				Confirmation.Text="Record Saved";
				Button2.Text="Update";
			}
			catch(Exception ex)
			{
				// The full exception text is written into the response. The caption stays "Save",
				// so the next click inserts again.
				Response.Write(ex.ToString());
				con.Close();

			}

	
		}
		else if (Button2.Text=="Update")
			{
				// Mirrors the save branch but works on its own connection, con1.
				SqlConnection con1=new SqlConnection();
				SqlCommand cmd=new SqlCommand();
				SqlParameter[] paramColl=new SqlParameter[14];

				try
				{
					con1.ConnectionString=ConnectionString;
					paramColl[0]=new SqlParameter();
					paramColl[0].ParameterName="@SchoolName";
					paramColl[0].Value=SchoolName.Text;
					cmd.Parameters.Add(paramColl[0]);

					paramColl[1]=new SqlParameter();
					paramColl[1].ParameterName="@Coach";
					paramColl[1].Value=Coach.Text;
					cmd.Parameters.Add(paramColl[1]);

					paramColl[2]=new SqlParameter();
					paramColl[2].ParameterName="@Grade";
					paramColl[2].Value=Grade.Text;
					cmd.Parameters.Add(paramColl[2]);

					paramColl[3]=new SqlParameter();
					paramColl[3].ParameterName="@AB";
					paramColl[3].Value=AB.Text;
					cmd.Parameters.Add(paramColl[3]);

					paramColl[4]=new SqlParameter();
					paramColl[4].ParameterName="@Address";
					paramColl[4].Value=Address.Text;
					cmd.Parameters.Add(paramColl[4]);
	
					paramColl[5]=new SqlParameter();
					paramColl[5].ParameterName="@City";
					paramColl[5].Value=City.Text;
					cmd.Parameters.Add(paramColl[5]);

					paramColl[6]=new SqlParameter();
					paramColl[6].ParameterName="@Zip";
					paramColl[6].Value=Zip.Text;
					cmd.Parameters.Add(paramColl[6]);

					paramColl[7]=new SqlParameter();
					paramColl[7].ParameterName="@EMail";
					paramColl[7].Value=Email.Text;
					cmd.Parameters.Add(paramColl[7]);

					paramColl[8]=new SqlParameter();
					paramColl[8].ParameterName="@Password";
					paramColl[8].Value=Password.Text;
					cmd.Parameters.Add(paramColl[8]);

					paramColl[9]=new SqlParameter();
					paramColl[9].ParameterName="@HomePhone";
					paramColl[9].Value=HomePhone.Text;
					cmd.Parameters.Add(paramColl[9]);

					paramColl[10]=new SqlParameter();
					paramColl[10].ParameterName="@CellPhone";
					paramColl[10].Value=CellPhone.Text;
					cmd.Parameters.Add(paramColl[10]);

					paramColl[11]=new SqlParameter();
					paramColl[11].ParameterName="@CreatedDate";
					paramColl[11].Value=DateTime.Now;
					cmd.Parameters.Add(paramColl[11]);

					paramColl[12]=new SqlParameter();
					paramColl[12].ParameterName="@ModificationDate";
					paramColl[12].Value=DateTime.Now;
					cmd.Parameters.Add(paramColl[12]);

					paramColl[13]=new SqlParameter();
					paramColl[13].ParameterName="@Signature";
					paramColl[13].Value=Signature.Text;
					cmd.Parameters.Add(paramColl[13]);
                
				
					// The row is found by email and password, so those two fields act as the key
					// and are not changed by this statement.
					string sqlQuery="update TournyCoaches set SchoolName=@SchoolName,Coach=@Coach,Grade=@Grade,AB=@AB,Address=@Address,City=@City,Zip=@Zip,HomePhone=@HomePhone,CellPhone=@CellPhone,ModificationDate=@ModificationDate,Signature=@Signature where Email=@EMail and Password=@Password";

					cmd.CommandText=sqlQuery;
					cmd.CommandType=CommandType.Text;
					con1.Open();
					cmd.Connection=con1;
					// Zero affected rows means no coach has that email and password. The method
					// returns before touching the player rows.
					if (cmd.ExecuteNonQuery()==0)
					{
						con1.Close();
						Confirmation.Text="Record not found or password does not match";
						return;
					}
					SqlCommand cmd1=new SqlCommand();
					cmd1.CommandText="select CoachID from tournyCoaches where EMail=@EMail and Coach=@Coach";
					cmd1.Parameters.Add(new SqlParameter("@EMail",Email.Text));
					cmd1.Parameters.Add(new SqlParameter("@Coach",Coach.Text));
					cmd1.CommandType=CommandType.Text;
					cmd1.Connection=con1;
					int id=Convert.ToInt32(cmd1.ExecuteScalar());
					if (id > 0)
					{
						// The coach's existing player rows are removed first, so the re-insert
						// below replaces the list instead of adding to it.
						cmd1.CommandText="delete from tournyPlayers where CoachID="+ id;
						cmd1.CommandType=CommandType.Text;
						cmd1.ExecuteNonQuery();
											// Same per-row insert as the save branch, using the id
											// looked up above.
											for (int i=0 ; i < Players.Items.Count; i++ )
											{
												SqlParameter[] paramColl1=new SqlParameter[4];
												SqlCommand cmd2=new SqlCommand();

												paramColl1[0]=new SqlParameter();
												paramColl1[0].ParameterName="@CoachID";
												paramColl1[0].Value=id;
												cmd2.Parameters.Add(paramColl1[0]);
				
												paramColl1[1]=new SqlParameter();
												paramColl1[1].ParameterName="@PlayerName";
												paramColl1[1].Value=((TextBox)Players.Items[i].Cells[1].FindControl("PName")).Text;
												cmd2.Parameters.Add(paramColl1[1]);

												paramColl1[2]=new SqlParameter();
												paramColl1[2].ParameterName="@PlayerID";
												paramColl1[2].Value=((TextBox)Players.Items[i].Cells[1].FindControl("PID")).Text;
												cmd2.Parameters.Add(paramColl1[2]);
	
												paramColl1[3]=new SqlParameter();
												paramColl1[3].ParameterName="@Comments";
												paramColl1[3].Value=((TextBox)Players.Items[i].Cells[1].FindControl("Comments")).Text;
												cmd2.Parameters.Add(paramColl1[3]);

												string sqlQuery1="insert into TournyPlayers values(@CoachID,@PlayerName,@PlayerID,@Comments)";

												cmd2.Connection=con1;
												cmd2.CommandType=CommandType.Text;
												cmd2.CommandText=sqlQuery1;
												cmd2.ExecuteNonQuery();
											}

					} //if id>0
				
				con1.Close();
				Confirmation.Text="Record Updated";
				// The caption stays "Update", so further clicks keep updating the same record.
				Button2.Text="Update";
				}
			catch(Exception ex)
			{
				// On failure the exception text is written into the response and the connection
				// closed; any deletes or inserts already run are not undone.
				Response.Write(ex.ToString());
				con1.Close();

			}

		}//Button2.Text=="Update" 

		}

}
}
