/*
 * A page that lists every coach row in the TeamNaming grid with a running serial number. From it a
 * user can set each coach's team label or delete a coach together with that coach's players.
 * PopulateGrid reads the coaches and binds the grid on the first request and again after each
 * delete. Save_Click writes back the label typed in every row. TeamNaming_ItemCommand handles the
 * Delete command.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Configuration;
using System.Data.SqlClient;

namespace Tournamant
{
	/// <summary>
	/// Summary description for TeamListing.
	/// </summary>
	public class TeamListing : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid TeamNaming;
		protected System.Web.UI.WebControls.Button Save;
		protected System.Web.UI.WebControls.Label Confirmation;
		string ConnectionString=null;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Reloaded on every request, because the Save and Delete handlers run on postbacks
			// after Load.
			ConnectionString	= ConfigurationSettings.AppSettings.Get("Tourny");
			if(!IsPostBack)
				PopulateGrid();

		
		}

		/// <summary>
		/// Builds a DataTable by hand so a SrNo column can be put in front of the query's columns.
		/// </summary>
		private void PopulateGrid()
		{
			SqlCommand cmd=new SqlCommand();
			SqlConnection con=new SqlConnection();

			try
			{
				
				con.ConnectionString=ConnectionString;
				con.Open();

				// CreatedDate comes back as text of at most 12 characters, and a missing TeamLabel
				// becomes an empty string.
				cmd.CommandText="select CoachID,SchoolName,Coach,City,Grade,convert(nvarchar(12),CreatedDate,106)as CreatedDate,isnull(TeamLabel,'') as TeamLabel from tournycoaches";
				cmd.CommandType=CommandType.Text;
				cmd.Connection=con;
				SqlDataReader dr=cmd.ExecuteReader();
				DataTable dt=new DataTable();

				// With no coach rows, no columns are built and the grid is not bound.
				if(dr.HasRows)
				{
					DataColumn dc= new DataColumn();
					dc.ColumnName="SrNo";

					dt.Columns.Add(dc);
					int i;

					// Table column j + 1 matches reader field j. With SrNo at 0, CoachID lands at
					// 1 and TeamLabel at 7.
					for(i=0;i<dr.FieldCount;i++)
					{
						dc= new DataColumn();
						dc.ColumnName=dr.GetName(i);
						dt.Columns.Add(dc);
					}
					int l=1;
					while(dr.Read())
					{
						DataRow dr1=dt.NewRow();
						for(int j=0;j<dt.Columns.Count;j++)
						{
							if(j==0)
								dr1[j]=l.ToString();
							else
								dr1[j]=dr[j-1];
						}
						l++;
						dt.Rows.Add(dr1);
					}
					TeamNaming.DataSource=dt;
					TeamNaming.DataBind();
				}
				con.Close();
			}
			catch(Exception ex)
			{
				Response.Write(ex.ToString());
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
			this.TeamNaming.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.TeamNaming_ItemCommand);
			this.Save.Click += new System.EventHandler(this.Save_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void Save_Click(object sender, System.EventArgs e)
		{
			SqlConnection con=new SqlConnection();

			try
			{
				// Updates run only when the Save button's caption is "Update".
				if (Save.Text=="Update")
				{
					con.ConnectionString=ConnectionString;
					for(int  i=0 ; i<TeamNaming.Items.Count;i++)
					{
						SqlCommand cmd=new SqlCommand();
						cmd.CommandType=System.Data.CommandType.Text;
						SqlParameter[] param=new SqlParameter[2];
						param[0]=new SqlParameter();

						// The coach key is read from the CID text box. Non-numeric text throws, so
						// the remaining rows are skipped while earlier rows stay updated.
						param[0].Value=Convert.ToInt32(((TextBox)TeamNaming.Items[i].Cells[6].FindControl("CID")).Text);
						param[0].ParameterName="@CoachID";
						param[0].DbType=System.Data.DbType.Int32;
						cmd.Parameters.Add(param[0]);

						param[1]=new SqlParameter();
						param[1].Value=((TextBox)TeamNaming.Items[i].Cells[0].FindControl("TeamLabel")).Text;
						param[1].ParameterName="@TeamLabel";
						cmd.Parameters.Add(param[1]);

						string str="update TournyCoaches set TeamLabel=@TeamLabel where CoachId=@CoachID";
						cmd.CommandText=str;
						// The connection is opened and closed once per row.
						con.Open();
						cmd.Connection=con;
						cmd.ExecuteNonQuery();
						con.Close();
						Confirmation.Text="Updated";
						Confirmation.Visible=true;
					}
				}
			}
			catch(Exception st)
			{
				Response.Write(st.ToString());
			}

		}

		private void TeamNaming_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			if(e.CommandName=="Delete")
			{
				SqlConnection con=new SqlConnection();
				try
				{
					con.ConnectionString=ConnectionString;
					con.Open();
					SqlCommand cmd=new SqlCommand();
					cmd.CommandType=System.Data.CommandType.Text;
					cmd.Connection=con;
					// The command argument is used as the CoachID for both deletes.
					cmd.Parameters.Add(new SqlParameter("@CoachID",e.CommandArgument));
					// Player rows are removed before their coach row, so none are left pointing at
					// a deleted CoachID.
					cmd.CommandText="delete from tournyPlayers where CoachID=@CoachID";
					cmd.ExecuteNonQuery();

					cmd.CommandText="delete from TournyCoaches where CoachID=@CoachID";
					cmd.ExecuteNonQuery();
					con.Close();
					
					Confirmation.Text="<font color=red>Deleted</font>";
					Confirmation.Visible=true;

				}
				catch(Exception)
				{
					// The failure is dropped silently, and the grid is still reloaded below.
					con.Close();
				}

				PopulateGrid();

				
			}
					
		}
	}
}
