/*
 * A tournament schedule page that lists matches in a grid, adds new matches, assigns two teams to
 * each match and deletes matches. On every request Page_Load reads the connection string and fills
 * two shared tables: TeamDt from GetTeams and SchDt from GetSchedule. The grid is bound only on
 * the first request or after a save or delete. Each bind fires ScheduleGrid_ItemDataBound, which
 * fills every row's two team lists from TeamDt and preselects teams from SchDt by row index. For
 * that reason SchDt must stay in the same order as the grid rows. update_Click then reads those
 * lists back and writes the chosen team names per match ID.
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
	public class TeamSchedule : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox Match;
		protected System.Web.UI.WebControls.TextBox MDate;
		protected System.Web.UI.WebControls.TextBox Time;
		protected System.Web.UI.WebControls.TextBox Venue;
		protected System.Web.UI.WebControls.Button btnSave;
		protected System.Web.UI.WebControls.Button update;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator3;
		protected System.Web.UI.WebControls.DataGrid ScheduleGrid;
		protected System.Web.UI.WebControls.Label Confirmation;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			// This has to run first, because GetTeams and GetSchedule both connect with
			// ConnectionString.
			ConnectionString=ConfigurationSettings.AppSettings.Get("Tourny");
			
			// Both tables are reloaded on postbacks too, because binding after a save or delete,
			// or during ItemDataBound, reads TeamDt and SchDt.
			TeamDt=GetTeams();
			SchDt= GetSchedule();
			if(!IsPostBack)
			{
				// This yyyy-MM-dd HH:mm default is the text that btnSave_Click later parses with
				// Convert.ToDateTime.
				MDate.Text=System.DateTime.Now.ToString("yyyy-MM-dd HH:mm");
				ScheduleGrid.DataSource=SchDt;
				ScheduleGrid.DataBind();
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
			this.btnSave.Click+=new System.EventHandler(btnSave_Click);
			this.ScheduleGrid.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.ScheduleGrid_ItemCommand);
			this.ScheduleGrid.ItemDataBound+=new System.Web.UI.WebControls.DataGridItemEventHandler(ScheduleGrid_ItemDataBound);
			this.update.Click+=new System.EventHandler(update_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Stays empty until Page_Load sets it from the Tourny app setting.
		/// </summary>
		private string ConnectionString="";
		
		DataTable TeamDt=null;
		DataTable SchDt=null;

		/// <summary>
		/// Copies CoachID and TeamLabel into an untyped table whose columns are named from the
		/// reader. On any exception, the table built up to that point is returned.
		/// </summary>
		private DataTable GetTeams()
		{
			SqlConnection myConnection=new SqlConnection();
			SqlCommand cmd=new SqlCommand();
			DataTable MyTable=new DataTable();
			try
			{
				myConnection.ConnectionString=ConnectionString;
				cmd.CommandType=CommandType.Text;
				myConnection.Open();
				cmd.Connection=myConnection;
				cmd.CommandType=CommandType.Text;
				cmd.CommandText="select CoachID,TeamLabel from TournyCoaches";
				SqlDataReader MyReader=cmd.ExecuteReader();
				for(int i=0; i<MyReader.FieldCount;i++)
				{
					DataColumn MyCol=new DataColumn();
					MyCol.ColumnName=MyReader.GetName(i);
					MyTable.Columns.Add(MyCol);
				}

				// Row 0 is a TBD placeholder with value "0". update_Click treats SelectedIndex 0
				// as no team chosen, so this row must stay first.
				DataRow rw=MyTable.NewRow();
				rw[0]="0";
				rw[1]="TBD";
				MyTable.Rows.Add(rw);

				while(MyReader.Read())
				{
					DataRow NewRow= MyTable.NewRow();
					for(int i=0; i< MyReader.FieldCount;i++)
						NewRow[i]=MyReader.GetValue(i);
					MyTable.Rows.Add(NewRow);
				}
			}
			catch(Exception) {}
			finally
			{
				myConnection.Close();
			}
				return MyTable;
		}

		/// <summary>
		/// Builds the table the grid shows, ordered by date ascending. An extra SrNo column is
		/// placed in front, so reader column i lands at table column i+1. The isnull calls turn
		/// missing teams into empty strings, which ItemDataBound treats as having no preselection.
		/// </summary>
		private DataTable GetSchedule()
		{
			SqlConnection myConnection=new SqlConnection();
			SqlCommand cmd=new SqlCommand();
			DataTable MyTable=new DataTable();
			try
			{
				myConnection.ConnectionString=ConnectionString;
				cmd.CommandType=CommandType.Text;
				myConnection.Open();
				cmd.Connection=myConnection;
				cmd.CommandType=CommandType.Text;
				cmd.CommandText="select MatchID,Match,DateTime,Vennue,isnull(TeamOne,'') as TeamOne,isnull(TeamTwo,'') as TeamTwo from TournySchedule order by datetime asc";
				SqlDataReader MyReader=cmd.ExecuteReader();
				DataColumn MyCol=new DataColumn();
				MyCol.ColumnName="SrNo";
                MyTable.Columns.Add(MyCol);
				
				for(int i=0; i<MyReader.FieldCount;i++)
				{
					MyCol=new DataColumn();
					MyCol.ColumnName=MyReader.GetName(i);
					
					MyTable.Columns.Add(MyCol);
				}
				// SrNo counts up from 1. For example, the earliest match gets "1", the next gets
				// "2", and so on.
				int counter=1;

				while(MyReader.Read())
				{
					DataRow NewRow= MyTable.NewRow();
					NewRow[0]=counter.ToString();
					for(int i=0; i< MyReader.FieldCount;i++)
						NewRow[i+1]=MyReader.GetValue(i);
					counter++;
                    MyTable.Rows.Add(NewRow);
				}
			}
			catch(Exception) {}
			finally
			{
				myConnection.Close();
			}
			return MyTable;

		}

		
		/// <summary>
		/// Inserts a match with its name, parsed date and venue, leaving both team columns unset. A
		/// date that cannot be parsed throws, and the exception text is written to the response
		/// instead of saving.
		/// </summary>
		private void btnSave_Click(object sender, System.EventArgs e)
		{
			
			SqlConnection myConnection=new SqlConnection();
			SqlCommand cmd=new SqlCommand();
			myConnection.ConnectionString=ConnectionString;
			try
			{
				SqlParameter[] myParam=new SqlParameter[3];
				myParam[0]=new SqlParameter();
				myParam[0].ParameterName="@Match";
				myParam[0].Value=Match.Text;
				cmd.Parameters.Add(myParam[0]);

				myParam[1]=new SqlParameter();
				myParam[1].ParameterName="@DateTime";
				myParam[1].Value=Convert.ToDateTime(MDate.Text);
				cmd.Parameters.Add(myParam[1]);

				myParam[2]=new SqlParameter();
				myParam[2].ParameterName="@Vennue";
				myParam[2].Value=Venue.Text;
				cmd.Parameters.Add(myParam[2]);
				
				cmd.CommandType=CommandType.Text;
				cmd.CommandText="insert into TournySchedule(Match,DateTime,Vennue) values(@Match,@DateTime,@Vennue)";
				myConnection.Open();
				cmd.Connection=myConnection;
				cmd.ExecuteNonQuery();
				myConnection.Close();
				// This calls this class's private DataBind, which refetches SchDt and rebinds the
				// grid so the new match appears.
				DataBind();
				Confirmation.Text="Saved";
			
			}
			catch(Exception ex)
			{
				Response.Write(ex.ToString());
				myConnection.Close();
			}
			
		}

		/// <summary>
		/// Rows whose fifth cell holds no controls are skipped. For the others, both drop-downs are
		/// bound to TeamDt, showing TeamLabel with CoachID as the value. Preselection matches by
		/// label text, because update_Click stores names rather than IDs.
		/// </summary>
		private void ScheduleGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
		{
			if(e.Item.Cells[4].Controls.Count >0)
			if(e.Item.Cells[4].FindControl("TeamA").ID=="TeamA" || e.Item.Cells[4].FindControl("TeamB").ID=="TeamB")
			{
				DropDownList acombo = (DropDownList)e.Item.Cells[4].FindControl("TeamA");
				acombo.DataSource=TeamDt;
				acombo.DataTextField="TeamLabel";
				acombo.DataValueField="CoachID";
				// e.Item.ItemIndex is used as a row index into SchDt, which only works while the
				// grid was bound from that same table.
				string selvala=SchDt.Rows[e.Item.ItemIndex]["TeamOne"].ToString();
				string selvalb = SchDt.Rows[e.Item.ItemIndex]["TeamTwo"].ToString();
				
				DropDownList mycombo = (DropDownList) e.Item.Cells[4].FindControl("TeamA");
				
                e.Item.Cells[4].FindControl("TeamA").DataBind();
				// An empty name leaves the default selection, which is the TBD row at index 0.
				if(selvala.Length>0)
					mycombo.SelectedIndex=mycombo.Items.IndexOf(mycombo.Items.FindByText(selvala));
				
				DropDownList bcombo = (DropDownList)e.Item.Cells[4].FindControl("TeamB");
				bcombo.DataSource=TeamDt;
				
				bcombo.DataTextField="TeamLabel";
				bcombo.DataValueField="CoachID";
				e.Item.Cells[4].FindControl("TeamB").DataBind();
				DropDownList lmycombo = (DropDownList) e.Item.Cells[4].FindControl("TeamB");
				if(selvalb.Length>0)
					lmycombo.SelectedIndex=lmycombo.Items.IndexOf(lmycombo.Items.FindByText(selvalb));


			}
		}

		/// <summary>
		/// Walks every grid row and saves the selected team labels into TeamOne and TeamTwo for the
		/// match whose ID is in the row's TextBox1. Rows where either list is still at index 0 are
		/// left alone. The connection is opened and closed once per written row. An exception stops
		/// the loop, but rows already written stay written.
		/// </summary>
		private void update_Click(object sender, System.EventArgs e)
		{
			SqlConnection myConnection=new SqlConnection();
			
			myConnection.ConnectionString=ConnectionString;
			
			try
			{
				for(int y=0; y<ScheduleGrid.Items.Count;y++)
				{
					// A fresh command is made for each row so parameters from earlier rows do not
					// build up.
					SqlCommand cmd=new SqlCommand();
					DropDownList acombo = (DropDownList)ScheduleGrid.Items[y].Cells[4].FindControl("TeamA");
					DropDownList bcombo = (DropDownList)ScheduleGrid.Items[y].Cells[4].FindControl("TeamB");
					TextBox txtID=(TextBox)ScheduleGrid.Items[y].Cells[0].FindControl("TextBox1");
					if(acombo.SelectedIndex >0 && bcombo.SelectedIndex>0)
					{
						cmd.CommandType=CommandType.Text;
						SqlParameter[] myParam=new SqlParameter[3];
						myParam[0]=new SqlParameter();
						myParam[0].ParameterName="@TeamO";
						myParam[0].Value=acombo.SelectedItem.Text;
						cmd.Parameters.Add(myParam[0]);

						myParam[1]=new SqlParameter();
						myParam[1].ParameterName="@TeamT";
						myParam[1].Value=bcombo.SelectedItem.Text;
						cmd.Parameters.Add(myParam[1]);

						myParam[2]=new SqlParameter();
						myParam[2].ParameterName="@MatchID";
						myParam[2].Value=txtID.Text;
						cmd.Parameters.Add(myParam[2]);
						myConnection.Open();
						cmd.Connection=myConnection;
						cmd.CommandText="update TournySchedule set TeamOne=@TeamO , TeamTwo=@TeamT where Matchid=@MatchID";
						cmd.ExecuteNonQuery();
						myConnection.Close();
						Confirmation.Text="Updated";
					}
				}
			}
			catch(Exception ex)
			{
				Response.Write(ex.ToString());
			}

		}

		/// <summary>
		/// Only the Delete command is handled, and e.CommandArgument is used as the match ID. Rows
		/// in tournyteamstats are removed before the schedule row, using the same parameter. The
		/// grid is rebound whether or not the deletes succeed.
		/// </summary>
		private void ScheduleGrid_ItemCommand(object source, DataGridCommandEventArgs e)
		{
			if(e.CommandName=="Delete")
			{
				SqlConnection myConnection=new SqlConnection();
				try
				{
					myConnection.ConnectionString=ConnectionString;
					myConnection.Open();
					SqlCommand cmd=new SqlCommand();
					cmd.CommandType=CommandType.Text;
					cmd.Connection=myConnection;
					cmd.Parameters.AddWithValue("@MatchID", e.CommandArgument);
					cmd.CommandText="delete from tournyteamstats where matchid=@MatchID";
					cmd.ExecuteNonQuery();
					cmd.CommandText="delete from tournyschedule where matchid=@MatchID";
					cmd.ExecuteNonQuery();
					myConnection.Close();
					Confirmation.Text="<font color=red>Deleted</font>";
				}
				catch(Exception)
				{
					myConnection.Close();
				}
				DataBind();

			}
		}

		/// <summary>
		/// Refetching SchDt before binding keeps its row order in line with the grid rows that
		/// ItemDataBound indexes into.
		/// </summary>
		private void DataBind()
		{
			SchDt=GetSchedule();
			ScheduleGrid.DataSource=SchDt;
			ScheduleGrid.DataBind();
		}
	}
}
