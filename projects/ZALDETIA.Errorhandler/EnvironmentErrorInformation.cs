/*
 * Reads the user, machine, operating system, runtime version and environment variables once at
 * construction. The variables are sorted by name and kept for their own table, while GetDataView
 * returns a one-row table of the first four values.
 */
using System;
using System.Collections;
using System.Data;

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// The user, machine, system and environment variables the error happened in.
	/// </summary>
	internal class EnvironmentErrorInformation
	{
		public EnvironmentErrorInformation()
		{
			UserName = Environment.UserName;
			MachineName = Environment.MachineName;
			// The platform enum name, such as Win32NT; the version number is kept separately.
			OperatingSystem = Environment.OSVersion.Platform.ToString();
			OperatingSystemVersion = Environment.OSVersion.Version.ToString();
			DotNetVersion = Environment.Version.ToString();
			EnvironmentVarLists = new EnvironmentVarList();
			foreach (DictionaryEntry oEntry in Environment.GetEnvironmentVariables())
			{
				EnvironmentVarLists.Add(new EnvironmentVar((string)oEntry.Key, (string)oEntry.Value));
			}
			// OrdinalIgnoreCase orders by character codes without case, so "a" comes before "B".
			EnvironmentVarLists.Sort((a, b) => string.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase));
		}

		public string UserName { get; }
		public string MachineName { get; }
		public string OperatingSystem { get; }
		public string OperatingSystemVersion { get; }
		public string DotNetVersion { get; }
		public EnvironmentVarList EnvironmentVarLists { get; }

		public DataView GetDataView()
		{
			DataTable dt = new DataTable("Environment");
			dt.Columns.Add(new DataColumn("UserName", typeof(string)));
			dt.Columns.Add(new DataColumn("MachineName", typeof(string)));
			dt.Columns.Add(new DataColumn("OperatingSystem", typeof(string)));
			dt.Columns.Add(new DataColumn("OperatingSystemVersion", typeof(string)));
			// DotNetVersion and the variables are not in this row; the variables come from
			// EnvironmentVarLists.GetDataView.
			dt.Rows.Add(new object[] { UserName, MachineName, OperatingSystem, OperatingSystemVersion });
			return dt.DefaultView;
		}
	}
}
