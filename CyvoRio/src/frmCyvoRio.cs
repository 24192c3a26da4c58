/*
 * Shows stored SMS schedules in a grid and lets the user list, add, edit, delete and confirm them
 * through the Start menu. Each action first checks that the schema and data files exist, then
 * builds a new clsSchedule over them. When an action succeeds it reloads the grid from the file.
 * Actions on one schedule take its key from the hidden first column of the current row, and they
 * run only when that row is selected. A grid click selects the row and fills the label below the
 * grid with that schedule's details.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using Microsoft.Win32;
using System.IO;
using System.Reflection;
using CyvoRio.Library;

namespace CyvoRio {

	public class frmCyvoRio : Form {
   		private DataGrid dgSchedule;
   		private Label lbl_scheduleinfo;
   		private MenuItem menu_start;
   	 	private MenuItem menu_seperator;
   	 	private MenuItem menu_quit;
   	 	private MenuItem menu_about;
   	 	private MenuItem menu_getschedules;
   	 	private MenuItem menu_seperator2;
   	 	private MenuItem menu_addschedule;
   	 	private MenuItem menu_editschedule;
   	 	private MenuItem menu_deleteschedule;
   	 	private MenuItem menu_seperator3;
   	 	private MenuItem menu_addnotification;
   	 	private MenuItem menu_seperator4;
   	 	private MenuItem menu_messageauthor;
   	 	private MenuItem menu_smslink;
   	 	private MainMenu menumain;
   	 	
   	 	/// <summary>
   	 	/// Both paths come from the assembly's file location, so the XSD and XML must sit next
   	 	/// to the executable.
   	 	/// </summary>
   	 	private		string	xmlschemapath=Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\cyvorio.xsd";
   	 	private		string	xmlpath=Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\cyvorio.xml";
   	 	
		/// <summary>
		/// The controls must exist before they are styled and filled, so InitializeComponent runs
		/// first and loading comes last.
		/// </summary>
		public frmCyvoRio(){
			InitializeComponent();
			
   	 		StyleDataGrid();
   	 		StyleLabel();
				
			GetSchedulesData();
		}
	 	
		~frmCyvoRio(){
 		}

  		protected override void Dispose(bool disposing) {
   			base.Dispose(disposing);
  		}
  
  		private void InitializeComponent() {
   			this.menumain = new MainMenu();
   			this.menu_start = new MenuItem();
   			this.menu_getschedules = new MenuItem();
   			this.menu_seperator = new MenuItem();
   			this.menu_addschedule = new MenuItem();
   			this.menu_editschedule = new MenuItem();
   			this.menu_deleteschedule = new MenuItem();
   			this.menu_seperator2 = new MenuItem();
   			this.menu_addnotification = new MenuItem();
   			this.menu_seperator3 = new MenuItem();
   			this.menu_messageauthor = new MenuItem();
   			this.menu_seperator4 = new MenuItem();
   			this.menu_quit = new MenuItem();
			this.menu_about = new MenuItem();
			this.dgSchedule = new DataGrid();
			this.lbl_scheduleinfo = new Label();
   			this.menu_smslink = new MenuItem();
   			// 
   			// menumain
   			// 
   			this.menumain.MenuItems.Add(this.menu_start);
			this.menumain.MenuItems.Add(this.menu_about);
   			// menu_start
   			// 
   			this.menu_start.MenuItems.Add(this.menu_getschedules);
   			this.menu_start.MenuItems.Add(this.menu_seperator);
			this.menu_start.MenuItems.Add(this.menu_addschedule);
			this.menu_start.MenuItems.Add(this.menu_editschedule);
   			this.menu_start.MenuItems.Add(this.menu_deleteschedule);
			this.menu_start.MenuItems.Add(this.menu_seperator2);
			this.menu_start.MenuItems.Add(this.menu_addnotification);
   			this.menu_start.MenuItems.Add(this.menu_seperator3);
   			this.menu_start.MenuItems.Add(this.menu_smslink);
   			this.menu_start.MenuItems.Add(this.menu_messageauthor);
   			this.menu_start.MenuItems.Add(this.menu_seperator4);
   			this.menu_start.MenuItems.Add(this.menu_quit);
   			this.menu_start.Text = "Start";
   			// 
   			// menu_getschedules
   			//
   			this.menu_getschedules.Enabled = false;
   			this.menu_getschedules.Text = "Get Schedules";
   			this.menu_getschedules.Click += new EventHandler(this.menu_getschedules_Click);
   			// 
   			// menu_seperator
   			// 
   			this.menu_seperator.Text = "-";
   			// 
   			// menu_addschedule
   			// 
   			this.menu_addschedule.Text = "Add Schedule";
   			this.menu_addschedule.Click += new EventHandler(this.menu_addschedule_Click);
   			// 
   			// menu_editschedule
   			// 
   			this.menu_editschedule.Text = "Edit Schedule";
   			this.menu_editschedule.Click += new EventHandler(this.menu_editschedule_Click);
   			// 
   			// menu_deleteschedule
   			// 
   			this.menu_deleteschedule.Text = "Delete Schedule";
   			this.menu_deleteschedule.Click += new EventHandler(this.menu_deleteschedule_Click);
   			// 
   			// menu_seperator2
   			// 
   			this.menu_seperator2.Text = "-";
   			// 
   			// menu_addnotification
   			// 
   			this.menu_addnotification.Text = "Confirm Schedule";
   			this.menu_addnotification.Click += new EventHandler(this.menu_addnotification_Click);
   			// 
   			// menu_seperator3
   			// 
   			this.menu_seperator3.Text = "-";
   			// 
   			// menu_messageauthor
   			// 
   			this.menu_messageauthor.Text = "Message Author";
   			this.menu_messageauthor.Click += new EventHandler(this.menu_messageauthor_Click);
   			// 
   			// menu_seperator4
   			// 
   			this.menu_seperator4.Text = "-";
   			// 
   			// menu_quit
   			// 
			this.menu_quit.Text = "Quit";
			this.menu_quit.Click += new EventHandler(this.menu_quit_Click);
   			// 
   			// menu_about
   			// 
			this.menu_about.Text = "About";
			this.menu_about.Click += new EventHandler(this.menu_about_Click);
   			// 
   			// dgSchedule
   			// 
			this.dgSchedule.Location = new Point(8, 8);
			this.dgSchedule.Size = new Size(224, 184);
			this.dgSchedule.Text = "dgSchedule";
   			this.dgSchedule.MouseUp += new MouseEventHandler(this.dgSchedule_MouseUp);
   			// 
   			// lbl_scheduleinfo
   			// 
   			this.lbl_scheduleinfo.Location = new Point(8, 208);
   			this.lbl_scheduleinfo.Size = new Size(224, 48);
   			// 
   			// menu_smslink
   			// 
   			this.menu_smslink.Text = "Create SMSLink";
   			this.menu_smslink.Click += new EventHandler(this.menu_smslink_Click);
			// 
			// frmCyvoRio
			// 
   			this.Controls.Add(this.lbl_scheduleinfo);
			this.Controls.Add(this.dgSchedule);
   			this.Menu = menumain;
   			this.MinimizeBox = false;
   			this.Text = "CyvoRio";
  		}
  		
   		/// <summary>
   		/// Sets the grid to the full form width and leaves 50 pixels below it for the label. The
   		/// table style takes effect only when the bound table is named SCHEDULE. The ID column has
   		/// width 0, so it is hidden but can still be read as column 0. On a 240-pixel grid, Mobile
   		/// gets 240/7 = 34 and Message gets 240 - (34 + 5) = 201.
   		/// </summary>
   		private void StyleDataGrid(){
			this.dgSchedule.Top=0;
			this.dgSchedule.Left=0;
			this.dgSchedule.Width=this.Width;
			this.dgSchedule.Height=this.ClientSize.Height - 50;
			this.dgSchedule.Font=new Font(FontFamily.GenericSerif,6,FontStyle.Regular);
			this.dgSchedule.RowHeadersVisible=false;
			
			DataGridTableStyle dgts=new DataGridTableStyle();
			dgts.MappingName="SCHEDULE";
			
			DataGridTextBoxColumn dgtbc = new DataGridTextBoxColumn();
			dgtbc.MappingName="ID";
			dgtbc.HeaderText="ID";
			dgtbc.Width=0;
			dgts.GridColumnStyles.Add(dgtbc);

			dgtbc = new DataGridTextBoxColumn();
			dgtbc.MappingName="MOBILE";
			dgtbc.HeaderText="Mobile";
			dgtbc.Width=this.dgSchedule.Width/7;
			dgts.GridColumnStyles.Add(dgtbc);
			
			dgtbc = new DataGridTextBoxColumn();
			dgtbc.MappingName="MESSAGE";
			dgtbc.HeaderText="Message";
			dgtbc.Width=this.dgSchedule.Width-(this.dgSchedule.Width/7+5);
			dgts.GridColumnStyles.Add(dgtbc);
			
			this.dgSchedule.TableStyles.Add(dgts);
 		}

   		/// <summary>
   		/// Sets the label's top edge to the grid's bottom edge, which StyleDataGrid places at
   		/// ClientSize.Height - 50.
   		/// </summary>
   		private void StyleLabel(){
			this.lbl_scheduleinfo.Top=this.ClientSize.Height - 50;
			this.lbl_scheduleinfo.Left=0;
			this.lbl_scheduleinfo.Width=this.Width;
			this.lbl_scheduleinfo.Height=50;
 		}

		private void menu_getschedules_Click(object sender, EventArgs e) {
			GetSchedulesData();
		}

		private void menu_addschedule_Click(object sender, EventArgs e) {
			AddSchedule();
		}
		
		private void menu_editschedule_Click(object sender, EventArgs e) {
			EditSchedule();
		}
		
		private void menu_deleteschedule_Click(object sender, EventArgs e) {
			DeleteSchedule();
		}

		private void menu_addnotification_Click(object sender, EventArgs e) {
			AddNotification();
		}

		private void menu_smslink_Click(object sender, EventArgs e) {
			frmSMSLink smslinkform = new frmSMSLink();
			smslinkform.ShowDialog();
		}
		
		private void menu_messageauthor_Click(object sender, EventArgs e) {
			frmAuthor authorform = new frmAuthor();
			authorform.ShowDialog();
		}
		
		private void menu_quit_Click(object sender, EventArgs e) {
			Dispose();
		}
  		
  		private void menu_about_Click(object sender, EventArgs e) {
			MessageBox.Show("CyvoRio II 0.5 alpha\n\rhttp://ralvavel.com\n\r(C)2006 RalvaVel","CyvoRio II");
   		}
  		
   		/// <summary>
   		/// Selection has to happen first, because DataGridSelected checks whether the current row
   		/// is selected. Clicks that miss a cell leave the label unchanged.
   		/// </summary>
   		private void dgSchedule_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e) {
   			SelectSchedule(this.dgSchedule.HitTest(e.X,e.Y));
			
			if(DataGridSelected()){
				if (File.Exists(xmlschemapath) && File.Exists(xmlpath)) {
					clsSchedule rahschedule = new clsSchedule(xmlschemapath,xmlpath);
					objSchedule schd= new objSchedule();
					schd._id = this.dgSchedule[this.dgSchedule.CurrentCell.RowNumber, 0].ToString();
					schd=rahschedule.Read(schd);
					// PadRight(20).Substring(0,20) always gives exactly 20 characters. A
					// 30-character message shows only its first 20, and "Hi" is padded with 18
					// spaces.
					lbl_scheduleinfo.Text="Message: " + schd._message.PadRight(20).Substring(0,20)
						+ "\nMobile#: " + schd._mobile.PadRight(20).Substring(0,20)
						+ "\nDate: " + schd._date.ToString("yyyy-MM-dd HH:mm:ss");
				}
			}
		}

		/// <summary>
		/// The grid is bound to whatever Sort returns. DataGridSelected later casts this source to
		/// DataView, so Sort must return one. The label is cleared because the old selection's
		/// details may no longer match any row.
		/// </summary>
		private void GetSchedulesData() {
			try{
				if (File.Exists(xmlschemapath) && File.Exists(xmlpath)) {
					clsSchedule rahschedule = new clsSchedule(xmlschemapath,xmlpath);
					dgSchedule.DataSource=rahschedule.Sort();
					lbl_scheduleinfo.Text="";
				}
			}
			catch(Exception ex){
    				MessageBox.Show(ex.Message);
			}
		}
		
		/// <summary>
		/// The new schedule is the object the input form builds. It is saved only when the dialog
		/// returns OK.
		/// </summary>
		private void AddSchedule() {
			try{
				if (File.Exists(xmlschemapath) && File.Exists(xmlpath)) {
					frmInput scheduleform = new frmInput();
					if (scheduleform.ShowDialog() == DialogResult.OK) {
						clsSchedule rahschedule = new clsSchedule(xmlschemapath,xmlpath);
						rahschedule.Add(scheduleform._oSchd);
						GetSchedulesData();
					}
				}
			}
			catch(Exception ex){
    			   			MessageBox.Show(ex.Message);
			}
		}
		
		private void EditSchedule() {
			try{
				if(DataGridSelected()) {
					EditSchedule(this.dgSchedule[this.dgSchedule.CurrentCell.RowNumber, 0].ToString());
				}
			}
			catch(Exception ex){
    			   			MessageBox.Show(ex.Message);
			}
		}

		/// <summary>
		/// An edit is a Delete of the old record followed by an Add of the form's object. The form
		/// is opened pre-filled with the record that Read returns for the ID.
		/// </summary>
		private void EditSchedule(string scheduleid) {
			try{
				if (scheduleid.Length>0  && File.Exists(xmlschemapath) && File.Exists(xmlpath)) {
					clsSchedule rahschedule = new clsSchedule(xmlschemapath,xmlpath);
					objSchedule oldschd = new objSchedule();
					oldschd._id = scheduleid;
					frmInput scheduleform = new frmInput(rahschedule.Read(oldschd));
					if (scheduleform.ShowDialog() == DialogResult.OK) {
						rahschedule.Delete(oldschd);
						rahschedule.Add(scheduleform._oSchd);
						GetSchedulesData();
					}
				}
			}
			catch(Exception ex){
    				MessageBox.Show(ex.Message);
			}
		}
		
		private void DeleteSchedule(){
			try{
				if(DataGridSelected()) {
					DeleteSchedule(this.dgSchedule[this.dgSchedule.CurrentCell.RowNumber, 0].ToString());
				}
			}
			catch(Exception ex){
    			   			MessageBox.Show(ex.Message);
			}
		}

		/// <summary>
		/// The record is read back first so the user confirms the delete against its message,
		/// mobile number and date. Cancel leaves the file untouched.
		/// </summary>
		private void DeleteSchedule(string scheduleid){
			try{
				if (scheduleid.Length>0  && File.Exists(xmlschemapath) && File.Exists(xmlpath)) {
					clsSchedule rahschedule = new clsSchedule(xmlschemapath,xmlpath);
					objSchedule schd = new objSchedule();
					schd._id = scheduleid;
					schd=rahschedule.Read(schd);
					DialogResult dlgresult;
					dlgresult=MessageBox.Show("Message: " + schd._message.PadRight(20).Substring(0,20)
						+ "\nMobile#: " + schd._mobile.PadRight(20).Substring(0,20)
						+ "\nDate: " + schd._date.ToString("yyyy-MM-dd HH:mm:ss")
						,"Delete Comfirmation",MessageBoxButtons.OKCancel,MessageBoxIcon.Question,MessageBoxDefaultButton.Button1);
					if(dlgresult == DialogResult.OK) {
						rahschedule.Delete(schd);
						GetSchedulesData();
					}
				}
			}
			catch(Exception ex){
    			   			MessageBox.Show(ex.Message);
			}
		}

		/// <summary>
		/// This is public, unlike the other actions, but like them it acts only on the selected
		/// row.
		/// </summary>
		public void AddNotification() {
			try{
				if(DataGridSelected()) {
					AddNotification(this.dgSchedule[this.dgSchedule.CurrentCell.RowNumber, 0].ToString());
				}
			}
			catch(Exception ex){
    			   			MessageBox.Show(ex.Message);
			}
		}
		
		/// <summary>
		/// Uses the same confirm pattern as deletion, but on OK it passes the record to
		/// InsertNotification and keeps it in the schedule file.
		/// </summary>
		public void AddNotification(string scheduleid) {
			try{
				if (scheduleid.Length>0  && File.Exists(xmlschemapath) && File.Exists(xmlpath)) {
					clsSchedule rahschedule = new clsSchedule(xmlschemapath,xmlpath);
					objSchedule schd = new objSchedule();
					schd._id = scheduleid;
					schd=rahschedule.Read(schd);
					DialogResult dlgresult;
					dlgresult=MessageBox.Show("Message: " + schd._message.PadRight(20).Substring(0,20)
						+ "\nMobile#: " + schd._mobile.PadRight(20).Substring(0,20)
						+ "\nDate: " + schd._date.ToString("yyyy-MM-dd HH:mm:ss")
						,"Schedule Confirmation",MessageBoxButtons.OKCancel,MessageBoxIcon.Question,MessageBoxDefaultButton.Button1);
					if(dlgresult == DialogResult.OK) {
						rahschedule.InsertNotification(schd);
						GetSchedulesData();
					}
				}
			}
			catch(Exception ex){
    			   			MessageBox.Show(ex.Message);
			}
		}

		/// <summary>
		/// Returns true only when a source is bound, its table has at least one row, and the
		/// current row is selected. Any exception is rethrown to the caller, whose catch shows it
		/// in a message box.
		/// </summary>
		private bool DataGridSelected() {
			try{
				// No row is selected while no data source is bound.
				if (dgSchedule.DataSource!=null && ((DataView)dgSchedule.DataSource).Table.Rows.Count>0) {
					if (this.dgSchedule.IsSelected(this.dgSchedule.CurrentCell.RowNumber)) {
						return true;
					}
				}
				return false;
			}
			catch{
    			   			throw;
			}
		}
		
		/// <summary>
		/// The row is selected only when the hit is on a cell. Header or empty-area hits are
		/// ignored, and nothing happens when either data file is missing.
		/// </summary>
		private void SelectSchedule(DataGrid.HitTestInfo hti) {
			try {
				if (File.Exists(xmlschemapath) && File.Exists(xmlpath)) {
					if (hti.Type == DataGrid.HitTestType.Cell){
						this.dgSchedule.Select(hti.Row);
					}
				}
			}
			catch(Exception ex){
    				MessageBox.Show(ex.Message);
			}
		}
	}
}
