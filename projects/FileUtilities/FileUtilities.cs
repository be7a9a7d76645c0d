using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using Microsoft.Win32;

using RunShellCommand;
using ZALDETIA.EvlaRa;
using System.Globalization;

namespace FileUtilities {
public class FTPFileCouplet {
	private string m_sFileName;
	private long m_lFileSize;

	public FTPFileCouplet() {
		this.m_sFileName = string.Empty;
		this.m_lFileSize = -1L;
		this.FileModifiedDate = DateTime.MinValue;
	}

	public FTPFileCouplet(string FileName, long FileSize) {
		this.m_sFileName = FileName;
		this.m_lFileSize = FileSize;
		this.FileModifiedDate = DateTime.MinValue;
	}

	public FTPFileCouplet(string FileName, long FileSize, DateTime dtFileModifiedDate) {
		this.m_sFileName = FileName;
		this.m_lFileSize = FileSize;
		this.FileModifiedDate = dtFileModifiedDate;
	}

	public string FileName {
		get { return this.m_sFileName; }
		set { m_sFileName = value; }
	}

	public long FileSize {
		get { return this.m_lFileSize; }
		set { m_lFileSize = value; }
	}

	public DateTime FileModifiedDate { get; set; }
}

// FileUtilities provides static helper functions for dealing with files.
public static class FileUtilities {

	// Constants
	public const string DIRECTORY_NOT_FOUND_ON_FTP_SERVER = "Directory not found on ftp server";

	/// <summary>
	/// CreateFileList uses pattern matching to create a list of all files and a directory list.
	/// The directory list is worked off by calling IterateDirectories on its first element
	/// until no directories are left.
	/// </summary>
	public static void CreateFileList(string DirectoryToSearch, string[] FilePattern, ref List<string> DirectoryArray, ref List<string> FileList) {

		string sDirectory = string.Empty;

		// Initialize working variables
		if (DirectoryToSearch.Length != 0) {
			sDirectory = DirectoryToSearch;
		} else {
			sDirectory = Directory.GetCurrentDirectory();
		}

		try {

			// Setup Working variables
			string[] ShortFileNames = null;
			// FileList is replaced with a new list here, so any entries the caller passed in are
			// dropped; DirectoryArray is not cleared and must not be null.
			FileList = new List<string>();
			// Get all of the Short File Names for the Files in this Directory
			foreach (string fp in FilePattern) {

				ShortFileNames = Directory.GetFiles(sDirectory, fp);

				// Add the full names of the matches to the list.
				foreach (string s in ShortFileNames) {
					FileList.Add(s);
				}
			}

			string[] directories = Directory.GetDirectories(sDirectory);
			for (int i = 0; i < directories.Length; i++) {
				DirectoryArray.Add(directories[i]);
			}

			// Now keep finding files until there are now more directories left in the arrayList
			IEnumerator myEnum = null;
			// Each pass hands the first entry to IterateDirectories, which removes it and appends
			// its subfolders, so the loop ends once every reachable folder has been removed. This
			// gives a breadth-first walk.
			while (DirectoryArray.Count > 0) {
				// Get the First Element
				myEnum = DirectoryArray.GetEnumerator();
				// Reset and MoveNext together point the enumerator at the first entry; a fresh
				// enumerator is taken each pass because the list changes inside the loop.
				myEnum.Reset();
				myEnum.MoveNext();

				// Create the FileList
				IterateDirectories((string)myEnum.Current, FilePattern, ref DirectoryArray, ref FileList);
			}

		} catch { }
	}

	private static void IterateDirectories(string	   DirectoryToSearch
										 ,string[]	   FilePattern
										 ,ref List<string>	DirectoryArray
										 ,ref List<string> FileList) {
		try {

			// Setup Working variables
			string[] ShortFileNames = null;
			List<string> TempFileList = new List<string>();

			// Get all of the Short File Names for the Files in this Directory
			foreach (string fp in FilePattern) {

				ShortFileNames = Directory.GetFiles(DirectoryToSearch, fp);

				// Add the full names of the matches to the list.
				foreach (string s in ShortFileNames) {
					TempFileList.Add(s);
				}
			}

			string[] _dirs = Directory.GetDirectories(DirectoryToSearch);

			// Remove Element Being Iterated with and then insert all of the new
			// sub-directories.
			DirectoryArray.Remove(DirectoryToSearch);

			int i = 0;
			int j = 0;
			for (i = 0; i < _dirs.Length; i++) {
				try {
					DirectoryArray.Add(_dirs[i]);
				} catch {

				}
			}

			for (j = 0; j < TempFileList.Count; j++) {
				try {
					FileList.Add(TempFileList[j]);
				} catch { }
			}
		} catch {
			// Even when the folder cannot be read it is still removed, so an unreadable folder
			// cannot stall the outer loop.
			DirectoryArray.Remove(DirectoryToSearch);
		}
	}

	/// <summary>
	/// Create zip file of the entire directory.
	/// Also, the DirectoryOrFileToZip parameter may contain a list of files to be zipped hence @ as the first character of the
	/// DirectoryOrFileToZip
	/// </summary>
	/// <param name="ZipFileName">Zip File Name</param>
	/// <param name="DirectoryOrFileToZip">Directory to Zip Up.</param>
	/// <param name="FinalZipLocation">Later Directory of Zip File</param>
	/// <param name="WinZipPath">Path to the WinZip executable; looked up when empty.</param>
	/// <param name="IncludeFolderPath">When true, zip up files and directories with the directory structure.</param>
	/// <param name="Recursive">When true, include sub-directories.</param>
	public static void CreateZipFile(string ZipFileName, string DirectoryOrFileToZip, string FinalZipLocation, string WinZipPath, bool IncludeFolderPath, bool Recursive) {
		// Setup Working variables
		RunShellCommand.RunShellCommand oCommand = new RunShellCommand.RunShellCommand();

		// Find the WinZip executable when no path is given.
		string sWinZipPath = WinZipPath;
		if (sWinZipPath == null || sWinZipPath.Length == 0) {
			sWinZipPath = FindWinZip32Path();
		}

		DirectoryInfo oInfo = new DirectoryInfo(FinalZipLocation);
		if (!oInfo.Exists) {
			oInfo.Create();
		}

		// A leading '@' means the argument names a text file listing the files to zip; the check
		// below strips the '@' to test that the file exists.
		bool bUseTextFileListToZip = DirectoryOrFileToZip.StartsWith("@");

		if ( !bUseTextFileListToZip ) {
		    oInfo = new DirectoryInfo(DirectoryOrFileToZip);
		    FileInfo[] oFiles = oInfo.GetFiles("*.*");
		    DirectoryInfo[] oDirs = oInfo.GetDirectories();

		    if (oFiles.Length == 0 && oDirs.Length == 0) {
			    System.Console.WriteLine("There is nothing to zip up!");
			    throw new ApplicationException("There is nothing to zip up for " + DirectoryOrFileToZip);
		    }
		} else if ( !System.IO.File.Exists(DirectoryOrFileToZip.Substring(1)) ) {
		    System.Console.WriteLine("Used the @File.txt option for zipping, but " + DirectoryOrFileToZip + " does not exist.");
		    throw new ApplicationException("Used the @File.txt option for zipping, but " + DirectoryOrFileToZip + " does not exist.");
		}

		// Setup after verifying that the files exist
		string sArguments = string.Empty;
		string sResult = string.Empty;
		string sFolderPath = string.Empty;
		string sRecursive = string.Empty;

		if (IncludeFolderPath) {
			sFolderPath = "-p ";
		}

		if (Recursive) {
			sRecursive = "-r ";
		}

		if ( bUseTextFileListToZip ) {
			// The list-file argument is passed as is, with no quotes, so a path containing spaces
			// breaks the command line.
			sArguments = " -min -a " + sFolderPath + sRecursive + ZipFileName + " " + DirectoryOrFileToZip;

			using (System.IO.TextWriter tw = System.IO.File.AppendText("C:\\Build\\Utilities\\FileUtilities.log")) {
                                tw.Write(System.DateTime.Now.ToString());
				tw.WriteLine(": File List - sArguments: " + sArguments);
				tw.WriteLine("FinalZipLocation: " + FinalZipLocation);
				tw.WriteLine();
			}

		} else {
			// The trailing '*' inside the quotes selects everything in the folder, so
			// DirectoryOrFileToZip is expected to end with a separator.
			sArguments = " -min -a " + sFolderPath + sRecursive + ZipFileName + " \"" + DirectoryOrFileToZip + "*\" ";

			using (System.IO.TextWriter tw = System.IO.File.AppendText("C:\\Build\\Utilities\\FileUtilities.log")) {
                                tw.Write(System.DateTime.Now.ToString());
				tw.WriteLine(": Directory - sArguments: " + sArguments);
				tw.WriteLine("\tFinalZipLocation: " + FinalZipLocation);
				tw.WriteLine();
			}
		}


		// This check is done after the log write, so a missing WinZip still leaves a log entry
		// before the throw.
		if (sWinZipPath == null || sWinZipPath.Length == 0) {
			throw new ApplicationException("You must install WinZip in order to use this program.");
		}

		try {
			// Run Job
			sResult = oCommand.Run(sWinZipPath, sArguments, "", FinalZipLocation, 1800000);
			System.Console.WriteLine(sResult);
		} catch (Exception oException) {
			using (System.IO.TextWriter tw = System.IO.File.AppendText("C:\\Build\\Utilities\\FileUtilities.log")) {
                                tw.Write(System.DateTime.Now.ToString());
				tw.WriteLine(": error: " + oException.Message);
				tw.WriteLine(oException.ToString());
				tw.WriteLine();
			}
			throw new ApplicationException(oException.Message, oException);
		}
	}

	public static void AddFilesToZipFile(string ZipFilePath, string FolderToAddPath, string WinZipPath) {
		RunShellCommand.RunShellCommand oCommand = new RunShellCommand.RunShellCommand();

		// Find the WinZip executable when no path is given.
		string sWinZipPath = WinZipPath;
		if (sWinZipPath == null || sWinZipPath.Length == 0) {
			sWinZipPath = FindWinZip32Path();
		}

		if (!Directory.Exists(FolderToAddPath)) {
			System.Console.WriteLine("File to zip doesn't exist!!");
			throw new ApplicationException("Folder: " + FolderToAddPath + "doesn't exist to add to zip");
		}

		// Setup after verifying that the files exist
		string sArguments = string.Empty;
		string sResult = string.Empty;
		string sDirToParse = string.Empty;

		// The "*" is resolved against the working folder, FolderToAddPath, which is set in the Run
		// call below; -r also takes in the subfolders.
		sArguments = " -min -a -r \"" + ZipFilePath + "\" \"*\" ";


		if (sWinZipPath == null || sWinZipPath.Length == 0) {
			throw new ApplicationException("You must install WinZip in order to use this program.");
		}

		try {
			// Run Job
			sResult = oCommand.Run(sWinZipPath, sArguments, "", FolderToAddPath, 1800000);
			System.Console.WriteLine(sResult);
		} catch (Exception oException) {
			System.Console.WriteLine(oException.ToString());
			throw new ApplicationException(oException.Message, oException);
		}

	}

	/// <summary>
	///  Function used to extract a zip file to a specific location
	/// </summary>
	/// <param name="ZipFileName">Name of the zip file to extract and expand.</param>
	/// <param name="Directory">Directory to extract to</param>
	public static void ExtractZipFile(string ZipFileName, string Directory, string WinZipPath) {
		// Verify that file exists to start with.
		if (!File.Exists(ZipFileName)) {
			throw new ApplicationException("The zip file " + ZipFileName + " does not exist.");
		}

		// Check to make sure that the directory exists, so create it if it doesn't
		DirectoryInfo oInfo = new DirectoryInfo(Directory);
		if (!oInfo.Exists) {
			oInfo.Create();
		}

		// Find the WinZip executable when no path is given.
		string sWinZipPath = WinZipPath;
		if (sWinZipPath == null || sWinZipPath.Length == 0) {
			sWinZipPath = FindWinZip32Path();
		}

		if (sWinZipPath == null || sWinZipPath.Length == 0) {
			throw new ApplicationException("You must install WinZip in order to use this program.");
		}

		// Create the shell command and store reference to it.
		RunShellCommand.RunShellCommand oCommand = new RunShellCommand.RunShellCommand();

		// Build out arguments and result commands
		string sArguments = string.Empty;
		string sResult = string.Empty;

		// -o overwrites existing files without asking, so a prior extract into the same folder is
		// replaced.
		sArguments = " -min -e -o " + ZipFileName + " \"" + Directory + "\"";

		try {
			// Run Job
			sResult = oCommand.Run(sWinZipPath, sArguments, "", Directory, 1800000);
			System.Console.WriteLine(sResult);
		} catch (Exception oException) {
			System.Console.WriteLine(oException.ToString());
			throw new ApplicationException(oException.Message, oException);
		}
	}

	/// <summary>
	/// Function used to return the path to the winzip32.exe file
	/// </summary>
	/// <returns>Path to winzip32.exe</returns>
	public static string FindWinZip32Path() {
		string fileName;
		string winZip32SubkeyValue = string.Empty;
		string retVal = string.Empty;

		RegistryKey regKey = Registry.LocalMachine;
		// The 64-bit registration is tried first and the 32-bit one second; a value is kept only
		// if the file it names actually exists.
		for (int i = 0; i <= 1; i++) {
			if (string.IsNullOrEmpty(retVal)) {
				try {
					fileName = (i == 0) ?
						@"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\WINZIP64.EXE"
						: @"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\WINZIP32.EXE"
						;

					regKey = Registry.LocalMachine.OpenSubKey(fileName);
					winZip32SubkeyValue = (string)regKey.GetValue("");

					if (!string.IsNullOrEmpty(winZip32SubkeyValue)
					 && System.IO.File.Exists(winZip32SubkeyValue)) {
						retVal = winZip32SubkeyValue;
					}
				} catch { }
			}
		}


		if (string.IsNullOrEmpty(retVal)) {
			regKey = Registry.ClassesRoot;

			try {
				regKey = regKey.OpenSubKey(@"Applications\WINZIP32.EXE\Shell\Open\Command");
				retVal = (string)regKey.GetValue("");
				// A quoted path is the text between the first two quotes. Otherwise this keeps the
				// text before the first quote, minus one more character. For a command like
				// C:\WZ\winzip32.exe "%1" that drops the space before the quote.
				retVal = retVal.StartsWith("\"") ? retVal.Substring(1, retVal.IndexOf("\"", 1) - 1) : retVal.Substring(0, retVal.IndexOf("\"") - 1);
			} catch { }
		}

		if (retVal != null && retVal.Length > 0) {
			return retVal;
		}

		// WinZip is not installed in appropriate place so we need to look for it.
		List<string> fileList = new List<string>();
		List<string> DirectoryArray = new List<string>();

		string[] patterns = new string[] { "winzip32.exe", "WinZip64.exe" };
		// The last fallback searches the whole drive of the current folder, which can take a long
		// time; the first match found is used.
		string root = Directory.GetDirectoryRoot(Directory.GetCurrentDirectory());
		CreateFileList(root, patterns, ref DirectoryArray, ref fileList);

		if (fileList != null && fileList.Count > 0) {
			retVal = fileList[0].ToString();
		}

		return retVal;
	}

	// Function to CopyDirectory
	public static void CopyDirectory(string SourceDirectory, string DestinationDirectory) {
		// Setup Working Variables
		string[] oSourceDirectorFileSystemEntries;
		string sNewSubSourceDirectoryFileSystemEntry = string.Empty;

		// Make Sure that the destination directory ends with a separator for copying
		if (DestinationDirectory[DestinationDirectory.Length - 1] != Path.DirectorySeparatorChar) {
			DestinationDirectory = DestinationDirectory + Path.DirectorySeparatorChar;
		}

		// Create Destination Directory if it doesn't exist.
		if (!Directory.Exists(DestinationDirectory)) {
			Directory.CreateDirectory(DestinationDirectory);
		}

		oSourceDirectorFileSystemEntries = Directory.GetFileSystemEntries(SourceDirectory);
		foreach (string SourceDirectoryFileSystemEntry in oSourceDirectorFileSystemEntries) {
			sNewSubSourceDirectoryFileSystemEntry = DestinationDirectory + Path.GetFileName(SourceDirectoryFileSystemEntry);

			if (Directory.Exists(SourceDirectoryFileSystemEntry)) {
				CopyDirectory(SourceDirectoryFileSystemEntry, sNewSubSourceDirectoryFileSystemEntry);
			} else {
				// Make Sure that the new file is not read only!
				if (File.Exists(sNewSubSourceDirectoryFileSystemEntry)) {
					// Clearing the attributes first lets File.Copy overwrite a target that is
					// read-only.
					File.SetAttributes(sNewSubSourceDirectoryFileSystemEntry, FileAttributes.Normal);
				}
				File.Copy(SourceDirectoryFileSystemEntry, sNewSubSourceDirectoryFileSystemEntry, true);
			}
		}
	}

	// Function to Delete Files in a Directory
	public static void DeleteFilesInDirectory(string DirectoryPath, bool DeleteDirectory) {
		string[] oFiles;

		if (DirectoryPath[DirectoryPath.Length - 1] != Path.DirectorySeparatorChar) {
			DirectoryPath = DirectoryPath + Path.DirectorySeparatorChar;
		}

		// If directory doesn't exist, then get out.
		if (!Directory.Exists(DirectoryPath)) {
			return;
		}

		// Get Files to look at.
		oFiles = Directory.GetFileSystemEntries(DirectoryPath);
		foreach (string FileSystemEntry in oFiles) {
			if (Directory.Exists(FileSystemEntry)) {
				DeleteFilesInDirectory(FileSystemEntry, true);
			} else {
				// Delete File(s)
				// Clean Attributes
				File.SetAttributes(FileSystemEntry, FileAttributes.Normal);
				File.Delete(FileSystemEntry);
			}
		}

		// Delete the Directory if Asked To
		if (DeleteDirectory) {
			// Recursive delete also removes any entries added after the listing was taken.
			Directory.Delete(DirectoryPath, true);
		}
	}

	public static void UploadFileToFTPServer(string RemoteHost, string UserName, string Password, string RemoteDirectoryName, string LocalFileToUpload, bool IsBinaryFile) {
		try {
			//Create FTP Connection
			FileTransferProtocol ftp = new FileTransferProtocol();
			ftp.DebugMode = false;
			ftp.RemoteHost = RemoteHost;
			ftp.RemoteUser = UserName;
			ftp.RemotePassword = Password;
			ftp.Login();

			// Change Directory to the RemoteDirectoryName
			ftp.ChangeDirectory(RemoteDirectoryName);

			// Upload The File
			ftp.BinaryMode = IsBinaryFile;
			ftp.UploadFile(LocalFileToUpload);

			ftp.CloseConnection();

			// The log file is removed only on success; any exception skips this and the close
			// above and is written only to the console.
			ftp.DeleteLoggingFile();
		} catch (Exception oException) {
			System.Console.WriteLine(oException.ToString());
		}
	}


	public static void UploadDirectoryToFTPServer(string RemoteHost, string UserName, string Password, string RemoteDirectoryName, string LocalDirectoryToUpload) {
		try {
			//Create FTP Connection
			FileTransferProtocol ftp = new FileTransferProtocol();
			ftp.DebugMode = false;
			ftp.RemoteHost = RemoteHost;
			ftp.RemoteUser = UserName;
			ftp.RemotePassword = Password;
			ftp.Login();

			// Upload Everything recursively
			UploadAllFilesInDirectory(ftp, RemoteDirectoryName, LocalDirectoryToUpload);

			ftp.CloseConnection();

			ftp.DeleteLoggingFile();
		} catch (Exception oException) {
			System.Console.WriteLine(oException.ToString());
		}
	}

	private static void UploadAllFilesInDirectory(FileTransferProtocol ftp, string RemoteDirectoryName, string LocalDirectoryToUpload) {
		// Create Directory in ftp server
		try {
			// This fails when the folder already exists, and that failure is ignored so that
			// existing remote trees can be reused.
			ftp.CreateDirectory(RemoteDirectoryName);
		} catch { }

		// Change Directory to the RemoteDirectoryName
		ftp.ChangeDirectory(RemoteDirectoryName);

		// Get Directories For Looping
		string[] oDirs = Directory.GetDirectories(LocalDirectoryToUpload);
		foreach (string sDirectory in oDirs) {
			DirectoryInfo oDirInfo = new DirectoryInfo(sDirectory);
			// The relative path works because the current remote folder is the parent here; the
			// ".." after each call returns to it.
			UploadAllFilesInDirectory(ftp, "." + Path.DirectorySeparatorChar + oDirInfo.Name, oDirInfo.FullName);
			ftp.ChangeDirectory("..");
		}

		// Upload The File
		string[] oFiles = Directory.GetFiles(LocalDirectoryToUpload, "*.*");
		bool bIsBinary = false;
		foreach (string sFile in oFiles) {
			bIsBinary = IsFileBinary(sFile);

			ftp.BinaryMode = bIsBinary;
			ftp.UploadFile(sFile);
		}
	}

	public static void DownloadFilesFromDirectoryOnFTPServer(string RemoteHost, string UserName, string Password, string RemoteDirectoryName, string LocalDirectoryName) {
		// Verify that the local dir exists
		DirectoryInfo oInfo;
		oInfo = new DirectoryInfo(LocalDirectoryName);
		if (!oInfo.Exists) {
			oInfo.Create();
		}

		// Setup Ftp Connection Infrastructure
		FileTransferProtocol ftp = new FileTransferProtocol();
		ftp.DebugMode = false;
		ftp.RemoteHost = RemoteHost;
		ftp.RemoteUser = UserName;
		ftp.RemotePassword = Password;
		ftp.Login();

		// Change Directory to the RemoteDirectoryName
		ftp.ChangeDirectory(RemoteDirectoryName);

		// Get The Files
		List<string> ListOfFilesInDir = ftp.GetFileList("*.*");

		// Download files
		bool bIsBinary = false;
		string sLocalFileName = "";
		foreach (string sRowItem in ListOfFilesInDir) {
			bIsBinary = IsFileBinary(sRowItem);

			// The listed name is trimmed for the local path, but the untrimmed name is still used
			// as the remote name in the download.
			sLocalFileName = sRowItem.Trim();

			// Only write entries that resolve to a location inside the local directory.
			string sLocalFilePath = LocalDirectoryName + "\\" + sLocalFileName;
			// Names with ".." or rooted paths that would land outside LocalDirectoryName are
			// skipped instead of written.
			if (!IsPathInsideDirectory(LocalDirectoryName, sLocalFilePath)) {
				continue;
			}

			//Transfer files from the ftp server.
			ftp.BinaryMode = bIsBinary;
			ftp.DownloadFile(sRowItem, sLocalFilePath);
		}

		// Close the connection
		ftp.CloseConnection();
	}

	public static void DownloadFilesFromDirectoryOnFTPServer(string RemoteHost, string UserName, string Password, string RemoteDirectoryName, string LocalDirectoryName, FileTransferProtocol oFTP) {
		// Verify that the local dir exists
		DirectoryInfo oInfo;
		oInfo = new DirectoryInfo(LocalDirectoryName);
		if (!oInfo.Exists) {
			oInfo.Create();
		}

		// Setup Ftp Connection Infrastructure
		FileTransferProtocol ftp = null;

		if (oFTP != null) {
			ftp = oFTP;
		} else {
			ftp = new FileTransferProtocol();
		}

		ftp.DebugMode = false;

		// A connection that is passed in and already logged in is reused as it is; the host and
		// credentials given here are ignored in that case.
		if (!ftp.IsLoggedIn) {
			ftp.RemoteHost = RemoteHost;
			ftp.RemoteUser = UserName;
			ftp.RemotePassword = Password;
			ftp.Login();
		}

		// Change Directory to the RemoteDirectoryName
		ftp.ChangeDirectory(RemoteDirectoryName);

		// Get The Files
		List<string> ListOfFilesInDir = ftp.GetFileList("*.*");

		// Download files
		bool bIsBinary = false;
		string sLocalFileName = "";
		foreach (string sRowItem in ListOfFilesInDir) {
			bIsBinary = IsFileBinary(sRowItem);

			sLocalFileName = sRowItem.Trim();

			// Only write entries that resolve to a location inside the local directory.
			string sLocalFilePath = LocalDirectoryName + "\\" + sLocalFileName;
			if (!IsPathInsideDirectory(LocalDirectoryName, sLocalFilePath)) {
				continue;
			}

			//Transfer files from the ftp server.
			ftp.BinaryMode = bIsBinary;
			ftp.DownloadFile(sRowItem, sLocalFilePath);
		}

		// Close the connection
		ftp.CloseConnection();
	}

	private static bool IsPathInsideDirectory(string BaseDirectory, string CandidatePath) {
		try {
			// The trailing separator stops a sibling folder with the same prefix from matching,
			// e.g. C:\out does not contain C:\output\a.
			string sBase = Path.GetFullPath(BaseDirectory).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
			string sFull = Path.GetFullPath(CandidatePath);
			return sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase);
		} catch (Exception) {
			// Paths that cannot be resolved count as outside the folder.
			return false;
		}
	}

	/// <summary>
	/// Downloads a file with or without a protocol
	/// </summary>
	/// <param name="RemoteHost">Remote ftp server</param>
	/// <param name="UserName">User name used to connect</param>
	/// <param name="Password">Password for above userName</param>
	/// <param name="RemoteDirectoryName">Remote directory where the file lives</param>
	/// <param name="RemoteFileName">File Name to download</param>
	/// <param name="LocalDirectoryName">Local directory you want file placed</param>
	/// <param name="FTPType">Transfer Protocol to use
	/// PassiveMode: Classic
	/// WindowsFTP: wininet.dll from Windows
	/// SecureFTP: Secure FTP from SSH.Net
	///</param>
	/// <param name="UseDebugMode">File Transfer Logging</param>
	/// <param name="SocketReceiveTimeOut">Timeout for recieving messages from the ftp server PassiveMode only</param>
	/// <param name="SocketSendTimeOut">Timeout for sending messages from the ftp server PassiveMode only</param>
	/// <param name="VerifyFileSize">When true, compares the files size of the remote file to the downloaded file to make sure it transferred completely</param>
	public static void DownloadFileFromFTPServer(string RemoteHost, string UserName, string Password, string RemoteDirectoryName, string RemoteFileName, string LocalDirectoryName, FTPTypes FTPType, bool UseDebugMode, int SocketReceiveTimeOut, int SocketSendTimeOut, bool VerifyFileSize) {
		// Passing null proxy values means SecureFTP connects directly.
		DownloadFileFromFTPServer(RemoteHost, UserName, Password, null, null, null, null, RemoteDirectoryName, RemoteFileName, LocalDirectoryName, FTPType, UseDebugMode, SocketReceiveTimeOut, SocketSendTimeOut, VerifyFileSize);
	}

	/// <summary>
	/// Downloads a file with or without a protocol
	/// </summary>
	/// <param name="RemoteHost">Remote ftp server</param>
	/// <param name="UserName">User name used to connect</param>
	/// <param name="Password">Password for above userName</param>
    /// <param name="ProxyHost">Proxy server host</param>
    /// <param name="ProxyPort">Proxy server port</param>
    /// <param name="ProxyUser">User name if proxy server needs a user name</param>
    /// <param name="ProxyPass">Password if proxy server requires</param>
	/// <param name="RemoteDirectoryName">Remote directory where the file lives</param>
	/// <param name="RemoteFileName">File Name to download</param>
	/// <param name="LocalDirectoryName">Local directory you want file placed</param>
    /// <param name="FTPType">Transfer Protocol to use
    /// PassiveMode: Classic
    /// WindowsFTP: wininet.dll from Windows
    /// SecureFTP: Secure FTP from SSH.Net
    ///</param>
	/// <param name="UseDebugMode">File Transfer Logging</param>
	/// <param name="SocketReceiveTimeOut">Timeout for recieving messages from the ftp server PassiveMode only</param>
	/// <param name="SocketSendTimeOut">Timeout for sending messages from the ftp server PassiveMode only</param>
	/// <param name="VerifyFileSize">When true, compares the files size of the remote file to the downloaded file to make sure it transferred completely</param>
	public static void DownloadFileFromFTPServer(string RemoteHost, string UserName, string Password, string ProxyHost, string ProxyPort, string ProxyUser, string ProxyPass, string RemoteDirectoryName, string RemoteFileName, string LocalDirectoryName, FTPTypes FTPType, bool UseDebugMode, int SocketReceiveTimeOut, int SocketSendTimeOut, bool VerifyFileSize) {
		DirectoryInfo oInfo;
		oInfo = new DirectoryInfo(LocalDirectoryName);
		if (!oInfo.Exists) {
			oInfo.Create();
		}

		switch (FTPType) {
			case FTPTypes.WindowsFTP:
				WindowsFTP wftp = new WindowsFTP(RemoteHost, UserName, Password);
				wftp.UseDebugMode = UseDebugMode;
				wftp.PassiveMode = false;
				string Result = wftp.DownloadFile(RemoteDirectoryName, LocalDirectoryName, RemoteFileName, RemoteFileName, VerifyFileSize);
				if (!Result.Equals(string.Empty)) {
					throw new IOException("Unable to download the file " + (RemoteDirectoryName.EndsWith("\\") ? RemoteDirectoryName : RemoteDirectoryName + "\\") + RemoteFileName + Environment.NewLine + "Message: " + Result);
				}
				break;

			case FTPTypes.PassiveMode:
				// Setup Ftp Connection Infrastructure
				FileTransferProtocol ftp = new FileTransferProtocol();
				ftp.DebugMode = false;
				ftp.IsLogging = UseDebugMode;
				ftp.RemoteHost = RemoteHost;
				ftp.RemoteUser = UserName;
				ftp.RemotePassword = Password;
				ftp.MessageReceiveTimeoutSeconds = SocketReceiveTimeOut;
				ftp.MessageSendTimeoutSeconds = SocketSendTimeOut;
				ftp.Login();

				// Change Directory to the RemoteDirectoryName
				ftp.ChangeDirectory(RemoteDirectoryName);

				// Download files
				string sLocalFileName = "";
				bool bIsBinary = true;

				// These checks are case sensitive and cover fewer extensions than IsFileBinary, so
				// a file like "A.TXT" is downloaded in binary mode here.
				if (RemoteFileName.EndsWith(".txt")
				 || RemoteFileName.EndsWith(".config")
				 || RemoteFileName.EndsWith(".EXT")
				 || RemoteFileName.EndsWith(".xml")
				 || RemoteFileName.EndsWith(".html")
				 || RemoteFileName.EndsWith(".cs")
				 || RemoteFileName.EndsWith(".java")
				 || RemoteFileName.EndsWith(".vbs")
				 || RemoteFileName.EndsWith(".xsl")) {
					bIsBinary = false;
				}

				ftp.BinaryMode = bIsBinary;

				sLocalFileName = LocalDirectoryName + "\\" + RemoteFileName.Trim();

				//Transfer files from the ftp server.  False and verify are default, false means to not delete the remote file and verify means to compare the file size of what was transferred.
				ftp.DownloadFile(RemoteFileName, sLocalFileName, false, VerifyFileSize);

				// Close the connection
				ftp.CloseConnection();
				break;

			case FTPTypes.SecureFTP:
                SecureFTP sftp;
                // A proxy is used only when both host and port are given; the user and password
                // may stay empty.
                if (string.IsNullOrEmpty(ProxyHost) || string.IsNullOrEmpty(ProxyPort))
                    sftp = new SecureFTP(RemoteHost, UserName, Password);
                else
                    sftp = new SecureFTP(RemoteHost, UserName, Password, SecureFTP.ProxyType.Socks5, ProxyHost, ProxyPort, ProxyUser, ProxyPass);
				string Result1 = sftp.DownloadFile(RemoteDirectoryName, LocalDirectoryName, RemoteFileName, RemoteFileName, VerifyFileSize);
				if (!Result1.Equals(string.Empty)) {
					throw new IOException("Unable to download the file " + (RemoteDirectoryName.EndsWith("\\") ? RemoteDirectoryName : RemoteDirectoryName + "\\") + RemoteFileName + Environment.NewLine + "Message: " + Result1);
				}
				break;
		}
	}

	/// <summary>
	/// BinaryFile evaluates the file and makes a comparison if it is a binary or text file based on what should always be the file type.
	/// </summary>
	/// <param name="FileName">File name to compare</param>
	/// <returns>True indicates that the file is a binary file; False, text or ascii file</returns>
	public static bool IsFileBinary(string FileName) {

		// Walk through the cases
		FileName = FileName.ToLower();
		if (FileName.EndsWith(".txt")
		 || FileName.EndsWith(".config")
		 || FileName.EndsWith(".ext")
		 || FileName.EndsWith(".xml")
		 || FileName.EndsWith(".html")
		 || FileName.EndsWith(".cs")
		 || FileName.EndsWith(".java")
		 || FileName.EndsWith(".vbs")
		 || FileName.EndsWith(".xsl")
		 || FileName.EndsWith(".htm")
		 || FileName.EndsWith(".shtml")
		 || FileName.EndsWith(".php")
		 || FileName.EndsWith(".pl")
		 || FileName.EndsWith(".sql")
		 || FileName.EndsWith(".cgi")
		 || FileName.EndsWith(".js")
		 || FileName.EndsWith(".cnf")
		 || FileName.EndsWith(".css")
		 || FileName.EndsWith(".forward")
		 || FileName.EndsWith(".htaccess")
		 || FileName.EndsWith(".map")
		 || FileName.EndsWith(".pwd")
		 || FileName.EndsWith(".grp")
		 || FileName.EndsWith(".ctl")) {
			return false;
		} else {
			return true;
		}

	}

	/// <summary>
	/// UnsetReadOnlyOnDirectory goes through the directory and sets all of the files to read-write.
	/// </summary>
	public static void UnsetReadOnlyOnDirectory(string oDirName) {
		DirectoryInfo di = new DirectoryInfo(oDirName);
		foreach (FileInfo fi in di.GetFiles()) {
			// Only the read-only bit is cleared; all other attributes stay as they were.
			fi.Attributes = fi.Attributes & ~FileAttributes.ReadOnly;
		}
		foreach (DirectoryInfo di2 in di.GetDirectories()) {
			UnsetReadOnlyOnDirectory(di2.FullName);
		}
	}

	public enum FTPTypes {
		PassiveMode, WindowsFTP, SecureFTP
	}
}

internal class FTPShared {

	internal static string[] MONTH_LIST = new string[] {"Jan"
													   ,"Feb"
													   ,"Mar"
													   ,"Apr"
													   ,"May"
													   ,"Jun"
													   ,"Jul"
													   ,"Aug"
													   ,"Sep"
													   ,"Oct"
													   ,"Nov"
													   ,"Dec"};

	internal delegate T ProcessLine<T>(string LineText, int BestIndex, bool PassiveMode, FTPObjectType FTPObjectType);

	internal static T GetFileOrFolderName<T>(string OutputLine, FTPObjectType FTPObjectType, ProcessLine<T> LineProcessor, bool PassiveMode) where T : class {
		T retVal = default(T);

		// Check to see if the OutputLine contains a FileName
		if (OutputLine.Length > 14 && (OutputLine[0] == 'd') == (FTPObjectType == FTPObjectType.Folder)) {
			// Read the FileName from the Token and return
			int bestIndex = -1;

			// for each month, find the first occurrence of the string, and assign bestIndex to the lowest of the 12 different indexes
			foreach (string sMonth in MONTH_LIST) {
				// The spaces on both sides keep a month abbreviation inside a file or owner name
				// from matching unless it stands alone as a token.
				int i = OutputLine.IndexOf(" " + sMonth + " ");
				if (i != -1) {
					// The earliest month token wins, so a month-like word later in the file name
					// does not move the split point.
					if (bestIndex == -1 || i < bestIndex) {
						bestIndex = i;
					}
				}
			}

			if (bestIndex != -1) {
				// Return the token from that index + 14 characters, which is the length of the date part before the filename.
				retVal = LineProcessor(OutputLine, bestIndex, PassiveMode, FTPObjectType);
			}
		}

		return retVal;
	}

	internal static string ProcessFileOrFolderName(string LineText, int BestIndex, bool PassiveMode, FTPObjectType FTPObjectType) {
		string retVal = null;
		// The date part of a listing line is 14 characters from the space before the month, e.g. "
		// Mar 05 14:22 " or " Mar 05  2019 ", so the name starts at BestIndex + 14.
		string sTmpName = LineText.Substring(BestIndex + 14);
		if (sTmpName != null && sTmpName.Length > 0) {
			bool bAllowAdd;
			// In passive mode a file name can still carry the trailing carriage return, so a lone
			// "\r" means an empty name and is skipped.
			if ((FTPObjectType == FTPObjectType.File) && PassiveMode) {
				bAllowAdd = sTmpName != "\r";
			} else {
				string TmpName1 = ".";
				string TmpName2 = "..";

				if (PassiveMode) {
					TmpName1 += "\r";
					TmpName2 += "\r";
				}

				// The "." and ".." entries are never returned, so callers do not walk into the
				// current or parent folder.
				bAllowAdd = (sTmpName != TmpName1) && (sTmpName != TmpName2);
			}

			if (bAllowAdd) {
				// The trailing carriage return is removed only in passive mode; in other modes the
				// name is returned exactly as it was read.
				if (PassiveMode && sTmpName.EndsWith("\r")) {
					retVal = sTmpName.Substring(0, sTmpName.Length - 1);
				} else {
					retVal = sTmpName;
				}
			}
		}

		return retVal;
	}

	internal static FTPFileCouplet ProcessFileNameAndSizeAndModifiedDate(string LineText, int BestIndex, bool PassiveMode, FTPObjectType FTPObjectType) {
		string FileName = LineText.Substring(BestIndex + 14);
		FTPFileCouplet retVal = null;
		if (FileName != null && FileName.Length > 0 && FileName != "\r") {
			retVal = new FTPFileCouplet();
			// The token just before the date is taken as the size; in a listing like "-rw-r--r-- 1
			// u g 2048 Mar 05 14:22 a.txt" that gives 2048. A non-numeric token there makes
			// Convert.ToInt64 throw.
			String[] sSplitArray = LineText.Substring(0, BestIndex).Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
			retVal.FileSize = Convert.ToInt64(sSplitArray[sSplitArray.Length - 1]);

			if (FileName.EndsWith("\r")) {
				retVal.FileName = FileName.Substring(0, FileName.Length - 1);
			} else {
				retVal.FileName = FileName;
			}

			// Trimming with an empty char array removes white space from both ends, so " Mar 05
			// 14:22 " becomes "Mar 05 14:22".
			string sModTime = LineText.Substring(BestIndex, 14).TrimStart(new char[] { }).TrimEnd(new char[] { });
			DateTime dtResult;
			// Recent entries show a time and no year, so the parsed date falls in the current
			// year; older entries show a year with two spaces before it instead of a time. If
			// neither format parses, the date stays DateTime.MinValue.
			if (DateTime.TryParseExact(sModTime, "MMM dd HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.None, out dtResult)) {
				retVal.FileModifiedDate = dtResult;
			} else if (DateTime.TryParseExact(sModTime, "MMM dd  yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out dtResult)) {
				retVal.FileModifiedDate = dtResult;
			}
		}

		return retVal;
	}
}
}
