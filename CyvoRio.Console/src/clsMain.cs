/*
 * Takes a sender, a command and message text as arguments, then shows an alert dialog or sends an
 * SMS; other commands, or fewer than three arguments, do nothing.
 */
using System;
namespace CyvoRio.Console {
	class clsMain {
		static void Main(string[] args) {
			if (args.Length > 2) {
				string msgFrom = args[0];
				string cmd = args[1];
				string msgData = args[2];

				switch(msgFrom){
					// Only SMS swaps this placeholder sender for a fixed number; alerts display it
					// unchanged.
					case "#DefaultSender#":
						switch(cmd.ToUpper()){
							case "SMS":
								msgFrom = "55501234";
							break;
						}
					break;
				}

				switch(cmd.ToUpper()){
					case  "ALERT":
						CyvoRio.Library.clsUserNotifications.NotifyDialog("CyvoRio",msgFrom+" @ "+msgData,System.DateTime.Now);
					break;
					case  "SMS":
						CyvoRio.SMS.SendMessage(msgFrom,msgData);
					break;
				}
			}
		}
	}
}
