/*
 * Plain value types for a file entry, and for a database with its tables and their versions. The
 * ArrayList fields are null in a default instance, and a copied struct shares the same list
 * object.
 */
using System;
using System.Collections;

namespace ZALDETIA.AutoloaderLib
{
	public struct FileStruct
	{
		public string FileName;
		public string BasePath;
		public int FileSize;
		public int FileChunk;
	}

	public struct DBStruct
	{
		public string DBName;
		public string DBPath;
		public long DBVersion;
		public int TotalSize;
		public bool DownloadNewDB;
		public ArrayList alTables;
	}

	public struct DBTable
	{
		public string TableName;
		public int NewVersion;
		public int CurrentVersion;
		public ArrayList alXMLFiles;
	}

}
