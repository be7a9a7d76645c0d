/*
 * Records the names of the assemblies loaded in the current AppDomain when it is constructed, and
 * turns them into a name, version and culture table sorted by name.
 */
using System;
using System.Data;
using System.Reflection;

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// Name, version and culture of each assembly loaded when the error was reported.
	/// </summary>
	internal class AssemblyErrorInformation
	{
		private readonly AssemblyName[] m_oAssemblies;

		public AssemblyErrorInformation()
		{
			// Taken once at construction, so assemblies loaded later are not listed.
			Assembly[] oLoaded = AppDomain.CurrentDomain.GetAssemblies();
			m_oAssemblies = new AssemblyName[oLoaded.Length];
			for (int i = 0; i < oLoaded.Length; i++)
			{
				m_oAssemblies[i] = oLoaded[i].GetName();
			}
		}

		public DataView GetDataView()
		{
			DataTable dt = new DataTable("Assemblies");
			dt.Columns.Add(new DataColumn("Name", typeof(string)));
			dt.Columns.Add(new DataColumn("Version", typeof(string)));
			dt.Columns.Add(new DataColumn("Culture", typeof(string)));
			foreach (AssemblyName oName in m_oAssemblies)
			{
				// A null Version becomes "" through Convert.ToString, and a missing culture gives
				// "".
				dt.Rows.Add(new object[] { oName.Name, Convert.ToString(oName.Version), oName.CultureInfo == null ? "" : oName.CultureInfo.Name });
			}
			// Only the view is sorted; the table rows keep load order.
			dt.DefaultView.Sort = "Name";
			return dt.DefaultView;
		}
	}
}
