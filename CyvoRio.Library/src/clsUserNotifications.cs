/*
 * Hands the phone's timed actions to CeSetUserNotificationEx, so the phone acts at the given time
 * after this code has returned. RunApplication fills only a trigger that names a program and its
 * command line. NotifyDialog adds a user notification that carries the dialog text. Both turn the
 * DateTime into a SYSTEMTIME used as both start and end.
 */
using System;
using System.Runtime.InteropServices;

namespace CyvoRio.Library {
	/// <summary>
	/// Timed actions of the phone, set through its user notifications (coredll.dll).
	/// </summary>
	public class clsUserNotifications {
		private const int CNT_TIME = 2;
		private const int CNT_PERIOD = 3;
		private const int PUN_DIALOG = 4;

		/// <summary>
		/// Sequential layout keeps the eight shorts in Win32 SYSTEMTIME order, which the native
		/// side reads by position.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		private struct SYSTEMTIME {
			public short wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;

			public SYSTEMTIME(DateTime time) {
				// DayOfWeek casts to 0 for Sunday through 6 for Saturday, the numbering SYSTEMTIME
				// uses.
				wYear = (short)time.Year; wMonth = (short)time.Month; wDayOfWeek = (short)time.DayOfWeek; wDay = (short)time.Day;
				wHour = (short)time.Hour; wMinute = (short)time.Minute; wSecond = (short)time.Second; wMilliseconds = (short)time.Millisecond;
			}
		}

		[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
		private class CE_NOTIFICATION_TRIGGER {
			/// <summary>
			/// Set from the marshalled size of this class itself, which is why the trigger is a
			/// class passed to the native call by reference.
			/// </summary>
			public int dwSize = Marshal.SizeOf(typeof(CE_NOTIFICATION_TRIGGER));
			public int dwType;
			public int dwEvent;
			/// <summary>
			/// CharSet.Unicode marshals these strings as wide-character pointers.
			/// </summary>
			public string lpszApplication;
			public string lpszArguments;
			public SYSTEMTIME stStartTime;
			public SYSTEMTIME stEndTime;
		}

		[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
		private class CE_USER_NOTIFICATION {
			public int ActionFlags;
			public string pwszDialogTitle;
			public string pwszDialogText;
			public string pwszSound;
			public int nMaxSound;
			public int dwReserved;
		}

		[DllImport("coredll.dll")]
		private static extern IntPtr CeSetUserNotificationEx(IntPtr hNotification, CE_NOTIFICATION_TRIGGER pcnt, CE_USER_NOTIFICATION pceun);

		/// <summary>
		/// Has the phone start the application with the arguments at the time.
		/// </summary>
		public static void RunApplication(string application, string arguments, DateTime time) {
			CE_NOTIFICATION_TRIGGER trigger = new CE_NOTIFICATION_TRIGGER();
			trigger.dwType = CNT_TIME;
			trigger.lpszApplication = application;
			trigger.lpszArguments = arguments;
			trigger.stStartTime = trigger.stEndTime = new SYSTEMTIME(time);
			// With no handle a new notification is set; the null user notification leaves only the
			// trigger's program launch.
			CeSetUserNotificationEx(IntPtr.Zero, trigger, null);
		}

		/// <summary>
		/// Has the phone show a dialog with the title and text at the time.
		/// </summary>
		public static void NotifyDialog(string title, string text, DateTime time) {
			CE_NOTIFICATION_TRIGGER trigger = new CE_NOTIFICATION_TRIGGER();
			trigger.dwType = CNT_PERIOD;
			trigger.stStartTime = trigger.stEndTime = new SYSTEMTIME(time);
			CE_USER_NOTIFICATION notification = new CE_USER_NOTIFICATION();
			notification.ActionFlags = PUN_DIALOG;
			notification.pwszDialogTitle = title;
			notification.pwszDialogText = text;
			CeSetUserNotificationEx(IntPtr.Zero, trigger, notification);
		}
	}
}
