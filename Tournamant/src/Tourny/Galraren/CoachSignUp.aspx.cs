/*
 * An ASP.NET Web Forms page that lets a coach register a school entry with a roster of player
 * rows, or revise that entry later. On the first request, Page_Load binds a twenty-row table to
 * the Players grid. On a postback, those rows carry the typed player names, IDs and comments back
 * to the server. Button2_Click uses the button's caption as its mode: "Save" inserts a coach row,
 * finds its CoachID and inserts one player row per grid item, then switches the caption to
 * "Update". "Update" rewrites the coach row matched by email and password, deletes that coach's
 * players and inserts them again from the grid. The connection string is read in Page_Load and
 * used later in the same request by the click handler.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Configuration;

namespace Tourny.Galraren
{
	public class CoachSignUp : System.Web.UI.Page
	{
		/// <summary>
		/// Set on every request in Page_Load; Button2_Click depends on it, and Load runs before the
		/// postback click event.
		/// </summary>
		string ConnectionString = "";
		protected System.Web.UI.WebControls.TextBox SchoolName;
		protected System.Web.UI.WebControls.TextBox Coach;
		protected System.Web.UI.WebControls.TextBox Grade;
		protected System.Web.UI.WebControls.TextBox Address;
		protected System.Web.UI.WebControls.TextBox City;
		protected System.Web.UI.WebControls.TextBox Zip;
		protected System.Web.UI.WebControls.TextBox Email;
		protected System.Web.UI.WebControls.TextBox HomePhone;
		protected System.Web.UI.WebControls.TextBox CellPhone;
		protected System.Web.UI.WebControls.DataGrid Players;
		protected System.Web.UI.WebControls.Button Button2;
		protected System.Web.UI.WebControls.TextBox AB;
		protected System.Web.UI.WebControls.TextBox Password;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator3;
		protected System.Web.UI.WebControls.RegularExpressionValidator RegularExpressionValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator4;
		protected System.Web.UI.WebControls.TextBox ConfirmPassword;
		protected System.Web.UI.WebControls.CompareValidator CompareValidator1;
		protected System.Web.UI.WebControls.TextBox Signature;
		protected System.Web.UI.WebControls.RequiredFieldValidator Requiredfieldvalidator5;
		protected System.Web.UI.HtmlControls.HtmlTable CoachInfo;
		protected System.Web.UI.HtmlControls.HtmlTable GridTab;
		protected System.Web.UI.WebControls.Label Confirmation;

		/// <summary>
		/// Prepares the grid rows that the click handler reads the player entries from.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			// Read before the postback test because the click handler needs it on postbacks too.
			ConnectionString = ConfigurationSettings.AppSettings.Get("Tourny");
			if (!IsPostBack)
			{
				DataTable dt = new DataTable();
				DataColumn dc = new DataColumn();
				dc.ColumnName = "SrNo";
				dt.Columns.Add(dc);
				dc = new DataColumn();
				dc.ColumnName = "Match";
				dt.Columns.Add(dc);
				// i runs from 1 to 20, giving twenty rows with SrNo "1" through "20" and an empty
				// Match column; this row count sets how many player rows each save writes.
				for (int i = 1; i < 21; i++)
				{
					DataRow dr = dt.NewRow();
					dr[0] = i.ToString();
					dt.Rows.Add(dr);
				}
				// Bound only on the first request; binding again on a postback would replace the
				// rows before the click handler reads what was typed into them.
				Players.DataSource = dt;
				Players.DataBind();
			}
		}

		#region Web Form Designer generated code
		/// <summary>
		/// InitializeComponent attaches the Load and Click handlers; it must run before base.OnInit
		/// so they are in place before those events fire.
		/// </summary>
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

		/// <summary>
		/// Saves or updates the coach and the coach's roster, choosing the branch from the button
		/// caption and reporting the outcome in Confirmation.
		/// </summary>
		private void Button2_Click(object sender, System.EventArgs e)
		{
			// The caption is the only mode flag; Button.Text is kept in view state, so the value
			// set after a successful save carries over to the next postback.
			if (Button2.Text == "Save") 
			{
				SqlConnection myConnection = new SqlConnection();
				SqlCommand myCommand = new SqlCommand();
				// One parameter per placeholder in the insert below; they are matched by name, so
				// the order they are added in does not matter.
				SqlParameter[] prm = new SqlParameter[14];
				try 
				{
					myConnection.ConnectionString = ConnectionString;
					prm[0] = new SqlParameter();
					prm[0].ParameterName = "@SchoolName";
					prm[0].Value = SchoolName.Text;
					myCommand.Parameters.Add(prm[0]);

					prm[1] = new SqlParameter();
					prm[1].ParameterName = "@Coach";
					prm[1].Value = Coach.Text;
					myCommand.Parameters.Add(prm[1]);

					prm[2] = new SqlParameter();
					prm[2].ParameterName = "@Grade";
					prm[2].Value = Grade.Text;
					myCommand.Parameters.Add(prm[2]);

					prm[3] = new SqlParameter();
					prm[3].ParameterName = "@AB";
					prm[3].Value = AB.Text;
					myCommand.Parameters.Add(prm[3]);

					prm[4] = new SqlParameter();
					prm[4].ParameterName = "@Address";
					prm[4].Value = Address.Text;
					myCommand.Parameters.Add(prm[4]);

					prm[5] = new SqlParameter();
					prm[5].ParameterName = "@City";
					prm[5].Value = City.Text;
					myCommand.Parameters.Add(prm[5]);

					prm[6] = new SqlParameter();
					prm[6].ParameterName = "@Zip";
					prm[6].Value = Zip.Text;
					myCommand.Parameters.Add(prm[6]);

					prm[7] = new SqlParameter();
					prm[7].ParameterName = "@EMail";
					prm[7].Value = Email.Text;
					myCommand.Parameters.Add(prm[7]);

					prm[8] = new SqlParameter();
					prm[8].ParameterName = "@Password";
					prm[8].Value = Password.Text;
					myCommand.Parameters.Add(prm[8]);

					prm[9] = new SqlParameter();
					prm[9].ParameterName = "@HomePhone";
					prm[9].Value = HomePhone.Text;
					myCommand.Parameters.Add(prm[9]);

					prm[10] = new SqlParameter();
					prm[10].ParameterName = "@CellPhone";
					prm[10].Value = CellPhone.Text;
					myCommand.Parameters.Add(prm[10]);

					prm[11] = new SqlParameter();
					prm[11].ParameterName = "@CreatedDate";
					// On insert, both the creation stamp and the modification stamp take the
					// current server time.
					prm[11].Value = DateTime.Now;
					myCommand.Parameters.Add(prm[11]);

					prm[12] = new SqlParameter();
					prm[12].ParameterName = "@ModificationDate";
					prm[12].Value = DateTime.Now;
					myCommand.Parameters.Add(prm[12]);

					prm[13] = new SqlParameter();
					prm[13].ParameterName = "@Signature";
					prm[13].Value = Signature.Text;
					myCommand.Parameters.Add(prm[13]);
			
					// VALUES is positional, so its order must follow the column order of
					// TournyCoaches; the last column receives an empty string literal.
					string strQuery = "insert into TournyCoaches values(@SchoolName,@Coach,@Grade,@AB,@Address,@City,@Zip,@EMail,@Password,@HomePhone,@CellPhone,@CreatedDate,@ModificationDate,@Signature,'')";
					myCommand.CommandText = strQuery;
					myCommand.CommandType = CommandType.Text;
					myConnection.Open();
					myCommand.Connection = myConnection;
					myCommand.ExecuteNonQuery();

					SqlCommand myCommand1 = new SqlCommand();
					// Finds the row just inserted by email and coach name; ExecuteScalar returns
					// the CoachID from the first matching row.
					myCommand1.CommandText = "select CoachID from tournyCoaches where EMail=@EMail and Coach=@Coach";
					myCommand1.Parameters.Add(new SqlParameter("@EMail", Email.Text));
					myCommand1.Parameters.Add(new SqlParameter("@Coach", Coach.Text));
					myCommand1.CommandType = CommandType.Text;
					myCommand1.Connection = myConnection;
					// If no row matches, ExecuteScalar returns null, Convert.ToInt32 turns that
					// into 0, and the player inserts below are skipped.
					int coachid = Convert.ToInt32(myCommand1.ExecuteScalar());
					if (coachid > 0) 
					{
						// One insert per grid item, including rows left blank, which are stored
						// with empty strings; a twenty-row grid gives twenty inserts.
						for (int i = 0; i < Players.Items.Count; i++) 
						{
							SqlParameter[] prm1 = new SqlParameter[4];
							SqlCommand myCommand2 = new SqlCommand();
							prm1[0] = new SqlParameter();
							prm1[0].ParameterName = "@CoachID";
							prm1[0].Value = coachid;
							myCommand2.Parameters.Add(prm1[0]);

							prm1[1] = new SqlParameter();
							prm1[1].ParameterName = "@PlayerName";
							// The three text boxes are looked up in the second cell of each item;
							// if one is missing, the cast yields null, .Text throws, and the catch
							// block handles it.
							prm1[1].Value = ((TextBox)Players.Items[i].Cells[1].FindControl("PName")).Text;
							myCommand2.Parameters.Add(prm1[1]);

							prm1[2] = new SqlParameter();
							prm1[2].ParameterName = "@PlayerID";
							prm1[2].Value = ((TextBox)Players.Items[i].Cells[1].FindControl("PID")).Text;
							myCommand2.Parameters.Add(prm1[2]);
				
							prm1[3] = new SqlParameter();
							prm1[3].ParameterName = "@Comments";
							prm1[3].Value = ((TextBox)Players.Items[i].Cells[1].FindControl("Comments")).Text;
							myCommand2.Parameters.Add(prm1[3]);
			
							// Also positional, so it depends on the column order of TournyPlayers.
							strQuery = "insert into TournyPlayers values(@CoachID,@PlayerName,@PlayerID,@Comments)";

							myCommand2.Connection = myConnection;
							myCommand2.CommandType = CommandType.Text;
							myCommand2.CommandText = strQuery;
							myCommand2.ExecuteNonQuery();
						}
					}
					myConnection.Close();
					Confirmation.Text = "Record Saved";
					// After a successful save, the next click runs the update branch instead of
					// inserting another coach row.
					Button2.Text = "Update";
				}	
				catch (Exception exc) 
				{
					// The full exception text is written into the response, and Confirmation and
					// the caption stay as they were, so the next click retries the same mode.
					Response.Write(exc.ToString());
					// Close is also called when the failure happened before Open; closing an
					// unopened SqlConnection has no effect.
					myConnection.Close();
				}
			}
			else if (Button2.Text == "Update") 
			{
				SqlConnection myConnection = new SqlConnection();
				SqlCommand myCommand = new SqlCommand();
				SqlParameter[] prm = new SqlParameter[14];
				try 
				{
					myConnection.ConnectionString = ConnectionString;
					prm[0] = new SqlParameter();
					prm[0].ParameterName = "@SchoolName";
					prm[0].Value = SchoolName.Text;
					myCommand.Parameters.Add(prm[0]);

					prm[1] = new SqlParameter();
					prm[1].ParameterName = "@Coach";
					prm[1].Value = Coach.Text;
					myCommand.Parameters.Add(prm[1]);

					prm[2] = new SqlParameter();
					prm[2].ParameterName = "@Grade";
					prm[2].Value = Grade.Text;
					myCommand.Parameters.Add(prm[2]);

					prm[3] = new SqlParameter();
					prm[3].ParameterName = "@AB";
					prm[3].Value = AB.Text;
					myCommand.Parameters.Add(prm[3]);

					prm[4] = new SqlParameter();
					prm[4].ParameterName = "@Address";
					prm[4].Value = Address.Text;
					myCommand.Parameters.Add(prm[4]);

					prm[5] = new SqlParameter();
					prm[5].ParameterName = "@City";
					prm[5].Value = City.Text;
					myCommand.Parameters.Add(prm[5]);

					prm[6] = new SqlParameter();
					prm[6].ParameterName = "@Zip";
					prm[6].Value = Zip.Text;
					myCommand.Parameters.Add(prm[6]);

					prm[7] = new SqlParameter();
					prm[7].ParameterName = "@EMail";
					prm[7].Value = Email.Text;
					myCommand.Parameters.Add(prm[7]);

					prm[8] = new SqlParameter();
					prm[8].ParameterName = "@Password";
					prm[8].Value = Password.Text;
					myCommand.Parameters.Add(prm[8]);

					prm[9] = new SqlParameter();
					prm[9].ParameterName = "@HomePhone";
					prm[9].Value = HomePhone.Text;
					myCommand.Parameters.Add(prm[9]);

					prm[10] = new SqlParameter();
					prm[10].ParameterName = "@CellPhone";
					prm[10].Value = CellPhone.Text;
					myCommand.Parameters.Add(prm[10]);

					prm[11] = new SqlParameter();
					prm[11].ParameterName = "@CreatedDate";
					// The update statement never refers to @CreatedDate, so the stored creation
					// stamp stays unchanged.
					prm[11].Value = DateTime.Now;
					myCommand.Parameters.Add(prm[11]);

					prm[12] = new SqlParameter();
					prm[12].ParameterName = "@ModificationDate";
					prm[12].Value = DateTime.Now;
					myCommand.Parameters.Add(prm[12]);

					prm[13] = new SqlParameter();
					prm[13].ParameterName = "@Signature";
					prm[13].Value = Signature.Text;
					myCommand.Parameters.Add(prm[13]);
			
					// EMail and Password appear only in the WHERE clause, so together they select
					// the row and cannot be changed through this form.
					string strQuery = "update TournyCoaches set SchoolName=@SchoolName,Coach=@Coach,Grade=@Grade,AB=@AB,Address=@Address,City=@City,Zip=@Zip,HomePhone=@HomePhone,CellPhone=@CellPhone,ModificationDate=@ModificationDate,Signature=@Signature where Email=@EMail and Password=@Password";
					myCommand.CommandText = strQuery;
					myCommand.CommandType = CommandType.Text;
					myConnection.Open();
					myCommand.Connection = myConnection;
					// Zero rows affected means no row matched the email and password. The method
					// returns with the roster untouched and the caption still "Update".
					if (myCommand.ExecuteNonQuery() == 0)
					{
						myConnection.Close();
						Confirmation.Text = "Record not found or password does not match";
						return;
					}

					SqlCommand myCommand1 = new SqlCommand();
					// Coach is included in the match; it will match because the update above has
					// just written the same Coach value.
					myCommand1.CommandText = "select CoachID from tournyCoaches where EMail=@EMail and Coach=@Coach and Password=@Password";
					myCommand1.Parameters.Add(new SqlParameter("@EMail", Email.Text));
					myCommand1.Parameters.Add(new SqlParameter("@Coach", Coach.Text));
					myCommand1.Parameters.Add(new SqlParameter("@Password", Password.Text));
					myCommand1.CommandType = CommandType.Text;
					myCommand1.Connection = myConnection;
					int coachid = Convert.ToInt32(myCommand1.ExecuteScalar());
					if (coachid > 0) 
					{
						// Reuses myCommand1, whose three parameters stay attached but are not
						// referenced here. Deleting and then inserting again makes the grid the
						// complete roster, so any removed names disappear from the table.
						myCommand1.CommandText = "delete from tournyPlayers where CoachID=" + coachid;
						myCommand1.CommandType = CommandType.Text;
						myCommand1.ExecuteNonQuery();
						// Writes the same per-row inserts as the save branch, tied to the CoachID
						// that was kept.
						for (int i = 0; i < Players.Items.Count; i++) 
						{
							SqlParameter[] prm1 = new SqlParameter[4];
							SqlCommand myCommand2 = new SqlCommand();
							prm1[0] = new SqlParameter();
							prm1[0].ParameterName = "@CoachID";
							prm1[0].Value = coachid;
							myCommand2.Parameters.Add(prm1[0]);

							prm1[1] = new SqlParameter();
							prm1[1].ParameterName = "@PlayerName";
							prm1[1].Value = ((TextBox)Players.Items[i].Cells[1].FindControl("PName")).Text;
							myCommand2.Parameters.Add(prm1[1]);

							prm1[2] = new SqlParameter();
							prm1[2].ParameterName = "@PlayerID";
							prm1[2].Value = ((TextBox)Players.Items[i].Cells[1].FindControl("PID")).Text;
							myCommand2.Parameters.Add(prm1[2]);
				
							prm1[3] = new SqlParameter();
							prm1[3].ParameterName = "@Comments";
							prm1[3].Value = ((TextBox)Players.Items[i].Cells[1].FindControl("Comments")).Text;
							myCommand2.Parameters.Add(prm1[3]);
			
							strQuery = "insert into TournyPlayers values(@CoachID,@PlayerName,@PlayerID,@Comments)";

							myCommand2.Connection = myConnection;
							myCommand2.CommandType = CommandType.Text;
							myCommand2.CommandText = strQuery;
							myCommand2.ExecuteNonQuery();
						}
					}
					myConnection.Close();
					Confirmation.Text = "Record Updated";
					// The caption stays "Update", so later clicks keep revising the same record.
					Button2.Text = "Update";
				}	
				catch (Exception exc) 
				{
					Response.Write(exc.ToString());
					// Same handling as in the save branch: the exception text goes to the response
					// and the connection is closed.
					myConnection.Close();
				}
			}
		}
	}
}
