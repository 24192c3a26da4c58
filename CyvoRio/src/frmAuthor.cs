/*
 * Collects a short message from the user and, on Send, passes it with the "#DefaultSender#" and
 * "SMS" arguments to a console helper that clsUserNotifications.RunApplication schedules to start
 * shortly afterwards.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using CyvoRio.Library;

namespace CyvoRio
{
	public class frmAuthor : Form
	{
		private TextBox txts_message;
		private Label lbls_message;
		private MainMenu menu_main;
		private MenuItem menu_cancel;
		private MenuItem menu_send;
		
		public frmAuthor()
		{
			InitializeComponent();
		}

		~frmAuthor()
		{
		}

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		private void InitializeComponent() 
		{ 
			this.txts_message = new TextBox();
			this.lbls_message = new Label();
			this.menu_main = new MainMenu();
			this.menu_send = new MenuItem();
			this.menu_cancel = new MenuItem();

			this.txts_message.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular);
			this.txts_message.Location = new Point(16, 32);
			// The "[0.4a] " prefix that Send adds keeps the message within 160 characters.
			this.txts_message.MaxLength = 153;
			this.txts_message.Multiline = true;
			this.txts_message.Size = new Size(208, 224);
			this.txts_message.Text = "";
			this.lbls_message.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular);
			this.lbls_message.Location = new Point(16, 8);
			this.lbls_message.Size = new Size(72, 20);
			this.lbls_message.Text = "Message";
			this.menu_main.MenuItems.Add(this.menu_send);
			this.menu_main.MenuItems.Add(this.menu_cancel);
			this.menu_send.Text = "Send";
			this.menu_send.Click += new EventHandler(this.menu_send_Click);
			this.menu_cancel.Text = "Cancel";
			this.menu_cancel.Click += new EventHandler(this.menu_cancel_Click);
			this.Controls.Add(this.txts_message);
			this.Controls.Add(this.lbls_message);
			this.Menu = this.menu_main;
			this.Text = "CyvoRio";
		}

		private void menu_send_Click(Object sender, EventArgs e)
		{
			// An empty message sends nothing and leaves the screen open.
			if (this.txts_message.Text.Length > 0)
			{
				// The prefix is written back into the text box, so the command line below reads
				// the prefixed text.
				this.txts_message.Text = "[0.4a] " + this.txts_message.Text;
				// Double quotes become apostrophes so the message stays one quoted argument on the
				// command line.
				string l_parameters = "\"#DefaultSender#\" \"SMS\" \"" + this.txts_message.Text.Replace("\"", "'") + "\"";
				// The helper is scheduled to start ten seconds from now.
				clsUserNotifications.RunApplication(@"\Program Files\CyvoRio\CyvoRio.Console.exe", l_parameters, DateTime.Now.AddSeconds(10));
				// Sending and cancelling both return Cancel, so a caller cannot tell them apart
				// from the result.
				this.DialogResult = DialogResult.Cancel;
			}
		}

		private void menu_cancel_Click(Object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}
	}
}
