/*
 * Lets the user create or edit one schedule. The parameterless constructor seeds a time-based id
 * and defaults, while the other copies an existing schedule's fields into the controls; either way
 * oSchd holds the object the caller later reads through _oSchd. The confirm handler checks the
 * text fields and replaces oSchd with a schedule built from them before closing with OK, while
 * Cancel closes without touching oSchd.
 */
namespace CyvoRio
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Entry form for one schedule; a caller reads _oSchd after ShowDialog returns OK.
	/// </summary>
	public class frmInput : System.Windows.Forms.Form
	{
		/// <summary>
		/// Returns whichever object oSchd holds when read, so after Cancel it is the constructor's
		/// object, not one built from the controls.
		/// </summary>
		public CyvoRio.Library.objSchedule _oSchd{get{return oSchd;} set{oSchd=value;}}

		#region Var
		private System.Windows.Forms.Label lbls_recurr;
		private System.Windows.Forms.TextBox txts_date;
		private System.Windows.Forms.Label lbls_date;
		private System.Windows.Forms.TextBox txts_id;
		private System.Windows.Forms.Label lbls_id;
		private System.Windows.Forms.TextBox txts_message;
		private System.Windows.Forms.TextBox txts_mobile;
		private System.Windows.Forms.Label lbls_message;
		private System.Windows.Forms.Label lbls_mobile;
		private System.Windows.Forms.Label lbls_noticetype;
		private System.Windows.Forms.MainMenu menu_main;
		private System.Windows.Forms.MenuItem menu_insert;
		private System.Windows.Forms.MenuItem menu_cancel;
		private CyvoRio.Library.objSchedule oSchd=null;
		private System.Windows.Forms.ComboBox cmbs_noticetype;
		private System.Windows.Forms.ComboBox cmbs_recurr;
		#endregion

		public frmInput()
		{
			InitializeComponent();
			oSchd=new CyvoRio.Library.objSchedule();
			// The new schedule's id is the current time to the second, so two forms opened within
			// one second share an id.
			txts_id.Text=DateTime.Now.ToString("yyyyMMddHHmmss");
			// Default send time is ten minutes from now, in the same format the edit constructor
			// writes.
			txts_date.Text=DateTime.Now.AddMinutes(10).ToString("yyyy-MM-dd HH:mm:ss");
			// The recurrence combo is disabled, so new schedules keep N unless this default
			// changes.
			cmbs_recurr.Text="N";
			cmbs_noticetype.Text="SMS";
		}

		public frmInput(CyvoRio.Library.objSchedule oSchd)
		{
			InitializeComponent();
			// Kept only for Cancel; a confirmed edit swaps in a new object rather than changing
			// this one.
			this.oSchd=oSchd;
			txts_id.Text=this.oSchd._id;
			txts_date.Text=this.oSchd._date.ToString("yyyy-MM-dd HH:mm:ss");
			txts_mobile.Text=this.oSchd._mobile;
			txts_message.Text=this.oSchd._message;
			cmbs_recurr.Text=this.oSchd._recurr;
			cmbs_noticetype.Text=this.oSchd._noticetype;

			// Editing relabels the confirm item; the handler is the same and rebuilds the schedule
			// under the existing id.
			menu_insert.Text="Update";
		}

		~frmInput()
		{
		}

		protected override void Dispose (bool Disposing){base.Dispose(Disposing);}

		private void InitializeComponent()
		{
			this.lbls_recurr = new System.Windows.Forms.Label();
			this.txts_date = new System.Windows.Forms.TextBox();
			this.lbls_date = new System.Windows.Forms.Label();
			this.txts_id = new System.Windows.Forms.TextBox();
			this.lbls_id = new System.Windows.Forms.Label();
			this.txts_message = new System.Windows.Forms.TextBox();
			this.txts_mobile = new System.Windows.Forms.TextBox();
			this.lbls_message = new System.Windows.Forms.Label();
			this.lbls_mobile = new System.Windows.Forms.Label();
			this.menu_main = new System.Windows.Forms.MainMenu();
			this.menu_insert = new System.Windows.Forms.MenuItem();
			this.menu_cancel = new System.Windows.Forms.MenuItem();
			this.lbls_noticetype = new System.Windows.Forms.Label();
			this.cmbs_noticetype = new System.Windows.Forms.ComboBox();
			this.cmbs_recurr = new System.Windows.Forms.ComboBox();
			// 
			// lbls_recurr
			// 
			this.lbls_recurr.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
				this.lbls_recurr.Location = new System.Drawing.Point(16, 120);
			this.lbls_recurr.Size = new System.Drawing.Size(72, 20);
			this.lbls_recurr.Text = "Recurring";
			// 
			// txts_date
			// 
			this.txts_date.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
				this.txts_date.Location = new System.Drawing.Point(96, 32);
			this.txts_date.Size = new System.Drawing.Size(128, 20);
			this.txts_date.Text = "";
			// 
			// lbls_date
			// 
			this.lbls_date.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
				this.lbls_date.Location = new System.Drawing.Point(16, 32);
			this.lbls_date.Size = new System.Drawing.Size(72, 20);
			this.lbls_date.Text = "Send Date";
			// 
			// txts_id
			// 
			this.txts_id.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
				this.txts_id.Location = new System.Drawing.Point(96, 8);
			this.txts_id.Size = new System.Drawing.Size(128, 20);
			this.txts_id.Text = "";
			this.txts_id.Visible = false;
			// 
			// lbls_id
			// 
			this.lbls_id.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
				this.lbls_id.Location = new System.Drawing.Point(16, 8);
			this.lbls_id.Size = new System.Drawing.Size(72, 20);
			this.lbls_id.Text = "ID";
			this.lbls_id.Visible = false;
			// 
			// txts_message
			// 
			this.txts_message.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
				this.txts_message.Location = new System.Drawing.Point(96, 80);
			this.txts_message.MaxLength = 160;
			this.txts_message.Multiline = true;
			this.txts_message.Size = new System.Drawing.Size(128, 36);
			this.txts_message.Text = "";
			// 
			// txts_mobile
			// 
			this.txts_mobile.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
				this.txts_mobile.Location = new System.Drawing.Point(96, 56);
			this.txts_mobile.Size = new System.Drawing.Size(128, 20);
			this.txts_mobile.Text = "";
			// 
			// lbls_message
			// 
			this.lbls_message.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
				this.lbls_message.Location = new System.Drawing.Point(16, 80);
			this.lbls_message.Size = new System.Drawing.Size(72, 20);
			this.lbls_message.Text = "Message";
			// 
			// lbls_mobile
			// 
			this.lbls_mobile.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
				this.lbls_mobile.Location = new System.Drawing.Point(16, 56);
			this.lbls_mobile.Size = new System.Drawing.Size(72, 20);
			this.lbls_mobile.Text = "Mobile #";
			// 
			// menu_main
			// 
			this.menu_main.MenuItems.Add(this.menu_insert);
			this.menu_main.MenuItems.Add(this.menu_cancel);
			// 
			// menu_insert
			// 
			this.menu_insert.Text = "Insert";
			this.menu_insert.Click += new System.EventHandler(this.menu_insert_Click);
			// 
			// menu_cancel
			// 
			this.menu_cancel.Text = "Cancel";
			this.menu_cancel.Click += new System.EventHandler(this.menu_cancel_Click);
			// 
			// lbls_noticetype
			// 
			this.lbls_noticetype.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
				this.lbls_noticetype.Location = new System.Drawing.Point(16, 144);
			this.lbls_noticetype.Size = new System.Drawing.Size(72, 20);
			this.lbls_noticetype.Text = "Type";
			// 
			// cmbs_noticetype
			// 
			this.cmbs_noticetype.Items.Add("SMS");
			this.cmbs_noticetype.Items.Add("ALERT");
			this.cmbs_noticetype.Location = new System.Drawing.Point(96, 144);
			this.cmbs_noticetype.Size = new System.Drawing.Size(128, 22);
			// 
			// cmbs_recurr
			// 
			this.cmbs_recurr.Enabled = false;
			this.cmbs_recurr.Items.Add("N");
			this.cmbs_recurr.Items.Add("H");
			this.cmbs_recurr.Items.Add("D");
			this.cmbs_recurr.Items.Add("M");
			this.cmbs_recurr.Items.Add("Y");
			this.cmbs_recurr.Location = new System.Drawing.Point(96, 120);
			this.cmbs_recurr.Size = new System.Drawing.Size(128, 22);
			// 
			// frmInput
			// 
			this.Controls.Add(this.cmbs_recurr);
			this.Controls.Add(this.cmbs_noticetype);
			this.Controls.Add(this.lbls_noticetype);
			this.Controls.Add(this.lbls_recurr);
			this.Controls.Add(this.txts_date);
			this.Controls.Add(this.lbls_date);
			this.Controls.Add(this.txts_id);
			this.Controls.Add(this.lbls_id);
			this.Controls.Add(this.txts_message);
			this.Controls.Add(this.txts_mobile);
			this.Controls.Add(this.lbls_message);
			this.Controls.Add(this.lbls_mobile);
			this.Menu = this.menu_main;
			this.Text = "CyvoRio";
		}

		#region Event handling
		private void menu_insert_Click (object sender, System.EventArgs e)
		{
			// Without a date that parses, a mobile and a message nothing happens and the form
			// stays open.
			DateTime date;
			// The empty checks come before TryParse, and TryParse reads the text with the current
			// culture's formats.
			if(txts_date.Text.Length!=0 && DateTime.TryParse(txts_date.Text, out date) && txts_mobile.Text.Length!=0 && txts_message.Text.Length!=0)
			{
				oSchd=new CyvoRio.Library.objSchedule(txts_id.Text,
					date,
					txts_mobile.Text,
					txts_message.Text,
					cmbs_recurr.Text,
					cmbs_noticetype.Text);
				// Setting DialogResult closes the modal form.
				this.DialogResult=DialogResult.OK;
			}
		}

		private void menu_cancel_Click (object sender, System.EventArgs e)
		{
			// Leaves oSchd as the constructor set it.
			this.DialogResult=DialogResult.Cancel;
		}
		#endregion
	}
}
