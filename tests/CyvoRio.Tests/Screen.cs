using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace CyvoRio.Tests {
	/// <summary>
	/// Drives the C# program's forms as a user would: menus, taps on the grid and the dialogs they
	/// open, with the schedules and the device log in files of their own.
	/// </summary>
	public static class Screen {
		public static readonly string Folder = AppDomain.CurrentDomain.BaseDirectory;
		public static readonly string DeviceLog = Path.Combine(Folder, "device.log");
		public static readonly List<string> Shown = new List<string>();

		static Screen() {
			Environment.SetEnvironmentVariable("DEVICE_LOG", DeviceLog);
		}

		/// <summary>
		/// The main window over these schedules, each a (id, date, mobile, message).
		/// </summary>
		public static frmCyvoRio Open(params string[][] schedules) {
			File.WriteAllText(Path.Combine(Folder, "cyvorio.xml"), "<SCHEDULES>" + string.Concat(schedules.Select(s =>
				"<SCHEDULE><ID>" + s[0] + "</ID><DATE>" + s[1] + "</DATE><MOBILE>" + s[2] + "</MOBILE><MESSAGE>" + s[3]
				+ "</MESSAGE><RECURR>N</RECURR><NOTICETYPE>SMS</NOTICETYPE></SCHEDULE>")) + "</SCHEDULES>");
			frmCyvoRio form = new frmCyvoRio();
			form.Show();
			return form;
		}

		public static T Field<T>(object form, string name) {
			return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
		}

		public static void Click(object form, string menu) {
			Field<MenuItem>(form, menu).PerformClick();
		}

		/// <summary>
		/// The next modal dialog that opens is handed to the action; a message box is answered
		/// with the result and its text kept in Shown.
		/// </summary>
		public static void Next(Action<Form> action, DialogResult result = DialogResult.OK) {
			Timer timer = new Timer();
			timer.Interval = 100;
			timer.Tick += delegate {
				Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal);
				if (dialog == null) return;
				timer.Dispose();
				FieldInfo text = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
				if (text != null) {
					Shown.Add((string)text.GetValue(dialog));
					dialog.DialogResult = result;
				} else {
					action(dialog);
				}
			};
			timer.Start();
		}

		public static void Answer(DialogResult result) {
			Next(null, result);
		}

		/// <summary>
		/// A tap on the grid's row, or at a point of the grid, as the mouse gives it.
		/// </summary>
		public static void Tap(frmCyvoRio form, int row) {
			System.Drawing.Rectangle cell = Field<DataGrid>(form, "dgSchedule").GetCellBounds(row, 2);
			Tap(form, cell.X + 2, cell.Y + 2);
		}

		public static void Tap(frmCyvoRio form, int x, int y) {
			DataGrid grid = Field<DataGrid>(form, "dgSchedule");
			MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, x, y, 0);
			foreach (string name in new[] {"OnMouseDown", "OnMouseUp"})
				typeof(Control).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grid, new object[] {e});
		}

		public static string[] LogLines() {
			return File.Exists(DeviceLog) ? File.ReadAllLines(DeviceLog) : new string[0];
		}
	}
}
