using System;
using System.Collections.Generic;

namespace ZALDETIA.Versioning
{
	/// <summary>The application's version files and their versions.</summary>
	public class FENMEROApplicationVersions : List<FENMEROApplicationVersion>
	{
		/// <summary>
		/// Compares the running versions with the server's, file by file (by name, any case): a file
		/// the client lacks or holds in an older build needs a download; an older minor version needs
		/// a client install; another major version needs a reinstall, except for the manufacturer's
		/// users, who may run any version. Flags already set stay set.
		/// </summary>
		public static void CheckApplicationVersion(FENMEROApplicationVersions ServerVersions, FENMEROApplicationVersions CurrentVersions, bool Manufacturer,
			ref bool RequiresDownload, ref bool RequiresClientInstall, ref bool ReInstall)
		{
			foreach (FENMEROApplicationVersion oServer in ServerVersions)
			{
				FENMEROApplicationVersion oCurrent = CurrentVersions.Find(v => string.Equals(v.Name, oServer.Name, StringComparison.OrdinalIgnoreCase));
				if (oCurrent == null)
				{
					RequiresDownload = true;
					continue;
				}
				Version oServerVersion = ApplicationVersioning.CreateVersionFromText(oServer.Version);
				Version oCurrentVersion = ApplicationVersioning.CreateVersionFromText(oCurrent.Version);
				if (oServerVersion.Major != oCurrentVersion.Major)
				{
					ReInstall |= !Manufacturer;
				}
				else if (oCurrentVersion.Minor < oServerVersion.Minor)
				{
					RequiresClientInstall = true;
				}
				else if (oCurrentVersion < oServerVersion)
				{
					RequiresDownload = true;
				}
			}
		}
	}
}
