using System;

namespace ZALDETIA.Versioning
{
	public static partial class ApplicationVersioning
	{
		/// <summary>True when version is below other (WeltaRiaEditor.PKScriptGenerator's script generator and WeltaRiaEditor.RuleBuilder.UI's detail drawing action, which offers 3D drawings only from the standard PK version that brought them).</summary>
		public static bool VersionLessThan(this Version version, Version other)
		{
			return version < other;
		}

		/// <summary>True when version is above other (WeltaRiaEditor.PKScriptGenerator's BOM script generator).</summary>
		public static bool VersionGreaterThan(this Version version, Version other)
		{
			return version > other;
		}
	}
}
