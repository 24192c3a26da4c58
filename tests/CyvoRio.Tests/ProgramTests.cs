/*
 * Drives the main form as a user would through the Screen helpers and checks the outcome in three
 * places: the cyvorio.xml file, the DataView bound to the grid, and the device log lines. Each
 * form test starts from Open, which rewrites the file with the given schedules. A Next or Answer
 * call must come before the Click that opens a dialog or message box, because its timer is what
 * acts on that dialog while the click waits. The console is run in-process through reflection.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CyvoRio.Library;
using Xunit;
using static CyvoRio.Tests.Screen;

namespace CyvoRio.Tests {
	/// <summary>
	/// The C# program's jobs, done on its windows as a user would, and the console's.
	/// </summary>
	public class ProgramTests {
		/// <summary>
		/// Two schedules two months apart, with First the earlier, so tests can pass them in either
		/// order and still know the sorted order.
		/// </summary>
		static readonly string[] First = {"1", "2027-01-01T10:00:00", "5551", "first"};
		static readonly string[] Second = {"2", "2027-03-01T10:00:00", "5552", "second"};
		static readonly string Console = "\\Program Files\\CyvoRio\\CyvoRio.Console.exe";

		static string Xml() {
			return File.ReadAllText(Path.Combine(Folder, "cyvorio.xml"));
		}

		static DataView Grid(frmCyvoRio form) {
			return (DataView)Field<DataGrid>(form, "dgSchedule").DataSource;
		}

		static void RunConsole(params string[] args) {
			// Main is non-public, so it is found by reflection; args is wrapped in an object array
			// so it reaches Main as its single string[] parameter instead of being spread.
			Assembly.Load("CyvoRio.Console").GetType("CyvoRio.Console.clsMain")
				.GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] {args});
		}

		[Fact]
		public void StartListsSchedulesInDateOrder() {
			// The file lists Second before First, so the grid's order can only come from sorting
			// on DATE.
			frmCyvoRio form = Open(Second, First);
			Assert.Equal(new[] {"first", "second"}, Grid(form).Cast<DataRowView>().Select(r => (string)r["MESSAGE"]));
			GridColumnStylesCollection columns = Field<DataGrid>(form, "dgSchedule").TableStyles["SCHEDULE"].GridColumnStyles;
			Assert.Equal(new[] {"ID", "Mobile", "Message"}, columns.Cast<DataGridColumnStyle>().Select(c => c.HeaderText));
			Assert.Equal(0, columns["ID"].Width);
		}

		[Fact]
		public void AddScheduleStoresAFilledForm() {
			frmCyvoRio form = Open(First);
			string id = null, date = null, type = null;
			DialogResult afterEmpty = DialogResult.Abort, afterBadDate = DialogResult.Abort;
			Exception badDate = null;
			Next(input => {
				id = Field<TextBox>(input, "txts_id").Text;
				date = Field<TextBox>(input, "txts_date").Text;
				type = Field<ComboBox>(input, "cmbs_noticetype").Text;
				Click(input, "menu_insert");
				afterEmpty = input.DialogResult;
				Field<TextBox>(input, "txts_mobile").Text = "5553";
				Field<TextBox>(input, "txts_message").Text = "added";
				Field<TextBox>(input, "txts_date").Text = "tomorrow";
				// A date that does not parse must neither throw out of the click nor close the
				// dialog.
				badDate = Record.Exception(() => Click(input, "menu_insert"));
				afterBadDate = input.DialogResult;
				Field<TextBox>(input, "txts_date").Text = date;
				Click(input, "menu_insert");
			});
			Click(form, "menu_addschedule");
			// The default id begins with today's date as yyyyMMdd, and the default date lies 9 to
			// 10 minutes ahead.
			Assert.Equal(DateTime.Now.ToString("yyyyMMdd"), id.Substring(0, 8));
			Assert.InRange(DateTime.Parse(date), DateTime.Now.AddMinutes(9), DateTime.Now.AddMinutes(10));
			Assert.Equal("SMS", type);
			Assert.Equal(DialogResult.None, afterEmpty);
			Assert.Null(badDate);
			Assert.Equal(DialogResult.None, afterBadDate);
			Assert.Contains("<MESSAGE>added</MESSAGE>", Xml());
			Assert.Equal(2, Grid(form).Count);
		}

		[Fact]
		public void TapShowsTheSchedule() {
			frmCyvoRio form = Open(First, Second);
			Tap(form, 1);
			Assert.Equal("Message: second              \nMobile#: 5552                \nDate: 2027-03-01 10:00:00",
				Field<Label>(form, "lbl_scheduleinfo").Text);
			Assert.Equal(form.ClientSize.Height, Field<Label>(form, "lbl_scheduleinfo").Bottom);
		}

		[Fact]
		public void EditReplacesAndDeleteRemoves() {
			frmCyvoRio form = Open(First, Second);
			Tap(form, 0);
			string label = null, mobile = null;
			Next(input => {
				label = Field<MenuItem>(input, "menu_insert").Text;
				mobile = Field<TextBox>(input, "txts_mobile").Text;
				Field<TextBox>(input, "txts_message").Text = "changed";
				Click(input, "menu_insert");
			});
			Click(form, "menu_editschedule");
			// Editing opens the same dialog with its insert item relabelled Update and filled from
			// the tapped row.
			Assert.Equal(new[] {"Update", "5551"}, new[] {label, mobile});
			// The old message is gone while ID 1 remains, so the edit replaced the row under its
			// own id.
			Assert.DoesNotContain("first", Xml());
			Assert.Contains("<ID>1</ID>", Xml());

			Tap(form, 1);
			Answer(DialogResult.OK);
			Click(form, "menu_deleteschedule");
			Assert.StartsWith("Message: second", Shown.Last());
			Assert.DoesNotContain("second", Xml());
			Assert.Equal(1, Grid(form).Count);
		}

		[Fact]
		public void ConfirmHasThePhoneRunTheConsole() {
			frmCyvoRio form = Open(First, Second);
			Tap(form, 1);
			Answer(DialogResult.OK);
			Click(form, "menu_addnotification");
			// Each field is quoted and joined by spaces: 5552, SMS and second become "5552" "SMS"
			// "second".
			Assert.Equal("RUN\t2027-03-01 10:00:00\t" + Console + "\t\"5552\" \"SMS\" \"second\"", LogLines().Last());
		}

		[Fact]
		public void SmsLinkWritesOneShortcutPerMobile() {
			Directory.CreateDirectory("/Windows/Start Menu/Programs");
			string link = "/Windows/Start Menu/Programs/_RS_5554.lnk";
			frmCyvoRio form = Open();
			foreach (string message in new[] {"first \"link\"", "second"}) {
				Next(dialog => {
					Field<TextBox>(dialog, "txts_mobile").Text = "5554";
					Field<TextBox>(dialog, "txts_message").Text = message;
					Click(dialog, "menu_insert");
				});
				Click(form, "menu_smslink");
			}
			// Both messages go to 5554, so the second run overwrites the one shortcut named after
			// that mobile.
			Assert.Equal("34#\"" + Console + "\" \"5554\" \"SMS\" \"second\"", File.ReadAllText(link));

			File.Delete(link);
			// Cancel after an insert with no message typed must write no shortcut.
			Next(dialog => {
				Field<TextBox>(dialog, "txts_mobile").Text = "5554";
				Click(dialog, "menu_insert");
				Click(dialog, "menu_cancel");
			});
			Click(form, "menu_smslink");
			Assert.False(File.Exists(link));
		}

		[Fact]
		public void MessageAuthorReachesTheAuthor() {
			frmCyvoRio form = Open();
			Next(dialog => {
				Field<TextBox>(dialog, "txts_message").Text = "hello \"you\"";
				Click(dialog, "menu_send");
			});
			Click(form, "menu_messageauthor");
			string[] run = LogLines().Last().Split('\t');
			// The author message goes to the #DefaultSender# placeholder with a [0.4a] prefix, its
			// double quotes turned into single quotes, and runs 8 to 10 seconds after the click.
			Assert.Equal(new[] {"RUN", Console, "\"#DefaultSender#\" \"SMS\" \"[0.4a] hello 'you'\""}, new[] {run[0], run[2], run[3]});
			Assert.InRange(DateTime.Parse(run[1]), DateTime.Now.AddSeconds(8), DateTime.Now.AddSeconds(10));

			RunConsole("#DefaultSender#", "SMS", "[0.4a] hello 'you'");
			Assert.Equal("SMS\t55501234\t[0.4a] hello 'you'", LogLines().Last());
		}

		[Fact]
		public void AboutAndQuit() {
			frmCyvoRio form = Open();
			Answer(DialogResult.OK);
			Click(form, "menu_about");
			Assert.StartsWith("CyvoRio II 0.5 alpha", Shown.Last());
			Click(form, "menu_quit");
			Assert.True(form.IsDisposed);
		}

		[Fact]
		public void MissingDataDoesNothingAndBrokenDataTellsWhy() {
			// Without the file, a tap and the edit, delete and notification menus must all do
			// nothing and leave the grid unbound.
			File.Delete(Path.Combine(Folder, "cyvorio.xml"));
			frmCyvoRio form = new frmCyvoRio();
			form.Show();
			Tap(form, 20, 20);
			foreach (string menu in new[] {"menu_editschedule", "menu_deleteschedule", "menu_addnotification"})
				Click(form, menu);
			Assert.Null(Grid(form));

			File.WriteAllText(Path.Combine(Folder, "cyvorio.xml"), "<SCHEDULES><SCHEDULE>");
			int shown = Shown.Count;
			// The broken file makes the constructor itself show a message box, so the answer is
			// queued before new frmCyvoRio().
			Answer(DialogResult.OK);
			new frmCyvoRio().Dispose();
			Assert.Equal(shown + 1, Shown.Count);
			Assert.NotEqual("", Shown.Last());
		}

		[Fact]
		public void ConsoleSendsAlertsAndIgnoresTooFewArguments() {
			RunConsole("5551234", "SMS", "hello");
			Assert.Equal("SMS\t5551234\thello", LogLines().Last());
			RunConsole("x", "ALERT", "wake");
			string[] dialog = LogLines().Last().Split('\t');
			// An ALERT becomes a dialog titled CyvoRio whose text is mobile @ message; field 1 is
			// not compared.
			Assert.Equal(new[] {"DIALOG", "CyvoRio", "x @ wake"}, new[] {dialog[0], dialog[2], dialog[3]});
			int lines = LogLines().Length;
			RunConsole("x", "SMS");
			Assert.Equal(lines, LogLines().Length);
		}

		[Fact]
		public void ReadOfAMissingIdGivesTheScheduleBack() {
			Open(First).Dispose();
			clsSchedule schedules = new clsSchedule(Path.Combine(Folder, "cyvorio.xsd"), Path.Combine(Folder, "cyvorio.xml"));
			objSchedule missing = new objSchedule();
			missing._id = "9";
			// An id with no row gives back the very same object, not a copy.
			Assert.Same(missing, schedules.Read(missing));
			missing._id = "1";
			Assert.Equal("first", schedules.Read(missing)._message);
		}
	}
}
