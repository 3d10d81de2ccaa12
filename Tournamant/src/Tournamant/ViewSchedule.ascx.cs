/*
 * Lists the tournament schedule in ScheduleGrid alongside any recorded team results. Page_Load
 * reads the "Tourny" connection string on every request but binds only on the first visit, leaving
 * postbacks to the grid's view state. GetSchedule copies the query result into a DataTable,
 * HTML-encoding each cell and marking the winning team in green bold.
 */
namespace Tournamant{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Data.SqlClient;

	/// <summary>
	///		Summary description for ViewSchedule.
	/// </summary>
	public class ViewSchedule : System.Web.UI.UserControl
	{
		private string ConnectionString="";
		protected System.Web.UI.WebControls.DataGrid ScheduleGrid;
		protected System.Web.UI.WebControls.Button update;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			ConnectionString=System.Configuration.ConfigurationSettings.AppSettings.Get("Tourny");
			if(!IsPostBack)
			{
				ScheduleGrid.DataSource=GetSchedule();
				ScheduleGrid.DataBind();
			
				
			}
		}
		private DataTable GetSchedule()
		{
			SqlConnection con=new SqlConnection();
			SqlCommand cmd=new SqlCommand();
			DataTable dt=new DataTable();
			
			try
			{
				con.ConnectionString=ConnectionString;
				cmd.CommandType=System.Data.CommandType.Text;
				con.Open();
				cmd.Connection=con;
				cmd.CommandType=System.Data.CommandType.Text;
				// The left join keeps matches that have no results row; isnull replaces their
				// missing values. In this select list Winner is column 8, the index compared
				// against below.
				string str="select a.MatchID,Match,DateTime,Vennue,isnull(a.TeamOne,'') as TeamOne,isnull(a.TeamTwo,'') as TeamTwo,isnull(PointsTeamA,'') as PointsTeamA ,isnull(PointsTeamB,'') as PointsTeamB ,isnull(Winner,'') as Winner from tournyschedule a ";
				str+=" left join tournyteamstats b on a.matchid=b.matchid ";
				cmd.CommandText=str;
				SqlDataReader dr=cmd.ExecuteReader();
				// SrNo is table column 0, so reader column j lands at j+1, and k numbers the rows
				// from 1.
				DataColumn col1=new DataColumn();
				col1.ColumnName="SrNo";
				dt.Columns.Add(col1);
				for (int i=0;i<dr.FieldCount ;i++)
				{
					col1=new DataColumn();
					col1.ColumnName=dr.GetName(i);
					dt.Columns.Add(col1);
				}
				int k=1;
				while (dr.Read())
				{
					DataRow dtrow=dt.NewRow();
					dtrow[0]=k.ToString();
					for(int j=0;j<dr.FieldCount;j++)
					{
						// A team cell whose text equals the Winner text, e.g. TeamOne "Lions" with
						// Winner "Lions", is encoded and wrapped in green bold markup; other cells
						// go through EncodeCell.
						if(((dr.GetName(j)=="TeamOne")&&dr.GetValue(8).ToString()==dr.GetValue(j).ToString())||((dr.GetName(j)=="TeamTwo")&&(dr.GetValue(8).ToString()==dr.GetValue(j).ToString())))
						dtrow[j+1]="<font color='green'><b>"+HttpUtility.HtmlEncode(dr.GetValue(j).ToString())+"</b></font>";
						else
						dtrow[j+1]=EncodeCell(dr.GetValue(j));
					}
					k++;
					dt.Rows.Add(dtrow);
				}
			}
			catch(Exception){}
			finally
			{
				// The catch discards any exception, so a failed query returns whatever columns and
				// rows were built before it.
				con.Close();
			}
			return dt;
		}
		/// <summary>
		/// DBNull or null is returned unchanged; any other value becomes its HTML-encoded text.
		/// </summary>
		private static object EncodeCell(object value)
		{
			if(Convert.IsDBNull(value) || value==null)
				return value;
			return HttpUtility.HtmlEncode(value.ToString());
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
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
	}
}
