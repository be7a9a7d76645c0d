/*
 * Holds folder names, display names and version numbers for .NET Framework 1.0 and 1.1 as
 * constants, on an abstract class whose protected constructor lets only derived classes create
 * instances.
 */
using System.Management;
using Microsoft.Win32;

namespace ZALDETIA.AutoloaderLib
{
	/// <summary>
	/// Summary description for DotNetFrameworkInfo.
	/// </summary>
	public abstract class DotNetFrameworkInfo
	{
        #region constants
        /// <summary>
        /// Starts and ends with a backslash, so it can sit between a base path and one of the
        /// version folder names.
        /// </summary>
        public const string DOT_NET_FOLDER = @"\Microsoft.NET\Framework\";
        public const string DOT_NET_1_POINT_0_Folder = "v1.0.3705";
        public const string DOT_NET_1_POINT_1_Folder = "v1.1.4322";
        public const string DOT_NET_1_POINT_0 = "Microsoft .Net Framework 1.0";
        public const string DOT_NET_1_POINT_1 = "Microsoft .Net Framework 1.1";
        public const float DOT_NET_1_POINT_0_Version = 1.0f;
        public const float DOT_NET_1_POINT_1_Version = 1.1f;
        #endregion

        #region Constructors

		protected DotNetFrameworkInfo()
		{
		}

        #endregion
	}
}
