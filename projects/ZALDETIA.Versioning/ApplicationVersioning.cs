using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ZALDETIA.Versioning
{
	/// <summary>
	/// The versions this client runs, read from the version files in its folder, and the service
	/// versions the server hands back from InitializeVersioning, which it checks calls against.
	/// </summary>
	public static partial class ApplicationVersioning
	{
		private static Dictionary<string, int> m_ServiceVersions = new Dictionary<string, int>();

		/// <summary>
		/// True once the server's answer has been taken in.
		/// </summary>
		public static bool Initialized { get; private set; }

		/// <summary>
		/// Whether the server runs versioned services; until then no version is reported.
		/// </summary>
		public static bool Enabled { get; private set; }

		public static Version ApplicationVersion { get; private set; }

		public static Version ApplicationCustomVersion { get; private set; }

		/// <summary>
		/// Reads FENMERO_App.ver and FENMERO_CustomApp.ver in appPath.
		/// </summary>
		public static void InitializeLocalVersioning(string appPath)
		{
			ApplicationVersion = CreateVersionFromText(ReadVersionFile(appPath, "FENMERO_App.ver"));
			ApplicationCustomVersion = CreateVersionFromText(ReadVersionFile(appPath, "FENMERO_CustomApp.ver"));
		}

		public static void InitializeServerVersioning(VersioningInitializationOutput output)
		{
			Enabled = output.Enabled;
			m_ServiceVersions = new Dictionary<string, int>(output.ServiceVersions);
			Initialized = true;
		}

		/// <summary>
		/// The version the server set for a service, or null when it set none.
		/// </summary>
		public static int? CheckForVersionOverride(string serviceName)
		{
			int version;
			return m_ServiceVersions.TryGetValue(serviceName, out version) ? version : (int?)null;
		}

		/// <summary>
		/// The first line of a version file, or an empty string when the file is missing.
		/// </summary>
		public static string ReadVersionFile(string appPath, string fileName)
		{
			string path = Path.Combine(appPath, fileName);
			if (!File.Exists(path))
				return string.Empty;
			string[] lines = File.ReadAllLines(path);
			return lines.Length > 0 ? lines[0].Trim() : string.Empty;
		}

		/// <summary>
		/// "3.5.1015.4" gives that version; of a longer one ("1035.2.1.114.5", as WeltaRiaEditor.PKScriptGenerator's drawing
		/// generator names its ranges) the first four parts; text that is no version gives 0.0.0.0.
		/// </summary>
		public static Version CreateVersionFromText(string text)
		{
			Version version;
			return Version.TryParse(string.Join(".", (text ?? string.Empty).Split('.').Take(4)), out version) ? version : new Version(0, 0, 0, 0);
		}
	}
}
