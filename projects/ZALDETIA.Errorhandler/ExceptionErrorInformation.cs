/*
 * Copies the type, source, message and stack trace of one exception at construction, and serves
 * them as three small one-row tables: level, type and source; the message; and the stack trace.
 */
using System;
using System.Data;

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// One exception of an error's InnerException chain; Level 1 is the outermost.
	/// </summary>
	internal class ExceptionErrorInformation
	{
		/// <summary>
		/// Error is dereferenced at once, so it must not be null.
		/// </summary>
		public ExceptionErrorInformation(Exception Error, int Level)
		{
			this.Level = Level;
			// The full type name with its namespace, such as "System.IO.IOException".
			Type = Error.GetType().ToString();
			Source = Error.Source;
			Message = Error.Message;
			StackTrace = Error.StackTrace;
		}

		public int Level { get; }
		public string Type { get; }
		public string Source { get; }
		public string Message { get; }
		public string StackTrace { get; }

		public DataView GetDataViewBasic()
		{
			DataTable dt = new DataTable("ExceptionBasic");
			dt.Columns.Add(new DataColumn("Level", typeof(int)));
			dt.Columns.Add(new DataColumn("Type", typeof(string)));
			dt.Columns.Add(new DataColumn("Source", typeof(string)));
			// Level is stored as an int column, so it sorts numerically wherever the view is used.
			dt.Rows.Add(new object[] { Level, Type, Source });
			return dt.DefaultView;
		}

		public DataView GetDataViewMessage()
		{
			DataTable dt = new DataTable("ExceptionMessage");
			dt.Columns.Add(new DataColumn("Message", typeof(string)));
			dt.Rows.Add(new object[] { Message });
			return dt.DefaultView;
		}

		public DataView GetDataViewStackTrace()
		{
			DataTable dt = new DataTable("ExceptionStackTrace");
			dt.Columns.Add(new DataColumn("StackTrace", typeof(string)));
			dt.Rows.Add(new object[] { StackTrace });
			return dt.DefaultView;
		}
	}
}
