using System;
using System.Collections;

namespace ZALDETIA.AutoloaderLib
{
	/// <summary>
	/// Describes one installed .NET Framework with its version, name and folder.
	/// </summary>
	public struct DotNetFramework
	{
		public DotNetFrameworkType DotNetVersion;
		public string Name;
		public string Folder;
	}

	/// <summary>
	/// FileSize and FileChunk are ints, which limits them to about 2 GB.
	/// </summary>
	public struct FileStruct
	{
		public string FileName;
		public string BasePath;
		public int FileSize;
		public int FileChunk;
	}

	/// <summary>
	/// Holds the current and new version numbers for both the configurator and PK, each with its
	/// own update flag.
	/// </summary>
	public struct ConfiguratorStruct
	{
		public Guid ConfiguratorID; 
		public Guid ConfiguratorVersionID;
		public string ConfiguratorName;
		public bool ConfiguratorUpdate;
		public int ConfiguratorVersion; //Current version	
		public int ConfiguratorNewVersion; 
		public bool PKUpdate;
		public int PKVersion;
		public int PKNewVersion;
		public string WorkingPath;
		public ConfiguratorAction Action;
	}

	public struct DBStruct
	{
		public string DBName;
		public string DBPath;
		public long DBVersion;
		public int TotalSize;
		public bool DownloadNewDB;
		/// <summary>
		/// Holds the database's tables; Structs.cs does not fix the element type.
		/// </summary>
		public ArrayList alTables;
	}

	public struct DBTable
	{
		public string TableName;
		public int NewVersion;
		public int CurrentVersion;
		/// <summary>
		/// Holds the table's XML files; Structs.cs does not fix the element type.
		/// </summary>
		public ArrayList alXMLFiles;
	}

}
