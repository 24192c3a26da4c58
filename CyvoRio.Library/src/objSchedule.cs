using System;

namespace CyvoRio.Library {
	/// <summary>
	/// One schedule: when to send which message of which type to which mobile.
	/// </summary>
	public class objSchedule {
		public string _id = "";
		public DateTime _date;
		public string _mobile = "";
		public string _message = "";
		public string _recurr = "";
		public string _noticetype = "";

		public objSchedule() {
		}

		public objSchedule(string id, DateTime date, string mobile, string message, string recurr, string noticetype) {
			_id = id;
			_date = date;
			_mobile = mobile;
			_message = message;
			_recurr = recurr;
			_noticetype = noticetype;
		}
	}
}
