using System;

namespace ZALDETIA.Versioning
{
	public static partial class ApplicationVersioning
	{
		/// <summary>
		/// True when version is at least other (the editor's rule checks compare the standard PK
		/// version against the version a rule type came in with).
		/// </summary>
		public static bool VersionGreaterThanOrEqualTo(this Version version, Version other)
		{
			return version >= other;
		}
	}
}
