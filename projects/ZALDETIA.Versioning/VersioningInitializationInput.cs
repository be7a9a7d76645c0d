using System.Xml.Linq;

namespace ZALDETIA.Versioning
{
	/// <summary>
	/// What the client sends to InitializeVersioning: the versions it runs, as XML.
	/// </summary>
	public class VersioningInitializationInput
	{
		public string ApplicationVersion { get; set; }

		public string ApplicationCustomVersion { get; set; }

		public string GetSerialization()
		{
			return new XElement("VersioningInitializationInput",
				new XElement("ApplicationVersion", ApplicationVersion),
				new XElement("ApplicationCustomVersion", ApplicationCustomVersion)).ToString();
		}
	}
}
