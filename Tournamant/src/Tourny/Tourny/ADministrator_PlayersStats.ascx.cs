/*
 * Lets a user enter the result of one match, chosen by the MatchID request value, together with
 * each player's statistics for both teams. On the first visit Page_Load calls PopulateMatch, which
 * fills the team names and any stored points, and only then PopulateTeamA and PopulateTeamB, which
 * look players up by those names; postbacks rely on view state. btnTeam_Click derives winner and
 * margin and inserts or updates the TournyTeamStats row, and btnPlayers_Click replaces the match's
 * player rows with the grids' contents. Database errors are caught and written into the response.
 */
namespace Tourny.Tourny{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Data.SqlClient;
	/// <summary>
		///		Summary description for TeamStats.
		/// </summary>
		public class TeamStats : System.Web.UI.UserControl
	{
		private string ConnectionString="";
		/// <summary>
		/// Set from the request in Page_Load on every request, postbacks included, because fields
		/// do not survive between requests; it is null when the request carries no MatchID value.
		/// </summary>
		private string MatchID="";
		protected System.Web.UI.WebControls.TextBox PointsA;
		protected System.Web.UI.WebControls.TextBox PointsB;
		protected System.Web.UI.WebControls.TextBox TeamA;
		protected System.Web.UI.WebControls.TextBox TeamB;
		protected System.Web.UI.WebControls.Button btnTeam;
		protected System.Web.UI.WebControls.Button btnPlayers;
		protected System.Web.UI.WebControls.DataGrid TeamaGrid;
		protected System.Web.UI.WebControls.DataGrid TeambGrid;
		protected RegularExpressionValidator RegularExpressionValidator1;
		protected RegularExpressionValidator RegularExpressionValidator2;
		protected System.Web.UI.WebControls.Label Confirmation;

		private void Page_Load(object sender, System.EventArgs e)
		{	
			ConnectionString=System.Configuration.ConfigurationSettings.AppSettings.Get("Tourny");
			MatchID=Convert.ToString(Request["MatchID"]);
			if(!IsPostBack)
			{
			
				// PopulateMatch has to run first, because both grid queries pass TeamA.Text or
				// TeamB.Text, which it fills, as @Team.
				PopulateMatch();
				TeamaGrid.DataSource=PopulateTeamA();
				TeamaGrid.DataBind();
				TeambGrid.DataSource=PopulateTeamB();
				TeambGrid.DataBind();
		
			}
			
		}
		private void PopulateMatch()
		{
			SqlConnection con=new SqlConnection();
			SqlCommand cmd=new SqlCommand();
			try
			{
				con.ConnectionString=ConnectionString;
				cmd.CommandText="select * from tournyschedule where matchid=@MatchID";
				// The cast and ?? pass DBNull when MatchID is null, so the query still runs and
				// simply matches no row.
				cmd.Parameters.Add(new SqlParameter("@MatchID",(object)MatchID??DBNull.Value));
				cmd.CommandType=System.Data.CommandType.Text;
				con.Open();
				cmd.Connection=con;
				SqlDataReader dr=cmd.ExecuteReader();
				// If several rows match, the loop leaves the last row's team names in the boxes.
				if(dr.HasRows)
					while(dr.Read())
					{
						TeamA.Text=dr["TeamOne"].ToString();
						TeamB.Text=dr["TeamTwo"].ToString();
					}
				cmd=new SqlCommand();
				cmd.CommandText="select * from tournyteamstats where matchid=@MatchID";
				cmd.Parameters.Add(new SqlParameter("@MatchID",(object)MatchID??DBNull.Value));
				cmd.Connection=con;
				// The first reader is closed before the second command executes on the same
				// connection; a connection that allows one open reader at a time would throw if it
				// were still open.
				dr.Close();
				dr=cmd.ExecuteReader();
				if(dr.HasRows)
					while(dr.Read())
					{
						PointsA.Text=dr["PointsTeamA"].ToString();
						PointsB.Text=dr["PointsTeamB"].ToString();
						// Finding a stats row switches the button to "Update", which btnTeam_Click
						// reads to choose UPDATE over INSERT; with no row the button keeps its
						// initial text.
						btnTeam.Text="Update";
					}
				con.Close();
			}
			catch(Exception ex)
			{
				con.Close();
				Response.Write(ex.ToString());
			}
		}
		/// <summary>
		/// Builds the player table for the team in TeamA.Text, whose coach is the first
		/// tournycoaches row with that team label. A first query checks whether stats already exist
		/// for this match and coach; if so the stats are read joined with player names, otherwise
		/// the coach's roster is read with empty stat columns, so a match without stats shows its
		/// players ready for input.
		/// </summary>
		private DataTable PopulateTeamA()
		{
			
			SqlConnection con=new SqlConnection();
			SqlCommand cmd=new SqlCommand();
			DataTable dt=new DataTable();
			try
			{
				con.ConnectionString=ConnectionString;
				con.Open();
				string str="";
				SqlCommand cmd1=new SqlCommand();
				cmd1.CommandText="select * from tournyplayerstats where matchid=@MatchID and CoachID in(select top 1  coachid from tournycoaches where teamlabel=@Team)";
				cmd1.Parameters.Add(new SqlParameter("@MatchID",(object)MatchID??DBNull.Value));
				cmd1.Parameters.Add(new SqlParameter("@Team",TeamA.Text));
				cmd1.Connection=con;
				SqlDataReader dr=cmd1.ExecuteReader();
				if(dr.HasRows)
				{
					// These aliases match those in the else branch, e.g. GoalAttempted as GAttemp
					// against '' as GAttemp, so the table and the grid bound to it get the same
					// column names whichever branch runs.
					str="select a.PlayerID as PID,PlayerName,a.CoachID,GoalAttempted as GAttemp,GoalMade as GMade,AssistPlayer as APlayer,ThrowsAttempted as FThrowA,ThrowsMade as FThrowM,TotalSteals as TotalSA,BlockShorts as BlockedA,TotalRebounds as ReboundsA, PlayingTime AS PlayingA from tournyplayerstats a ";
					str+=" join tournyplayers b on b.coachid=b.coachid and a.playerid=b.pid ";
					str+=" where matchid=@MatchID and a.coachid in(select top 1  coachid from tournycoaches where teamlabel=@Team)";	
				}
				else
				{
					str="select PID,PlayerName,CoachID,'' as GAttemp,'' as GMade,'' as APlayer,'' as FThrowA,'' as FThrowM,'' as TotalSA,'' as BlockedA,'' as ReboundsA, '' AS PlayingA ";
					str+=" from tournyplayers ";
					str+=" where coachid in(select top 1  coachid from tournycoaches where teamlabel=@Team)";					
				}
				dr.Close();
				cmd1.Dispose();
				// Both parameters are added whichever query was chosen; the roster query refers
				// only to @Team.
				cmd.CommandText=str;
				cmd.Parameters.Add(new SqlParameter("@MatchID",(object)MatchID??DBNull.Value));
				cmd.Parameters.Add(new SqlParameter("@Team",TeamA.Text));
				cmd.CommandType=System.Data.CommandType.Text;
				cmd.Connection=con;
				SqlDataReader dr1=cmd.ExecuteReader();
				// Column 0 is SrNo and reader column j goes to j+1; each value is stored through
				// ToString, so a DBNull becomes an empty string.
				DataColumn col1=new DataColumn();
				col1.ColumnName="SrNo";
				dt.Columns.Add(col1);
				for (int i=0;i<dr1.FieldCount ;i++)
				{
					col1=new DataColumn();
					col1.ColumnName=dr1.GetName(i);
					dt.Columns.Add(col1);
				}
				if (dr1.HasRows)
				{
					// k numbers the rows 1, 2, 3 in read order.
					int k=1;
					while (dr1.Read())
					{
						DataRow dtrow=dt.NewRow();
						dtrow["SrNo"]=k.ToString();
						for(int j=0;j<dr1.FieldCount;j++)
						{
							dtrow[j+1]=dr1[j].ToString();
						}
						k++;
						dt.Rows.Add(dtrow);
					}
				}
				con.Close();		
			}
			catch(Exception ex)
			{
				con.Close();
				Response.Write(ex.ToString());
			}
			return dt;
		}
		private DataTable PopulateTeamB()
		{
			
			SqlConnection con=new SqlConnection();
			SqlCommand cmd=new SqlCommand();
			DataTable dt=new DataTable();
			try
			{
				con.ConnectionString=ConnectionString;
				con.Open();
				string str="";
				SqlCommand cmd1=new SqlCommand();
				cmd1.CommandText="select * from tournyplayerstats where matchid=@MatchID and CoachID in(select top 1  coachid from tournycoaches where teamlabel=@Team)";
				cmd1.Parameters.Add(new SqlParameter("@MatchID",(object)MatchID??DBNull.Value));
				cmd1.Parameters.Add(new SqlParameter("@Team",TeamB.Text));
				cmd1.Connection=con;
				SqlDataReader dr=cmd1.ExecuteReader();
				if(dr.HasRows)					
				{
					str="select a.PlayerID as PID,PlayerName,a.CoachID,GoalAttempted as GAttemp,GoalMade as GMade,AssistPlayer as APlayer,ThrowsAttempted as FThrowA,ThrowsMade as FThrowM,TotalSteals as TotalSA,BlockShorts as BlockedA,TotalRebounds as ReboundsA, PlayingTime AS PlayingA from tournyplayerstats a ";
					str+=" join tournyplayers b on b.coachid=b.coachid and a.playerid=b.pid ";
					str+=" where matchid=@MatchID and a.coachid in(select top 1  coachid from tournycoaches where teamlabel=@Team)";
				}
				else
				{
					str="select PID,PlayerName,CoachID,'' as GAttemp,'' as GMade,'' as APlayer,'' as FThrowA,'' as FThrowM,'' as TotalSA,'' as BlockedA,'' as ReboundsA, '' AS PlayingA ";
					str+=" from tournyplayers ";
					str+=" where coachid in(select top 1  coachid from tournycoaches where teamlabel=@Team)";
				}
				dr.Close();
				cmd1.Dispose();
				cmd.CommandText=str;
				cmd.Parameters.Add(new SqlParameter("@MatchID",(object)MatchID??DBNull.Value));
				cmd.Parameters.Add(new SqlParameter("@Team",TeamB.Text));
				cmd.CommandType=System.Data.CommandType.Text;
				cmd.Connection=con;
				SqlDataReader dr1=cmd.ExecuteReader();
				DataColumn col1=new DataColumn();
				col1.ColumnName="SrNo";
				dt.Columns.Add(col1);
				for (int i=0;i<dr1.FieldCount ;i++)
				{
					col1=new DataColumn();
					col1.ColumnName=dr1.GetName(i);
					dt.Columns.Add(col1);
				}
				if (dr1.HasRows)
				{
					int k=1;
					while (dr1.Read())
					{
						DataRow dtrow=dt.NewRow();
						dtrow["SrNo"]=k.ToString();
						for(int j=0;j<dr1.FieldCount;j++)
						{
							dtrow[j+1]=dr1[j].ToString();
						}
						k++;
						dt.Rows.Add(dtrow);
					}
				}
				con.Close();		
			}
			catch(Exception ex)
			{
				con.Close();
				Response.Write(ex.ToString());
			}
			return dt;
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
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.btnTeam.Click += new System.EventHandler(this.btnTeam_Click);
			this.btnPlayers.Click += new System.EventHandler(this.btnPlayers_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Compares the points as integers to pick Winner and Margin: PointsA 72 and PointsB 65
		/// give Winner = TeamA.Text and Margin 7, while equal points give "Tie" and 0. Text that is
		/// not a whole number makes Convert.ToInt32 throw, the catch writes the exception to the
		/// page, and nothing is saved.
		/// </summary>
		private void btnTeam_Click(object sender, System.EventArgs e)
		{
			SqlConnection con=new SqlConnection();
			SqlCommand cmd=new SqlCommand();
			DataTable dt=new DataTable();
			try
			{
				con.ConnectionString=ConnectionString;
				string Winner="";
				int Margin;
				
				if(Convert.ToInt32(PointsA.Text)>Convert.ToInt32(PointsB.Text))
				{
					Winner=TeamA.Text;
					Margin=Convert.ToInt32(PointsA.Text)-Convert.ToInt32(PointsB.Text);
				}
				else if(Convert.ToInt32(PointsA.Text)<Convert.ToInt32(PointsB.Text))
				{
					Winner=TeamB.Text;
					Margin=Convert.ToInt32(PointsB.Text)-Convert.ToInt32(PointsA.Text);
				}
				else
				{
					Winner="Tie";
					Margin=0;
				}
				// MatchID is converted to int here, so non-numeric MatchID text also ends in the
				// catch before any SQL runs.
				SqlParameter [] parameter=new SqlParameter[7];
				parameter[0]=new SqlParameter();
				parameter[0].ParameterName="@MatchID";
				parameter[0].Value=Convert.ToInt32(MatchID);
				cmd.Parameters.Add(parameter[0]);
							
				parameter[1]=new SqlParameter();
				parameter[1].ParameterName="@TeamOne";
				parameter[1].Value=TeamA.Text;
				cmd.Parameters.Add(parameter[1]);


				parameter[2]=new SqlParameter();
				parameter[2].ParameterName="@TeamTwo";
				parameter[2].Value=TeamB.Text;
				cmd.Parameters.Add(parameter[2]);
							
				parameter[3]=new SqlParameter();
				parameter[3].ParameterName="@PointsTeamA";
				parameter[3].Value=Convert.ToInt32(PointsA.Text);
				cmd.Parameters.Add(parameter[3]);
							
				parameter[4]=new SqlParameter();
				parameter[4].ParameterName="@PointsTeamB";
				parameter[4].Value=Convert.ToInt32(PointsB.Text);
				cmd.Parameters.Add(parameter[4]);
							
				parameter[5]=new SqlParameter();
				parameter[5].ParameterName="@Winner";
				parameter[5].Value=Winner;
				cmd.Parameters.Add(parameter[5]);
							
				parameter[6]=new SqlParameter();
				parameter[6].ParameterName="@Margin";
				parameter[6].Value=Margin;
				cmd.Parameters.Add(parameter[6]);
			// btnTeam.Text, set by PopulateMatch or by a save and kept in view state across postbacks, picks
			// INSERT or UPDATE. The INSERT lists no columns, so TournyTeamStats must have exactly
			// these seven columns in this order.
			if(btnTeam.Text=="Save")
				cmd.CommandText="insert into TournyTeamStats values(@MatchID,@TeamOne,@TeamTwo,@PointsTeamA,@PointsTeamB,@Winner,@Margin)";
			else
				cmd.CommandText="update TournyTeamStats set TeamOne=@TeamOne,TeamTwo=@TeamTwo,PointsTeamA=@PointsTeamA,PointsTeamB=@PointsTeamB,Winner=@Winner,WinningMargin=@Margin where MatchID=@MatchID";
				
				cmd.CommandType=System.Data.CommandType.Text;
				
				con.Open();
				cmd.Connection=con;
				cmd.ExecuteNonQuery();
			
				con.Close();
				// After a successful save the button reads "Update", so clicking it again updates
				// the row just inserted instead of inserting a second one.
				Confirmation.Text="Updated";
				btnTeam.Text="Update";
			
											
			}
			catch(Exception ex)
			{
				con.Close();
				Response.Write(ex.ToString());
			}
		}
		/// <summary>
		/// Deletes every tournyplayerstats row for the match, then inserts one row per item of
		/// TeamaGrid and then of TeambGrid, taken from the text boxes in each item's cells. The
		/// commands share one connection but no transaction, so an error midway leaves the delete
		/// done and only the rows inserted before it, and the catch writes the exception to the
		/// page.
		/// </summary>
		private void btnPlayers_Click(object sender, System.EventArgs e)
		{
			SqlConnection con=new SqlConnection(ConnectionString);
			try
			{
				con.Open();
				string strDel="delete from tournyplayerstats where Matchid=@MatchID";
				SqlCommand cmdDel=new SqlCommand();
				cmdDel.CommandText=strDel;
				cmdDel.Parameters.Add(new SqlParameter("@MatchID",(object)MatchID??DBNull.Value));
				cmdDel.CommandType=System.Data.CommandType.Text;
				cmdDel.Connection=con;
				cmdDel.ExecuteNonQuery();
				for(int i=0;i<TeamaGrid.Items.Count;i++)
				{
					SqlParameter [] parameter=new SqlParameter[12];
					SqlCommand cmd=new SqlCommand();
					parameter[0]=new SqlParameter();
					parameter[0].ParameterName="@MatchID";
					parameter[0].Value=MatchID;
					cmd.Parameters.Add(parameter[0]);
							
					parameter[1]=new SqlParameter();
					parameter[1].ParameterName="@CoachID";
					// The CoachID and PlayerID boxes both sit in cell 0; FindControl looks them up
					// by ID, so CIDA and PIDA must match the grid's item template, and a missing
					// ID gives null, which makes the .Text access throw.
					parameter[1].Value=((TextBox)TeamaGrid.Items[i].Cells[0].FindControl("CIDA")).Text;
					cmd.Parameters.Add(parameter[1]);


					parameter[2]=new SqlParameter();
					parameter[2].ParameterName="@PlayerID";
					parameter[2].Value=((TextBox)TeamaGrid.Items[i].Cells[0].FindControl("PIDA")).Text;
					cmd.Parameters.Add(parameter[2]);
							
					parameter[3]=new SqlParameter();
					parameter[3].ParameterName="@GAttempt";
					parameter[3].Value=((TextBox)TeamaGrid.Items[i].Cells[2].FindControl("GAttempA")).Text;
					cmd.Parameters.Add(parameter[3]);
							
					parameter[4]=new SqlParameter();
					parameter[4].ParameterName="@GMade";
					parameter[4].Value=((TextBox)TeamaGrid.Items[i].Cells[3].FindControl("GMade")).Text;
					cmd.Parameters.Add(parameter[4]);
							
					parameter[5]=new SqlParameter();
					parameter[5].ParameterName="@APlayer";
					parameter[5].Value=((TextBox)TeamaGrid.Items[i].Cells[4].FindControl("APlayer")).Text;
					cmd.Parameters.Add(parameter[5]);
					
					parameter[6]=new SqlParameter();
					parameter[6].ParameterName="@FThrowA";
					parameter[6].Value=((TextBox)TeamaGrid.Items[i].Cells[5].FindControl("FThrowAA")).Text;
					cmd.Parameters.Add(parameter[6]);
							
					parameter[7]=new SqlParameter();
					parameter[7].ParameterName="@FThrowMA";
					parameter[7].Value=((TextBox)TeamaGrid.Items[i].Cells[6].FindControl("FThrowMA")).Text;
					cmd.Parameters.Add(parameter[7]);
							
					parameter[8]=new SqlParameter();
					parameter[8].ParameterName="@TotalSA";
					parameter[8].Value=((TextBox)TeamaGrid.Items[i].Cells[7].FindControl("TotalSA")).Text;
					cmd.Parameters.Add(parameter[8]);
							
					parameter[9]=new SqlParameter();
					parameter[9].ParameterName="@BlockedA";
					parameter[9].Value=((TextBox)TeamaGrid.Items[i].Cells[8].FindControl("BlockedA")).Text;
					cmd.Parameters.Add(parameter[9]);
							
					parameter[10]=new SqlParameter();
					parameter[10].ParameterName="@ReboundsA";
					parameter[10].Value=((TextBox)TeamaGrid.Items[i].Cells[9].FindControl("ReboundsA")).Text;
					cmd.Parameters.Add(parameter[10]);
							
					parameter[11]=new SqlParameter();
					parameter[11].ParameterName="@PlayingA";
					parameter[11].Value=((TextBox)TeamaGrid.Items[i].Cells[10].FindControl("PlayingA")).Text;
					cmd.Parameters.Add(parameter[11]);
			
					cmdDel.Dispose();
														
					// The insert lists no columns, so tournyplayerstats must have exactly these
					// twelve columns in this order; every value is passed as the text box's
					// string.
					strDel="insert into tournyplayerstats values(@MatchID,@CoachID,@PlayerID,@GAttempt,@GMade,@APlayer,@FThrowA,@FThrowMA,@TotalSA,@BlockedA,@ReboundsA,@PlayingA)";
				
					cmd.CommandText=strDel;
					cmd.CommandType=System.Data.CommandType.Text;
				
					cmd.Connection=con;
					cmd.ExecuteNonQuery();
				
				}
				for(int i=0;i<TeambGrid.Items.Count;i++)
				{
					SqlParameter [] parameter=new SqlParameter[12];
					SqlCommand cmd=new SqlCommand();
					parameter[0]=new SqlParameter();
					parameter[0].ParameterName="@MatchID";
					parameter[0].Value=MatchID;
					cmd.Parameters.Add(parameter[0]);
							
					parameter[1]=new SqlParameter();
					parameter[1].ParameterName="@CoachID";
					// The B grid's control IDs are not a plain A-to-B swap (GMadeB, BPlayer,
					// FThrowB), while the parameter names stay those of the A loop.
					parameter[1].Value=((TextBox)TeambGrid.Items[i].Cells[0].FindControl("CIDB")).Text;
					cmd.Parameters.Add(parameter[1]);


					parameter[2]=new SqlParameter();
					parameter[2].ParameterName="@PlayerID";
					parameter[2].Value=((TextBox)TeambGrid.Items[i].Cells[0].FindControl("PIDB")).Text;
					cmd.Parameters.Add(parameter[2]);
							
					parameter[3]=new SqlParameter();
					parameter[3].ParameterName="@GAttempt";
					parameter[3].Value=((TextBox)TeambGrid.Items[i].Cells[2].FindControl("GAttempB")).Text;
					cmd.Parameters.Add(parameter[3]);
							
					parameter[4]=new SqlParameter();
					parameter[4].ParameterName="@GMade";
					parameter[4].Value=((TextBox)TeambGrid.Items[i].Cells[3].FindControl("GMadeB")).Text;
					cmd.Parameters.Add(parameter[4]);
							
					parameter[5]=new SqlParameter();
					parameter[5].ParameterName="@APlayer";
					parameter[5].Value=((TextBox)TeambGrid.Items[i].Cells[4].FindControl("BPlayer")).Text;
					cmd.Parameters.Add(parameter[5]);
					
					parameter[6]=new SqlParameter();
					parameter[6].ParameterName="@FThrowA";
					parameter[6].Value=((TextBox)TeambGrid.Items[i].Cells[5].FindControl("FThrowB")).Text;
					cmd.Parameters.Add(parameter[6]);
							
					parameter[7]=new SqlParameter();
					parameter[7].ParameterName="@FThrowMA";
					parameter[7].Value=((TextBox)TeambGrid.Items[i].Cells[6].FindControl("FThrowMB")).Text;
					cmd.Parameters.Add(parameter[7]);
							
					parameter[8]=new SqlParameter();
					parameter[8].ParameterName="@TotalSA";
					parameter[8].Value=((TextBox)TeambGrid.Items[i].Cells[7].FindControl("TotalSB")).Text;
					cmd.Parameters.Add(parameter[8]);
							
					parameter[9]=new SqlParameter();
					parameter[9].ParameterName="@BlockedA";
					parameter[9].Value=((TextBox)TeambGrid.Items[i].Cells[8].FindControl("BlockedB")).Text;
					cmd.Parameters.Add(parameter[9]);
							
					parameter[10]=new SqlParameter();
					parameter[10].ParameterName="@ReboundsA";
					parameter[10].Value=((TextBox)TeambGrid.Items[i].Cells[9].FindControl("ReboundsB")).Text;
					cmd.Parameters.Add(parameter[10]);
							
					parameter[11]=new SqlParameter();
					parameter[11].ParameterName="@PlayingA";
					parameter[11].Value=((TextBox)TeambGrid.Items[i].Cells[10].FindControl("PlayingB")).Text;
					cmd.Parameters.Add(parameter[11]);
			
					cmdDel.Dispose();
														
					strDel="insert into tournyplayerstats values(@MatchID,@CoachID,@PlayerID,@GAttempt,@GMade,@APlayer,@FThrowA,@FThrowMA,@TotalSA,@BlockedA,@ReboundsA,@PlayingA)";
				
					cmd.CommandText=strDel;
					cmd.CommandType=System.Data.CommandType.Text;
				
					cmd.Connection=con;
					cmd.ExecuteNonQuery();
					// Set inside the loop, so "Updated" appears only when TeambGrid has at least
					// one item.
					Confirmation.Text="Updated";
				
				}
				con.Close();
				
			}
			catch(Exception ex)
			{
				con.Close();
				Response.Write(ex.ToString());
			}


		}
	}
}
