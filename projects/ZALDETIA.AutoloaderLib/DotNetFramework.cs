/*
 * Pairs a .NET Framework type with its name and folder.
 */
using System;

namespace ZALDETIA.AutoloaderLib
{
	public struct DotNetFramework
	{
		public DotNetFrameworkType DotNetVersion;
		public string Name;
		public string Folder;
	}
}
