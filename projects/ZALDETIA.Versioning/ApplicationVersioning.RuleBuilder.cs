using System;

namespace ZALDETIA.Versioning
{
	public static partial class ApplicationVersioning
	{
		/// <summary>
		/// True when version is older than other (278's detail drawing action offers 3D drawings
		/// only from the standard PK version that brought them).
		/// </summary>
		public static bool VersionLessThan(Version version, Version other)
		{
			return version < other;
		}
	}
}
