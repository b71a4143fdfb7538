/*
 * Writes application messages to the Windows event log through one shared EventLog. Open must run
 * first: it registers the source under the Application log if needed and creates Log. Until then,
 * every Error, Info and Warning overload does nothing, since all of them end in the five-argument
 * Write. Exception overloads send the exception message as text and the stack trace, converted
 * with ToByteArray, as the entry's raw data.
 */
using System;
using System.Diagnostics;
using SYTAREX.Extensions;

namespace SYTAREX.Services
{
	public static class AppLog
	{

		private static EventLog Log { get; set; }

		public static void Close()
		{
			if (Log != null)
			{
				Log.Close();
			}
		}

		/// <summary>
		/// The Error, Info and Warning overloads differ only in entry type and in which of entry ID
		/// and category they fill; any left out is 0.
		/// </summary>
		public static void Error(string msg)
		{
			Write(msg, EventLogEntryType.Error, 0, 0, null);
		}

		public static void Error(Exception ex)
		{
			Write(ex.Message, EventLogEntryType.Error, 0, 0, ex.StackTrace.ToByteArray());
		}

		public static void Error(string msg, short category)
		{
			Write(msg, EventLogEntryType.Error, 0, category);
		}

		public static void Error(int entryID, string msg)
		{
			Write(msg, EventLogEntryType.Error, entryID, 0, null);
		}

		public static void Error(Exception ex, int entryID)
		{
			Write(ex.Message, EventLogEntryType.Error, entryID, 0, ex.StackTrace.ToByteArray());
		}

		public static void Error(Exception ex, short category)
		{
			Write(ex.Message, EventLogEntryType.Error, 0, category, ex.StackTrace.ToByteArray());
		}

		public static void Error(string msg, Exception ex)
		{
			Write(msg, ex, 0, 0);
		}

		public static void Error(string msg, int entryID, short category)
		{
			Write(msg, EventLogEntryType.Error, entryID, category);
		}

		public static void Error(Exception ex, int entryID, short category)
		{
			Write(ex.Message, EventLogEntryType.Error, entryID, category, ex.StackTrace.ToByteArray());
		}

		public static void Error(string msg, Exception ex, int entryID)
		{
			Write(msg, ex, entryID, 0);
		}

		public static void Error(string msg, Exception ex, short category)
		{
			Write(msg, ex, 0, category);
		}

		public static void Error(string msg, Exception ex, int entryID, short category)
		{
			Write(msg, ex, entryID, category);
		}

		public static void Info(string msg)
		{
			Write(msg, EventLogEntryType.Information, 0, 0, null);
		}

		public static void Info(string msg, int entryID)
		{
			Write(msg, EventLogEntryType.Information, entryID, 0, null);
		}

		public static void Info(string msg, short category)
		{
			Write(msg, EventLogEntryType.Information, 0, category, null);
		}

		public static void Info(string msg, int entryID, short category)
		{
			Write(msg, EventLogEntryType.Information, entryID, category, null);
		}

		public static void Open(string appName)
		{
			// A later Open keeps the first source, and its appName is ignored.
			if (Log == null)
			{
				// Creating a source needs administrative rights, so the first run on a machine may
				// throw here.
				// New sources are registered in the "Application" log.
				if (!EventLog.SourceExists(appName))
					EventLog.CreateEventSource(appName, "Application");
				Log = new EventLog { Source = appName };
			}
		}

		public static void Warning(string msg)
		{
			Write(msg, EventLogEntryType.Warning, 0, 0, null);
		}

		public static void Warning(string msg, int entryID)
		{
			Write(msg, EventLogEntryType.Warning, entryID, 0, null);
		}

		public static void Warning(string msg, short category)
		{
			Write(msg, EventLogEntryType.Warning, 0, category, null);
		}

		public static void Warning(string msg, int entryID, short category)
		{
			Write(msg, EventLogEntryType.Warning, entryID, category, null);
		}

		/// <summary>
		/// Builds the text as msg, a blank line, the exception message and a blank line, so "Save
		/// failed" with "Disk full" gives "Save failed\r\n\r\nDisk full\r\n\r\n"; an empty msg
		/// leaves just "Disk full\r\n\r\n".
		/// </summary>
		public static void Write(string msg, Exception ex, int entryID, short category)
		{
			if (Log != null)
			{
				msg = msg + (string.IsNullOrEmpty(msg) ? string.Empty : "\r\n\r\n") + ex.Message + "\r\n\r\n";
				Write(msg, EventLogEntryType.Error, entryID, category, ex.StackTrace.ToByteArray());
			}
		}

		/// <summary>
		/// Only this method touches Log; when Open has not set it, the entry is dropped without
		/// error.
		/// </summary>
		public static void Write(string msg, EventLogEntryType entryType, int entryID, short category, byte[] rawData = null)
		{
			if (Log != null)
			{
				Log.WriteEntry(msg, entryType, entryID, category, rawData);
			}
		}

		public static bool IsOpen { get { return Log != null; } }
	}
}
