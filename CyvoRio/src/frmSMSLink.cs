/*
 * Collects a mobile number, a notice type and a message. On Create, it writes them as quoted
 * arguments after a fixed command prefix into a .lnk file in the Start Menu Programs folder,
 * replacing any earlier file for the same number. Cancel closes the dialog without writing
 * anything.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data.SqlClient;
using Microsoft.Win32;

namespace CyvoRio {
	/// <summary>
	/// Dialog that writes a Start-menu shortcut which runs the console sender with a fixed mobile
	/// number, type and message.
	/// </summary>
	public class frmSMSLink : Form {

		private TextBox txts_message;
		private TextBox txts_mobile;
		private Label lbls_message;
		private Label lbls_mobile;
		private Label lbls_noticetype;
		private ComboBox cmbs_noticetype;
   	 	private MainMenu menu_main;
   	 	private MenuItem menu_insert;
   	 	private MenuItem menu_cancel;
		
		public frmSMSLink() {
			InitializeComponent();
			// Preselects SMS as the type argument handed to CreateShortcut.
			cmbs_noticetype.Text="SMS";
		}
		
		~frmSMSLink() {
		}
		
		protected override void Dispose(bool disposing) {
			base.Dispose(disposing);
		}
		
		private void InitializeComponent() {
			this.txts_message = new TextBox();
			this.txts_mobile = new TextBox();
			this.lbls_message = new Label();
			this.lbls_mobile = new Label();
   			this.menu_main = new MainMenu();
   			this.menu_insert = new MenuItem();
   			this.menu_cancel = new MenuItem();				
			this.lbls_noticetype = new Label();
			this.cmbs_noticetype = new ComboBox();
   			// 
   			// txts_message
   			// 
   			this.txts_message.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular);
			this.txts_message.Location = new Point(96, 32);
			this.txts_message.MaxLength = 160;
			this.txts_message.Multiline = true;
			this.txts_message.Size = new Size(128, 36);
			this.txts_message.Text = "";
   			// 
   			// txts_mobile
   			// 
   			this.txts_mobile.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular);
			this.txts_mobile.Location = new Point(96, 8);
			this.txts_mobile.Size = new Size(128, 20);
			this.txts_mobile.Text = "";
   			// 
   			// lbls_message
   			// 
   			this.lbls_message.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular);
   			this.lbls_message.Location = new Point(16, 32);
			this.lbls_message.Size = new Size(72, 20);
			this.lbls_message.Text = "Message";
   			// 
   			// lbls_mobile
   			// 
   			this.lbls_mobile.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular);
   			this.lbls_mobile.Location = new Point(16, 8);
			this.lbls_mobile.Size = new Size(72, 20);
			this.lbls_mobile.Text = "Mobile #";
   			// 
   			// menu_main
   			// 
   			this.menu_main.MenuItems.Add(this.menu_insert);
   			this.menu_main.MenuItems.Add(this.menu_cancel);
   			// 
   			// menu_insert
   			//
   			this.menu_insert.Text="Create";
   			this.menu_insert.Click+=new EventHandler(this.menu_create_Click);
   			// 
   			// menu_cancel
   			// 
   			this.menu_cancel.Text="Cancel";
   			this.menu_cancel.Click+=new EventHandler(this.menu_cancel_Click);
   			// 
   			// lbls_noticetype
   			// 
   			this.lbls_noticetype.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular);
			this.lbls_noticetype.Location = new Point(16, 72);
			this.lbls_noticetype.Size = new Size(72, 20);
			this.lbls_noticetype.Text = "Type";
   			// 
   			// cmbs_noticetype
			// 
			this.cmbs_noticetype.Items.Add("SMS");
			this.cmbs_noticetype.Items.Add("ALERT");
			this.cmbs_noticetype.Location = new Point(96, 72);
			this.cmbs_noticetype.Size = new Size(128, 22);
			// 
			// frmSMSLink
			// 
			this.Controls.Add(this.cmbs_noticetype);
			this.Controls.Add(this.lbls_noticetype);
			this.Controls.Add(this.txts_message);
			this.Controls.Add(this.txts_mobile);
			this.Controls.Add(this.lbls_message);
			this.Controls.Add(this.lbls_mobile);
   			this.Menu=menu_main;
   			this.Text = "CyvoRio";
		}

		private void menu_create_Click(object sender, EventArgs e) {
			// Both mobile and message must be non-empty, or the click does nothing and the dialog
			// stays open. The type is not checked.
			if (this.txts_mobile.Text.Length>0
				&& this.txts_message.Text.Length>0) {
 				CreateShortcut(this.txts_mobile.Text, this.cmbs_noticetype.Text, this.txts_message.Text);
				// Cancel is returned even after a shortcut is created, so callers cannot tell
				// creation from cancellation by the result.
				DialogResult = DialogResult.Cancel;
			}
		}
		
		private void menu_cancel_Click(object sender, EventArgs e) {
			DialogResult = DialogResult.Cancel;
		}
		
		private void CreateShortcut(string mobilenum, string messagetype, string message) {
			// The arguments follow this prefix and the quoted executable path in the order mobile,
			// type, message.
			string shortcutcmd = "34#\"\\Program Files\\CyvoRio\\CyvoRio.Console.exe\"";
			// Double quotes inside each argument become single quotes so they cannot end the
			// quoted argument early.
			shortcutcmd += " \"" + mobilenum.Replace("\"","'") + "\" \"" + messagetype.Replace("\"","'") + "\" \"" + message.Replace("\"","'") + "\"";
			
			// Characters invalid in file names become "_" in the shortcut's name only.
			foreach (char c in System.IO.Path.GetInvalidFileNameChars()) mobilenum = mobilenum.Replace(c, '_');
			// One shortcut per mobile number: an existing file for the same number is deleted and
			// replaced.
			if (System.IO.File.Exists(@"\Windows\Start Menu\Programs\_RS_" + mobilenum + ".lnk")) {
				System.IO.File.Delete(@"\Windows\Start Menu\Programs\_RS_" + mobilenum + ".lnk");
			}
			
			// The file name uses the sanitized number, so a number such as 555/1 gives
			// _RS_555_1.lnk.
			System.IO.StreamWriter sw = new System.IO.StreamWriter(@"\Windows\Start Menu\Programs\_RS_" + mobilenum + ".lnk");
			try {
				sw.Write(shortcutcmd);
			}
			finally {
				// Disposing flushes and closes the file even if Write throws.
				if (sw != null)
					sw.Dispose();
			}

		}
	}
}
