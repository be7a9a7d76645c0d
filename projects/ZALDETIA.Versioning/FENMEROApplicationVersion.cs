namespace ZALDETIA.Versioning
{
	/// <summary>A version file of the application (e.g. FENMERO_App.ver) and the version it holds.</summary>
	public class FENMEROApplicationVersion
	{
		public string Name { get; set; }
		public string Version { get; set; }
	}
}
