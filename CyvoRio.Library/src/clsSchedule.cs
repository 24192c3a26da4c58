using System;
using System.Data;

namespace CyvoRio.Library {
	/// <summary>
	/// The schedules kept in an XML file laid out by its XSD (table SCHEDULE); every change is
	/// written back to the file at once.
	/// </summary>
	public class clsSchedule {
		private DataSet dsSchedule = new DataSet();
		private string xmlpath;

		public clsSchedule(string xsdpath, string xmlpath) {
			this.xmlpath = xmlpath;
			dsSchedule.ReadXmlSchema(xsdpath);
			dsSchedule.ReadXml(xmlpath);
		}

		private DataTable Table {
			get { return dsSchedule.Tables["SCHEDULE"]; }
		}

		/// <summary>
		/// The schedules in date order.
		/// </summary>
		public DataView Sort() {
			return new DataView(Table, "", "DATE", DataViewRowState.CurrentRows);
		}

		/// <summary>
		/// The stored schedule with the given one's id; the given one when none has it.
		/// </summary>
		public objSchedule Read(objSchedule schd) {
			foreach (DataRow row in Table.Rows) {
				if ((string)row["ID"] == schd._id) {
					return new objSchedule((string)row["ID"], (DateTime)row["DATE"], (string)row["MOBILE"],
						(string)row["MESSAGE"], (string)row["RECURR"], (string)row["NOTICETYPE"]);
				}
			}
			return schd;
		}

		public void Add(objSchedule schd) {
			Table.Rows.Add(new object[] {schd._id, schd._date, schd._mobile, schd._message, schd._recurr, schd._noticetype});
			Save();
		}

		public void Delete(objSchedule schd) {
			foreach (DataRow row in Table.Select()) {
				if ((string)row["ID"] == schd._id) {
					row.Delete();
				}
			}
			Save();
		}

		/// <summary>
		/// Has the phone start the console at the schedule's date with "mobile" "type" "message".
		/// </summary>
		public void InsertNotification(objSchedule schd) {
			string arguments = "\"" + schd._mobile.Replace("\"","'") + "\" \"" + schd._noticetype.Replace("\"","'") + "\" \"" + schd._message.Replace("\"","'") + "\"";
			clsUserNotifications.RunApplication(@"\Program Files\CyvoRio\CyvoRio.Console.exe", arguments, schd._date);
		}

		private void Save() {
			dsSchedule.AcceptChanges();
			dsSchedule.WriteXml(xmlpath);
		}
	}
}
