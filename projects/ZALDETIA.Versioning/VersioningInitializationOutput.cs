using System.Collections.Generic;
using System.Xml.Linq;

namespace ZALDETIA.Versioning
{
	/// <summary>
	/// The server's answer to InitializeVersioning: whether versioning is on, and the version of
	/// each service by name, as XML.
	/// </summary>
	public class VersioningInitializationOutput
	{
		public bool Enabled { get; set; }

		public Dictionary<string, int> ServiceVersions { get; } = new Dictionary<string, int>();

		/// <summary>
		/// &lt;VersioningInitializationOutput Enabled="true"&gt;&lt;Service Name="SecureServices" Version="12" /&gt;...
		/// </summary>
		public void LoadSerialization(string serialization)
		{
			XElement root = XElement.Parse(serialization);
			Enabled = (bool?)root.Attribute("Enabled") ?? false;
			ServiceVersions.Clear();
			foreach (XElement service in root.Elements("Service"))
				ServiceVersions[(string)service.Attribute("Name")] = (int)service.Attribute("Version");
		}
	}
}
