/*
 * Loads, inserts and updates one tournament coach record and that coach's player rows in SQL
 * Server from a single web form. On the first request, a CoachID in the query string makes
 * PopulateCoachInfo fill the text boxes and PopulatePlayer bind the Players grid. On postbacks,
 * Page_Load restores CoachID from the query string or, failing that, from view state.
 * Button2_Click branches on the button's own caption. "Save" inserts the coach, finds its new
 * CoachID and inserts one player row per grid item, then changes the caption to "Update". "Update"
 * rewrites the coach row and each player row, keyed by that row's hidden ID box.
 */
namespace Tournamant
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Configuration;
	using System.Data.SqlClient;
	
	/// <summary>
	/// The controls below are bound by name to the markup. The validators run before Button2_Click
	/// sees the values, and CompareValidator1 checks Password against ConfirmPassword.
	/// </summary>
	public class EditCoach : System.Web.UI.Page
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
		protected System.Web.UI.WebControls.DataGrid Players;
		protected System.Web.UI.WebControls.Button Button2;
		protected System.Web.UI.HtmlControls.HtmlTable CoachInfo;
		protected System.Web.UI.HtmlControls.HtmlTable GridTab;

		/// <summary>
		/// Filled from the "Tourny" app setting on every request, so it is empty only if that
		/// setting is missing.
		/// </summary>
		private string ConnectionString="";
		/// <summary>
		/// Holds the coach key for this request. It comes from the query string, or from view state
		/// after a Save on a page opened without one. The Update branch relies on it being set
		/// before the click handler runs.
		/// </summary>
		private string CoachID="";
		
		/// <summary>
		/// The two Populate calls run before CoachID is assigned below, but each of them reads the
		/// query string itself. On a first visit without a CoachID the grid is never bound, so
		/// Players.Items.Count is 0.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			ConnectionString=ConfigurationSettings.AppSettings.Get("Tourny");			
			if(! Page.IsPostBack)
			{
				PopulateCoachInfo();
				PopulatePlayer();
			}

			
			// The query string wins over view state. A page opened with ?CoachID=7 keeps updating
			// coach 7, even after a Save has stored another id in view state.
			if(Request.QueryString["CoachID"]!=null)
				CoachID=Request.QueryString["CoachID"].ToString();
			else if(ViewState["CoachID"]!=null)
				CoachID=ViewState["CoachID"].ToString();
		
			
		}

		/// <summary>
		/// The caption acts as the page's mode flag. PopulateCoachInfo sets it to "Update" when an
		/// existing coach is loaded, and a successful Save sets it to "Update" so the next click
		/// updates instead of inserting again.
		/// </summary>
		private void Button2_Click(object sender, System.EventArgs e)
		{
			if(Button2.Text=="Save")
			{
				SqlConnection conn= new SqlConnection();
				SqlCommand comm = new SqlCommand();
				SqlParameter [] sqlParam;
				// One parameter is needed for each named placeholder in the insert statement. The
				// fifteenth value in that statement is the literal '' and needs no parameter.
				sqlParam=new SqlParameter[14];
				string stSql;
				try
				{
					conn.ConnectionString=ConnectionString;
			
					sqlParam[0]=new SqlParameter();
					sqlParam[0].ParameterName="@SchoolName";
					sqlParam[0].Value=SchoolName.Text;
					comm.Parameters.Add(sqlParam[0]);
			
					sqlParam[1]=new SqlParameter();
					sqlParam[1].ParameterName="@Coach";
					sqlParam[1].Value=Coach.Text;
					comm.Parameters.Add(sqlParam[1]);
			
					sqlParam[2]=new SqlParameter();
					sqlParam[2].ParameterName="@Grade";
					sqlParam[2].Value=Grade.Text;
					comm.Parameters.Add(sqlParam[2]);
			
					sqlParam[3]=new SqlParameter();
					sqlParam[3].ParameterName="@AB";
					sqlParam[3].Value=AB.Text;
					comm.Parameters.Add(sqlParam[3]);
			
					sqlParam[4]=new SqlParameter();
					sqlParam[4].ParameterName="@Address";
					sqlParam[4].Value=Address.Text;
					comm.Parameters.Add(sqlParam[4]);
			
					sqlParam[5]=new SqlParameter();
					sqlParam[5].ParameterName="@City";
					sqlParam[5].Value=City.Text;
					comm.Parameters.Add(sqlParam[5]);
			
					sqlParam[6]=new SqlParameter();
					sqlParam[6].ParameterName="@Zip";
					sqlParam[6].Value=Zip.Text;
					comm.Parameters.Add(sqlParam[6]);

					sqlParam[7]=new SqlParameter();
					sqlParam[7].ParameterName="@EMail";
					sqlParam[7].Value=Email.Text;
					comm.Parameters.Add(sqlParam[7]);
			
					sqlParam[8]=new SqlParameter();
					sqlParam[8].ParameterName="@Password";
					sqlParam[8].Value=Password.Text;
					comm.Parameters.Add(sqlParam[8]);
			

					sqlParam[9]=new SqlParameter();
					sqlParam[9].ParameterName="@HomePhone";
					sqlParam[9].Value=HomePhone.Text;
					comm.Parameters.Add(sqlParam[9]);

					sqlParam[10]=new SqlParameter();
					sqlParam[10].ParameterName="@CellPhone";
					sqlParam[10].Value=CellPhone.Text;
					comm.Parameters.Add(sqlParam[10]);

					sqlParam[11]=new SqlParameter();
					sqlParam[11].ParameterName="@CreatedDate";
					sqlParam[11].Value=DateTime.Now;
					comm.Parameters.Add(sqlParam[11]);

					sqlParam[12]=new SqlParameter();
					sqlParam[12].ParameterName="@ModificationDate";
					sqlParam[12].Value=DateTime.Now;
					comm.Parameters.Add(sqlParam[12]);

					sqlParam[13]=new SqlParameter();
					sqlParam[13].ParameterName="@Signature";
					sqlParam[13].Value=Signature.Text;
					comm.Parameters.Add(sqlParam[13]);

					// The insert lists no columns, so the values must match the table's column
					// order exactly. Adding or reordering a column in TournyCoaches breaks this
					// statement.
					stSql="insert into TournyCoaches values(@SchoolName,@Coach,@Grade,@AB,@Address,@City,@Zip,@EMail,@Password,@HomePhone,@CellPhone,@CreatedDate,@ModificationDate,@Signature,'')";
					comm.CommandText=stSql;
					comm.CommandType=CommandType.Text;
			
					conn.Open();
					comm.Connection=conn;
					comm.ExecuteNonQuery();
					// The new coach's key is read back by matching email and coach name on the
					// same open connection. If several rows match, ExecuteScalar returns the first
					// column of the first row it gets.
					SqlCommand comn = new SqlCommand();
					comn.CommandText = "select CoachID from tournyCoaches where EMail=@EMail and Coach=@Coach"; 
					comn.Parameters.Add(new SqlParameter("@EMail", Email.Text));
					comn.Parameters.Add(new SqlParameter("@Coach", Coach.Text));
					comn.CommandType=CommandType.Text;
					comn.Connection = conn;
					// ExecuteScalar returns null when no row matches, and Convert.ToInt32(null)
					// yields 0. The id > 0 test then skips both the player inserts and the view
					// state write.
					int id = Convert.ToInt32(comn.ExecuteScalar());
					if (id > 0) 
					{
						// Storing the id lets Page_Load recover CoachID on the next postback when
						// the URL has none, so the following "Update" click targets this row.
						ViewState["CoachID"]=id.ToString();
						// One TournyPlayers row is inserted per grid item, reading the PName, PID
						// and Comments text boxes from the item's second cell. With an empty grid,
						// no players are inserted.
						for(int j=0;j<Players.Items.Count;j++)
						{
							sqlParam=new SqlParameter[4];
							SqlCommand comd = new SqlCommand();
							sqlParam[0]=new SqlParameter();
							sqlParam[0].ParameterName="@CoachID";
							sqlParam[0].Value=id;
							comd.Parameters.Add(sqlParam[0]);
			
							sqlParam[1]=new SqlParameter();
							sqlParam[1].ParameterName="@PlayerName";
							sqlParam[1].Value=((TextBox)Players.Items[j].Cells[1].FindControl("PName")).Text;
							comd.Parameters.Add(sqlParam[1]);
			
							sqlParam[2]=new SqlParameter();
							sqlParam[2].ParameterName="@PlayerID";
							sqlParam[2].Value=((TextBox)Players.Items[j].Cells[1].FindControl("PID")).Text;
							comd.Parameters.Add(sqlParam[2]);

							sqlParam[3]=new SqlParameter();
							sqlParam[3].ParameterName="@Comments";
							sqlParam[3].Value=((TextBox)Players.Items[j].Cells[1].FindControl("Comments")).Text;
							comd.Parameters.Add(sqlParam[3]);
							// The insert again relies on TournyPlayers column order: coach key,
							// name, player id, comments.
							stSql="insert into TournyPlayers values(@CoachID,@PlayerName,@PlayerID,@Comments)";
							comd.Connection = conn;
							comd.CommandType = CommandType.Text;
							comd.CommandText = stSql;
							comd.ExecuteNonQuery();
						}
					}
					// Confirmation text and the caption change happen only when every statement
					// above succeeded. On an exception the caption stays "Save". A coach row that
					// was already inserted remains, so clicking again inserts another one.
					conn.Close();
					Confirmation.Text="Record Saved";
					Button2.Text="Update";
				}
				catch(Exception err)
				{
					// The full exception text is written into the response, and the connection is
					// closed so that a failed save does not leave it open.
					Response.Write(err.ToString());
					conn.Close();
				}
			}
			else if(Button2.Text=="Update")
			{
				SqlConnection conn= new SqlConnection();
				SqlCommand comm = new SqlCommand();
				SqlParameter [] sqlParam;
				sqlParam=new SqlParameter[14];
				string stSql;
				try
				{
					conn.ConnectionString=ConnectionString;
			
					sqlParam[0]=new SqlParameter();
					sqlParam[0].ParameterName="@SchoolName";
					sqlParam[0].Value=SchoolName.Text;
					comm.Parameters.Add(sqlParam[0]);
			
					sqlParam[1]=new SqlParameter();
					sqlParam[1].ParameterName="@Coach";
					sqlParam[1].Value=Coach.Text;
					comm.Parameters.Add(sqlParam[1]);
			
					sqlParam[2]=new SqlParameter();
					sqlParam[2].ParameterName="@Grade";
					sqlParam[2].Value=Grade.Text;
					comm.Parameters.Add(sqlParam[2]);
			
					sqlParam[3]=new SqlParameter();
					sqlParam[3].ParameterName="@AB";
					sqlParam[3].Value=AB.Text;
					comm.Parameters.Add(sqlParam[3]);
			
					sqlParam[4]=new SqlParameter();
					sqlParam[4].ParameterName="@Address";
					sqlParam[4].Value=Address.Text;
					comm.Parameters.Add(sqlParam[4]);
			
					sqlParam[5]=new SqlParameter();
					sqlParam[5].ParameterName="@City";
					sqlParam[5].Value=City.Text;
					comm.Parameters.Add(sqlParam[5]);
			
					sqlParam[6]=new SqlParameter();
					sqlParam[6].ParameterName="@Zip";
					sqlParam[6].Value=Zip.Text;
					comm.Parameters.Add(sqlParam[6]);

					sqlParam[7]=new SqlParameter();
					sqlParam[7].ParameterName="@EMail";
					sqlParam[7].Value=Email.Text;
					comm.Parameters.Add(sqlParam[7]);
			
					sqlParam[8]=new SqlParameter();
					sqlParam[8].ParameterName="@Password";
					sqlParam[8].Value=Password.Text;
					comm.Parameters.Add(sqlParam[8]);
			

					sqlParam[9]=new SqlParameter();
					sqlParam[9].ParameterName="@HomePhone";
					sqlParam[9].Value=HomePhone.Text;
					comm.Parameters.Add(sqlParam[9]);

					sqlParam[10]=new SqlParameter();
					sqlParam[10].ParameterName="@CellPhone";
					sqlParam[10].Value=CellPhone.Text;
					comm.Parameters.Add(sqlParam[10]);

					sqlParam[11]=new SqlParameter();
					sqlParam[11].ParameterName="@CreatedDate";
					sqlParam[11].Value=DateTime.Now;
					comm.Parameters.Add(sqlParam[11]);

					sqlParam[12]=new SqlParameter();
					sqlParam[12].ParameterName="@ModificationDate";
					sqlParam[12].Value=DateTime.Now;
					comm.Parameters.Add(sqlParam[12]);

					sqlParam[13]=new SqlParameter();
					sqlParam[13].ParameterName="@Signature";
					sqlParam[13].Value=Signature.Text;
					comm.Parameters.Add(sqlParam[13]);

					// CoachID is sent as a string. If it is empty, for example on a page opened
					// without a query string before any Save, no coach row matches and nothing is
					// updated.
					SqlParameter cid = new SqlParameter();
					cid.Value = CoachID;
					cid.ParameterName = "@CoachID";
					comm.Parameters.Add(cid);

					// Only the coach row whose key equals CoachID is changed. CreatedDate is not
					// in the SET list, so the original creation time is kept.
					stSql="update TournyCoaches set SchoolName=@SchoolName,Coach=@Coach,Grade=@Grade,AB=@AB,Address=@Address,email=@EMail,City=@City,Zip=@Zip,Password=@Password,HomePhone=@HomePhone,CellPhone=@CellPhone,ModificationDate=@ModificationDate,Signature=@Signature where CoachID=@CoachID";
					comm.CommandText=stSql;
					comm.CommandType=CommandType.Text;
			
					conn.Open();
					comm.Connection=conn;
					comm.ExecuteNonQuery();
					SqlCommand comn = new SqlCommand();
					comn.CommandText = "select CoachID from tournyCoaches where EMail=@EMail and Coach=@Coach"; 
					comn.Parameters.Add(new SqlParameter("@EMail", Email.Text));
					comn.Parameters.Add(new SqlParameter("@Coach", Coach.Text));
					comn.CommandType=CommandType.Text;
					comn.Connection = conn;
					// Only existing player rows are updated, each one matched by the value
					// PopulatePlayer put in the hidden "ID" box. Grid rows are only rebuilt from
					// the database, so players are never added or removed here.
					for(int j=0;j<Players.Items.Count;j++)
					{
						sqlParam=new SqlParameter[5];
						SqlCommand comd = new SqlCommand();
						sqlParam[0]=new SqlParameter();
						sqlParam[0].ParameterName="@CoachID";
						sqlParam[0].Value=CoachID;
						comd.Parameters.Add(sqlParam[0]);
			
						sqlParam[1]=new SqlParameter();
						sqlParam[1].ParameterName="@PlayerName";
						sqlParam[1].Value=((TextBox)Players.Items[j].Cells[1].FindControl("PName")).Text;
						comd.Parameters.Add(sqlParam[1]);
			
						sqlParam[2]=new SqlParameter();
						sqlParam[2].ParameterName="@PlayerID";
						sqlParam[2].Value=((TextBox)Players.Items[j].Cells[1].FindControl("PID")).Text;
						comd.Parameters.Add(sqlParam[2]);

						sqlParam[3]=new SqlParameter();
						sqlParam[3].ParameterName="@Comments";
						sqlParam[3].Value=((TextBox)Players.Items[j].Cells[1].FindControl("Comments")).Text;
						comd.Parameters.Add(sqlParam[3]);

						sqlParam[4]=new SqlParameter();
						sqlParam[4].ParameterName="@ID";
						sqlParam[4].Value=((TextBox)Players.Items[j].Cells[1].FindControl("ID")).Text;
						comd.Parameters.Add(sqlParam[4]);

						// PID is the player row's own key. Example: a grid row bound with id "42"
						// updates only TournyPlayers row 42, whatever its CoachID.
						stSql="update TournyPlayers set PlayerName=@PlayerName,PlayerID=@PlayerID,Comments=@Comments where PID=@ID";
						comd.Connection = conn;
						comd.CommandType = CommandType.Text;
						comd.CommandText = stSql;
						comd.ExecuteNonQuery();
					}
					conn.Close();
					Confirmation.Text="Updated";
					Button2.Text="Update";
				}
				catch(Exception err)
				{
					Response.Write(err.ToString());
					conn.Close();
				}
			}
		}

		/// <summary>
		/// It does nothing without a CoachID in the query string. When no row matches, the boxes
		/// stay empty and the caption keeps its markup value.
		/// </summary>
		private void PopulateCoachInfo()
		{
			if(Request.QueryString["CoachID"]!=null)
			{
				CoachID=Convert.ToString(Request.QueryString["CoachID"]);

				SqlConnection conn= new SqlConnection(ConnectionString);
				try
				{
					SqlCommand comm = new SqlCommand();
					conn.Open();
					comm.CommandType=CommandType.Text;
					comm.Connection=conn;
					comm.CommandText="select * from TournyCoaches where coachid=@CoachID";
					comm.Parameters.Add(new SqlParameter("@CoachID", CoachID));
					SqlDataReader dr = comm.ExecuteReader();
					if(dr.HasRows)
					{
						dr.Read();
						SchoolName.Text=dr["SchoolName"].ToString();
						Coach.Text=dr["Coach"].ToString();
						Grade.Text=dr["Grade"].ToString();
						AB.Text=dr["AB"].ToString();
						Address.Text=dr["Address"].ToString();
						City.Text=dr["City"].ToString();
						Zip.Text=dr["Zip"].ToString();
						Email.Text=dr["Email"].ToString();
						Password.Text=dr["Password"].ToString();
						// ConfirmPassword gets the stored password too, so CompareValidator1
						// passes when a loaded coach is saved unchanged.
						ConfirmPassword.Text=dr["Password"].ToString();
						HomePhone.Text=dr["HomePhone"].ToString();
						CellPhone.Text=dr["CellPhone"].ToString();
						Signature.Text=dr["Signature"].ToString();
						Button2.Text="Update";
					}
					conn.Close();
				}
				catch(Exception)
				{
					conn.Close();
				}
			}
			
		}

		/// <summary>
		/// It builds an in-memory table shaped for the grid's templates and binds it. The PName,
		/// Pid, Comments and id columns feed the text boxes that Button2_Click reads back by
		/// control name.
		/// </summary>
		private void PopulatePlayer()
		{
			if(Request.QueryString["CoachID"]!=null)
			{
				CoachID=Convert.ToString(Request.QueryString["CoachID"]);
				SqlConnection conn= new SqlConnection(ConnectionString);
				try
				{
					SqlCommand comm = new SqlCommand();
					conn.Open();
					comm.CommandType=CommandType.Text;
					comm.Connection=conn;
					comm.CommandText="select * from Tournyplayers where coachid=@CoachID";
					comm.Parameters.Add(new SqlParameter("@CoachID", CoachID));
					SqlDataReader dr = comm.ExecuteReader();
					DataTable dt=new DataTable();
					DataColumn dc =new DataColumn();
					dc.ColumnName="SrNo";
					dt.Columns.Add(dc);
				
					dc =new DataColumn();
					dc.ColumnName="PName";
					dt.Columns.Add(dc);

					dc =new DataColumn();
					dc.ColumnName="Pid";
					dt.Columns.Add(dc);

					dc =new DataColumn();
					dc.ColumnName="Comments";
					dt.Columns.Add(dc);

					dc =new DataColumn();
					// This column holds the TournyPlayers PID key. Its value later becomes @ID in
					// the per-row update.
					dc.ColumnName="id";
					dt.Columns.Add(dc);
					
					// SrNo is a running display number, not a key. Three player rows get SrNo 1, 2
					// and 3, in whatever order the reader returns them.
					int i=1;
					while(dr.Read())
					{
						DataRow dro;
						dro=dt.NewRow();
						dro[0]=i.ToString();
						dro[1]=dr["PlayerName"].ToString();
						dro[2]=dr["PlayerID"].ToString();
						dro[3]=dr["Comments"].ToString();
						dro[4]=dr["PID"].ToString();
						dt.Rows.Add(dro);
						i++;
					}
					// Binding replaces any earlier grid contents with exactly the rows read. A
					// coach with no players gets an empty grid.
					Players.DataSource=dt ;
					Players.DataBind();
					conn.Close();
				}
				catch(Exception err)
				{
					Response.Write(err.ToString());
					conn.Close();
				}						
			}
		}

		#region Web Form Designer generated code
		/// <summary>
		/// InitializeComponent wires the Load and Click handlers before base.OnInit runs, so both
		/// handlers are in place for the rest of the page lifecycle.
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
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Button2.Click += new System.EventHandler(this.Button2_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
	}
}
