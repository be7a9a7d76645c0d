using System;

namespace ZALDETIA.Versioning
{
	public static partial class ApplicationVersioning
	{
		/// <summary>True when version is below other (271's script generator and 278's detail drawing action, which offers 3D drawings only from the standard PK version that brought them).</summary>
		public static bool VersionLessThan(this Version version, Version other)
		{
			return version < other;
		}

		/// <summary>True when version is above other (271's BOM script generator).</summary>
		public static bool VersionGreaterThan(this Version version, Version other)
		{
			return version > other;
		}
	}
}
