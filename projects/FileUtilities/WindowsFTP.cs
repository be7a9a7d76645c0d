namespace FileUtilities
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Text;
	using System.Diagnostics;
	using System.Net;

	public class WindowsFTP
	{

        /// <summary>
        /// Private member variables
        /// </summary>
		
		private string m_sFTPServer = "";
		private string m_sFTPUser = "";
		private string m_sFTPPassword = "";
        /// <summary>
        /// These markers are compared against lowercased output, so they must stay lowercase. The
        /// leading letter is left off so the match does not depend on its case.
        /// </summary>
        private string m_sStartLineForGetList = "pening data channel for directory list";
        private string m_sFinalLineForGetList = "transfer ok";
        private string m_sTransferOkayOnDownload = "transfer ok";
        private string m_sTransferOkayOnDownload2 = "successfully transferred";
        /// <summary>
        /// Also matched against lowercased lines, which is why it has no leading capital.
        /// </summary>
        private string m_sDirectoryNotFound = "irectory not found";
        /// <summary>
        /// Debug mode defaults to on, so every session writes to the log and adds the client's
        /// "debug" command unless a caller turns it off.
        /// </summary>
        private bool m_bUseDebugMode = true;
        private string m_sDebugFilePath = "";
        private bool m_bPassiveMode = true;

        /// <summary>
        /// Returns whether the ftp class is going to use its default mode by 
        /// using the ftp command "literal pasv" (the default is true)
        /// </summary>
        public bool PassiveMode
        {
            get { return m_bPassiveMode; }
            set { m_bPassiveMode = value; }
        }
        /// <summary>
        /// Returns the path of the file that is used to output debug logging information to
        /// </summary>
        public string DebugFilePath
        {
            get { return m_sDebugFilePath; }
            set { m_sDebugFilePath = value; }
        }
        /// <summary>
        /// Returns whether we are using debugging mode
        /// </summary>
        public bool UseDebugMode
        {
            get { return m_bUseDebugMode; }
            set { m_bUseDebugMode = value; }
        }
        /// <summary>
        /// Returns or sets the line that we need to find in order to signify the end of the list of files or folders retrieved
        /// </summary>
        public string FinalLineForGetList
        {
            get { return m_sFinalLineForGetList; }
            set { m_sFinalLineForGetList = value; }
        }
        /// <summary>
        /// Returns or sets the line that we need to find in order to signify the start of the list of files or folders retrieved
        /// </summary>
        public string StartLineForGetList
        {
            get { return m_sStartLineForGetList; }
            set { m_sStartLineForGetList = value; }
        }
		/// <summary>
		/// Gets the server name (does not contain the directory structure)
		/// </summary>
		public string FTPServer
		{
			get { return m_sFTPServer; }
			set { m_sFTPServer = value; }
		}
		/// <summary>
		/// Gets the user that is used to login to the ftp server
		/// </summary>
		public string FTPUser
		{
			get { return m_sFTPUser; }
			set { m_sFTPUser = value; }
		}
		/// <summary>
		/// Gets the password that is used to login to the ftp server
		/// </summary>
		public string FTPPassword
		{
			get { return m_sFTPPassword; }
			set { m_sFTPPassword = value; }
		}

		public WindowsFTP (string Host, string User, string Password)
		{
			m_sFTPServer = Host;
			m_sFTPUser = User;
			m_sFTPPassword = Password;
            // Create a default directory path for debug file logging if the ftp is ever used in debug mode
            // Note that this directory/file will only be used if UseDebugMode is set to true
            m_sDebugFilePath = Environment.CurrentDirectory + System.IO.Path.DirectorySeparatorChar + "FTPLogging" + System.IO.Path.DirectorySeparatorChar + "FTPDebugInformation.txt";
		}

        /// <summary>
        /// Tool that is used to write out debug information
        /// </summary>
        /// <param name="Header"></param>
        /// <param name="DebugInformation"></param>
        /// <param name="AppendTime"></param>
        private void WriteDebugInformation(string Header, string DebugInformation, bool AppendTime)
        {
            // Logging is skipped entirely when debug mode is off, so no logging directory is
            // created.
            if (!m_bUseDebugMode)
                return;
            // Ensure we have somewhere to write our debugging file to
            // Create one if not
            // Logging failures are swallowed so a log problem never aborts an ftp operation.
            try
            {
                string DebugDir = System.IO.Path.GetDirectoryName(m_sDebugFilePath);
                if (!string.IsNullOrEmpty(DebugDir) && !Directory.Exists(DebugDir))
                    System.IO.Directory.CreateDirectory(DebugDir);
                using (StreamWriter sw = new StreamWriter(m_sDebugFilePath, true))
                {
                    sw.WriteLine("");
                    sw.WriteLine("******************************************");
                    if (AppendTime)
                    {
                        sw.WriteLine(System.DateTime.Now.ToShortDateString() + " " + System.DateTime.Now.ToShortTimeString());
                        sw.WriteLine("");
                    }
                    sw.WriteLine(Header);
                    sw.WriteLine(DebugInformation);
                    sw.WriteLine("******************************************");
                    sw.WriteLine("");
                }
            }
            catch
            {
            }
        }
        private string EnsureFTPLoggingDirectoryExists()
        {
            string DebugDir;
            DebugDir = Environment.CurrentDirectory + System.IO.Path.DirectorySeparatorChar + "FTPLogging";
            if (!Directory.Exists(DebugDir))
                System.IO.Directory.CreateDirectory(DebugDir);
            return DebugDir;
        }

        /// <summary>
        /// Each value written into the ftp script must stay on its own line of the script
        /// </summary>
        private static string ScriptArgument(string Value)
        {
            // A line break would end the script line early and let the rest run as a separate ftp
            // command. A null value passes through unchanged.
            if (Value != null && Value.IndexOfAny(new char[] { '\r', '\n' }) >= 0)
                throw new ArgumentException("Line breaks are not allowed in ftp script arguments");
            return Value;
        }

		/// <summary>
		/// Builds a one-shot ftp script (login, optional debug, optional PASV, cd, command, quit),
		/// runs the console client on it, and returns its console output. It never throws for a
		/// failed run and returns "" instead.
		/// </summary>
		private string RunFTPCommand (string DirToChangeTo, string Command, string DirectoryOfContext, int WaitTimeMinutes, bool RetrieveFTPServerResponses)
		{
			string TempFileName = System.IO.Path.GetTempFileName ();

            // Build the script that will be used to run the ftp session
			StringBuilder sb = new StringBuilder ();
			sb.AppendLine ("user");
			sb.AppendLine (m_sFTPUser);
			// Record the offset before the password is appended. The debug log later uses it to
			// blank the password out of the script text.
			int Posn = sb.Length;
			sb.AppendLine (m_sFTPPassword);
            if (m_bUseDebugMode)
            {
                sb.AppendLine("debug");
            }
            // Change to literal pasv if in passive mode
            // Only needed when the ftp client/windows is not performing the pasv call
            if (m_bPassiveMode)
            {
                // Got a strange comment from a co-worker:
                //      Yes I've run into occassions where the batch file says "literal PASV", which explicitly sends
                //      the PASV command; whereas otherwise FTP uses PASV by default.  That's unfortunate because
                //      you end up with a really confusing error message that implies you're not logged in or not connected.
                // Therefore, if you are connecting to a firewall, and you cannot login and cannot read a directory 
                // listing, change m_bPassiveMode to false
                sb.AppendLine("LITERAL PASV");
            }
            // Every session first changes to the target directory. A cd failure is not checked
            // here, so the following command runs in whatever directory the server left.
            sb.AppendLine ("cd \"" + ScriptArgument(DirToChangeTo) + "\"");
			// Command is written unchecked and may hold several lines, e.g. a "bin"/"asc" mode
			// line followed by a transfer line. Callers must pass each embedded value through
			// ScriptArgument.
			sb.AppendLine (Command);
			sb.AppendLine ("quit");
			// The script is written before the StringBuilder is altered for logging, so the ftp
			// process receives the real password.
			System.IO.File.WriteAllText (TempFileName, sb.ToString (), Encoding.ASCII);

            // Remove the password from sb before writing out the StringBuilder to my Debug log so as to not
            // record the password of the connection I am making
            string DebugInfo = sb.Remove(Posn, m_sFTPPassword.Length).Insert(Posn, "pwd").ToString();
			// Run the command
			string Params = " -n";
            // RetrieveFTPServerResponses = false adds -v. Callers pass true only on their retry
            // pass, to capture output the first pass did not yield.
            if (!RetrieveFTPServerResponses)
                Params += " -v";
            Params += " -i";
            Params += " -s:\"" + TempFileName + "\" ";
			Params += m_sFTPServer;
			
            WriteDebugInformation("About to run!  ftp" + Params + " inside " + DirectoryOfContext, DebugInfo, true);
			
			RunShellCommand.RunShellCommand lCommand = new RunShellCommand.RunShellCommand ();
			string Results = "";
			try
			{
                // The wait is given in minutes and converted to milliseconds, e.g. 480 minutes
                // becomes 28,800,000 ms.
                Results = lCommand.Run ("ftp", Params, "", DirectoryOfContext, WaitTimeMinutes * 1000 * 60);
                WriteDebugInformation("SUCCESS!  ftp" + Params + " inside " + DirectoryOfContext, Results, true);
			}
			catch (System.Exception ex)
			{
                WriteDebugInformation("ERROR!!!!  ftp" + Params + " inside " + DirectoryOfContext, ex.ToString(), true);
                // Any failure of the process leaves Results empty, so every caller sees no success
                // marker and treats the run as failed rather than catching an exception.
                Results = "";
			}
			try
			{
				// The temp script holds the password in plain text, so it is removed after every
				// run. A failed delete is ignored so it cannot mask the result.
				System.IO.File.Delete (TempFileName);
			}
			catch
			{
			}
			return Results;
		}
		/// <summary>
		/// Returns true if it is able to delete a file on the ftp server
		/// </summary>
		/// <param name="RemoteDirectory"></param>
		/// <param name="RemoteFile"></param>
		/// <returns></returns>
		public bool DeleteRemoteFile (string RemoteDirectory, string RemoteFile)
		{
			string Command = "delete \"" + ScriptArgument(RemoteFile) + "\"";
			string Results = RunFTPCommand (RemoteDirectory, Command, Environment.CurrentDirectory, 30, false);
            if (Results.ToLower().Contains("deleted success"))
				return true;
			return false;
		}


		/// <summary>
		/// This version of DownloadFile uses the ftp console command to run the ftp process
		/// </summary>
		/// <param name="RemoteDirectory"></param>
		/// <param name="LocalDirectory"></param>
		/// <param name="RemoteFile"></param>
		/// <param name="LocalFile"></param>
		/// <returns></returns>
		public string DownloadFile (string RemoteDirectory, string LocalDirectory, string RemoteFile, string LocalFile)
		{
			return DownloadFile(RemoteDirectory, LocalDirectory, RemoteFile, LocalFile, false);
			
		}
		public string DownloadFile(string RemoteDirectory, string LocalDirectory, string RemoteFile, string LocalFile, bool VerifyFileSize)
		{
		    // -1 stays in place when verification is off. When it is on, the size is fetched
		    // before downloading so the comparison uses the server's size.
		    long RemoteFileSize = -1;
            if (VerifyFileSize)
                RemoteFileSize = this.GetFileSize(RemoteDirectory, RemoteFile);
		    
            if (!Directory.Exists (LocalDirectory))
  			    Directory.CreateDirectory (LocalDirectory);
		    if (!LocalDirectory.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
			    LocalDirectory += System.IO.Path.DirectorySeparatorChar.ToString();
            string Command = "";
            // The transfer mode is chosen from the remote name. Binary files fetched in ASCII mode
            // could get line endings rewritten, which would change their size.
            if (FileUtilities.IsFileBinary (RemoteFile))
                Command = "bin" + Environment.NewLine + "get \"" + ScriptArgument(RemoteFile) + "\" \"" + ScriptArgument(LocalDirectory + LocalFile) + "\"";
            else
                Command = "asc" + Environment.NewLine + "get \"" + ScriptArgument(RemoteFile) + "\" \"" + ScriptArgument(LocalDirectory + LocalFile) + "\"";
            bool RetrieveAllOutput = false;
            string Results = RunFTPCommand (RemoteDirectory, Command, Environment.CurrentDirectory, 480, RetrieveAllOutput);

            // With verification on, success is judged only by the local size matching the remote
            // size, and the console text is ignored. A mismatch or a missing file throws instead
            // of returning text.
            if (VerifyFileSize)
            {
                FileInfo fi = new FileInfo(LocalDirectory + LocalFile);
                if (!fi.Exists)
                    throw new ApplicationException("The local file " + LocalDirectory + LocalFile + " does not exist.  Therefore, the size cannot be obtained for comparison");
                if (RemoteFileSize != fi.Length)
                    throw new ApplicationException("The size of the local file " + LocalDirectory + LocalFile + " [" + fi.Length.ToString() + "] does not match the size of the file " + RemoteDirectory + RemoteFile + " found on the server [" + RemoteFileSize.ToString() + "]");
                return string.Empty;
            }
            // An empty string means success. Otherwise the raw console output is returned for the
            // caller to inspect.
            string ForCompare = Results.ToLower();
            if (ForCompare.Contains(m_sTransferOkayOnDownload) || ForCompare.Contains(m_sTransferOkayOnDownload2))
                return string.Empty;
            else
                return Results;
		}
        public bool DownloadAllFilesInDirectory(string RemoteDirectory, string LocalDirectory, string RemoteFileMask, bool BinaryMode)
        {
            if (!Directory.Exists(LocalDirectory))
                Directory.CreateDirectory(LocalDirectory);
            if (!LocalDirectory.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
                LocalDirectory += System.IO.Path.DirectorySeparatorChar.ToString();

            // An empty mask becomes "*", fetching every file in the remote directory. The mask is
            // written unquoted so the client can expand wildcards.
            if (string.IsNullOrEmpty(RemoteFileMask))
                RemoteFileMask = "*";
            string Command = "";
            if (BinaryMode)
                Command = "bin" + Environment.NewLine + "mget " + ScriptArgument(RemoteFileMask);
            else
                Command = "asc" + Environment.NewLine + "mget " + ScriptArgument(RemoteFileMask);
            // The local directory is used as the working directory because mget writes into the
            // ftp process's current directory.
            string Results = RunFTPCommand(RemoteDirectory, Command, LocalDirectory, 24*60, false);
            string ForCompare = Results.ToLower();
            if (ForCompare.Contains(m_sTransferOkayOnDownload) || ForCompare.Contains(m_sTransferOkayOnDownload2))
                return true;
            else
                return false;
        }

		public bool UploadFile (string RemoteDirectory, string LocalDirectory, string RemoteFile, string LocalFile)
		{
		    if (!LocalDirectory.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
			    LocalDirectory += System.IO.Path.DirectorySeparatorChar.ToString();
            // A missing local file returns false without starting an ftp session.
            if (!File.Exists(LocalDirectory + LocalFile))
                return false; 
            string Command = "";
            if (FileUtilities.IsFileBinary (LocalFile))
                Command = "bin" + Environment.NewLine + "put \"" + ScriptArgument(LocalDirectory + LocalFile) + "\" \"" + ScriptArgument(RemoteFile) + "\"";
            else
                Command = "asc" + Environment.NewLine + "put \"" + ScriptArgument(LocalDirectory + LocalFile) + "\" \"" + ScriptArgument(RemoteFile) + "\"";
			bool RetrieveAllOutput = false;
			// The first attempt has a 480-minute limit. On failure the upload runs in full
			// again with output captured and a 480-minute limit.
			string Results = RunFTPCommand (RemoteDirectory, Command, Environment.CurrentDirectory, 480, RetrieveAllOutput);
            string ForCompare = Results.ToLower();
            if (ForCompare.Contains(m_sTransferOkayOnDownload) || ForCompare.Contains(m_sTransferOkayOnDownload2))
                return true;
            // Try again, this time retrieving all of the information from the command
			RetrieveAllOutput = true;
			Results = RunFTPCommand (RemoteDirectory, Command, Environment.CurrentDirectory, 480, RetrieveAllOutput);
            ForCompare = Results.ToLower();
            if (ForCompare.Contains(m_sTransferOkayOnDownload) || ForCompare.Contains(m_sTransferOkayOnDownload2))
                return true;
            return false;
		}
		public void CreateDirectory (string RemoteDirectory, string DirectoryToCreate)
		{
			string Command = "mkdir \"" + ScriptArgument(DirectoryToCreate) + "\"";
			RunFTPCommand (RemoteDirectory, Command, Environment.CurrentDirectory, 2, false);
		}

		public bool ValidateLogin ()
		{
			bool ValidLogin = true;
			// Success is assumed unless one of these exact, case-sensitive phrases appears, so an
			// empty result, for example a process failure, still counts as a valid login.
			string Results = RunFTPCommand (".", "dir", Environment.CurrentDirectory, 10, false);
			// Validate all of the results of this listing
			if (Results.Contains ("Login failed") || Results.Contains ("Unknown host")
			    || Results.Contains ("Connection closed by remote host"))
				ValidLogin = false;
			return ValidLogin;
		}
		
		public List<string> GetFolderList (string DirectoryToGetFoldersFor, string mask)
		{
			List<string> Retval = new List<string>();
			string Command = "dir";
			if (!string.IsNullOrEmpty (mask))
				Command += " " + ScriptArgument(mask);
			string Results = RunFTPCommand (DirectoryToGetFoldersFor, Command, Environment.CurrentDirectory, 10, false);
			// Validate all of the results of this listing
			string [] Lines = Results.Split (new string [] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
			bool FoundStartOfList = false;
			string FolderName;
			foreach (string PackedLine in Lines)
			{
				string Line = PackedLine.Replace ("\r", "").Replace ("\n", "");
                // The not-found check runs on every line, including lines before the listing
                // starts, so a "Directory not found" reply anywhere throws.
                if (Line.ToLower().Contains(m_sDirectoryNotFound))
                    throw new ApplicationException("Directory not found on ftp server");
                // Stop processing when we encounter the last line of the file list
                if (IsFinalLineForList(Line))
                    break;
                // If we have found the start of the file printout, start parsing lines into filenames
                if (IsStartLineForList(Line))
                    FoundStartOfList = true;
                else if (FoundStartOfList)
				{
					FolderName = FTPShared.GetFileOrFolderName<string>(Line, FTPObjectType.Folder,
						new FTPShared.ProcessLine<string>(FTPShared.ProcessFileOrFolderName), false);
					if (!string.IsNullOrEmpty(FolderName))
						Retval.Add (FolderName);
				}
			}
			return Retval;
		}
        public List<string> GetFileList(string DirectoryToGetFilesFor, string mask)
        {
            List<string> Retval = new List<string>();
            string Command = "dir";
            if (!string.IsNullOrEmpty(mask))
                Command += " " + ScriptArgument(mask);
            string Results = RunFTPCommand(DirectoryToGetFilesFor, Command, Environment.CurrentDirectory, 10, false);
            // Validate all of the results of this listing
            string[] Lines = Results.Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
            bool FoundStartOfList = false;
            string FolderName;
            foreach (string PackedLine in Lines)
            {
                string Line = PackedLine.Replace("\r", "").Replace("\n", "");
                if (Line.ToLower().Contains(m_sDirectoryNotFound))
                    throw new ApplicationException("Directory not found on ftp server");
                // Stop processing when we encounter the last line of the file list
                if (IsFinalLineForList(Line))
                    break;
                // If we have found the start of the file printout, start parsing lines into filenames
                if (IsStartLineForList(Line))
                    FoundStartOfList = true;
                else if (FoundStartOfList)
                {
                    FolderName = FTPShared.GetFileOrFolderName<string>(Line, FTPObjectType.File,
                        new FTPShared.ProcessLine<string>(FTPShared.ProcessFileOrFolderName), false);
                    if (!string.IsNullOrEmpty(FolderName))
                        Retval.Add(FolderName);
                }
            }
            return Retval;
        }

        public List<KeyValuePair<string, DateTime>> GetFileListWithModifiedDate(string DirectoryToGetFilesFor, string mask)
        {
            List<KeyValuePair<string, DateTime>> Retval = new List<KeyValuePair<string, DateTime>>();
            string Command = "dir";
            if (!string.IsNullOrEmpty(mask))
                Command += " " + ScriptArgument(mask);
            string Results = RunFTPCommand(DirectoryToGetFilesFor, Command, Environment.CurrentDirectory, 10, false);
            // Validate all of the results of this listing
            string[] Lines = Results.Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
            bool FoundStartOfList = false;
            FTPFileCouplet FileCouplet;
            foreach (string PackedLine in Lines)
            {
                string Line = PackedLine.Replace("\r", "").Replace("\n", "");
                if (Line.ToLower().Contains(m_sDirectoryNotFound))
                    throw new ApplicationException("Directory not found on ftp server");
                // Stop processing when we encounter the last line of the file list
                if (IsFinalLineForList(Line))
                    break;
                // If we have found the start of the file printout, start parsing lines into filenames
                if (IsStartLineForList(Line))
                    FoundStartOfList = true;
                else if (FoundStartOfList)
                {
                    FileCouplet = FTPShared.GetFileOrFolderName<FTPFileCouplet>(Line, FTPObjectType.File,
                        new FTPShared.ProcessLine<FTPFileCouplet>(FTPShared.ProcessFileNameAndSizeAndModifiedDate), false);
                    if (FileCouplet != null)
                        Retval.Add(new KeyValuePair<string, DateTime>(FileCouplet.FileName, FileCouplet.FileModifiedDate));
                }
            }
            return Retval;
        }
        private bool IsStartLineForList(string Text)
        {
            Text = Text.ToLower();
            // Reply code 150 opens the data channel. "---> list" is the client's echo of the LIST
            // command in debug mode.
            if (Text.Contains(m_sStartLineForGetList) || Text.StartsWith("150") || Text.Contains("---> list"))
                return true;
            else
                return false;
        }
        private bool IsFinalLineForList(string Text)
        {
            Text = Text.ToLower();
            // Reply code 226 closes the transfer. "---> quit" catches sessions where no listing
            // completed, so parsing stops at the end of the script.
            if (Text.Contains(m_sFinalLineForGetList) || Text.StartsWith("226") || Text.Contains("---> quit"))
                return true;
            else
                return false;
        }

        public List<FTPFileCouplet> GetFileListWithSizes(string DirectoryToGetFilesFor, string mask)
        {
            List<FTPFileCouplet> Retval = new List<FTPFileCouplet>();
            string Command = "dir";
            if (!string.IsNullOrEmpty(mask))
                Command += " " + ScriptArgument(mask);
            string Results = RunFTPCommand(DirectoryToGetFilesFor, Command, Environment.CurrentDirectory, 10, false);
            // Validate all of the results of this listing
            string[] Lines = Results.Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
            bool FoundStartOfList = false;
            FTPFileCouplet FileCouplet;
            foreach (string PackedLine in Lines)
            {
                string Line = PackedLine.Replace("\r", "").Replace("\n", "");
                if (Line.ToLower().Contains(m_sDirectoryNotFound))
                    throw new ApplicationException("Directory not found on ftp server");
                // Stop processing when we encounter the last line of the file list
                if (IsFinalLineForList(Line))
                    break;
                // If we have found the start of the file printout, start parsing lines into filenames
                if (IsStartLineForList(Line))
                    FoundStartOfList = true;
                else if (FoundStartOfList)
                {
                    FileCouplet = FTPShared.GetFileOrFolderName<FTPFileCouplet>(Line, FTPObjectType.File,
                        new FTPShared.ProcessLine<FTPFileCouplet>(FTPShared.ProcessFileNameAndSizeAndModifiedDate), false);
                    if (FileCouplet != null)
                        Retval.Add(FileCouplet);
                }
            }
            return Retval;
        }
        ///<summary>
        /// How this algorithm works:
        ///     Ask the server for the modified date through the ftp client with "quote MDTM".
        ///     If no date was returned, try it again, this time retrieving all of the server responses.
        ///     
        ///     If that also failed, ask the ftp server directly for the date-time stamp.
        /// </summary>
        /// <param name="DirectoryThatContainsFile"></param>
        /// <param name="FileName"></param>
        /// <returns></returns>
        public DateTime? GetDateTimeStamp(string DirectoryThatContainsFile, string FileName)
        {
            // Pass 0 runs without capturing server replies. Pass 1 captures them. Only if both
            // passes fail does it fall through to FtpWebRequest.
            for (int i = 0; i <= 1; i++)
            {
                string Command = "quote MDTM \"" + ScriptArgument(FileName) + "\"";
                string Results = RunFTPCommand(DirectoryThatContainsFile, Command, Environment.CurrentDirectory, 10,
                    i == 1 ? true : false);
                // Validate all of the results of this listing
                string[] Lines = Results.Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string Line in Lines)
                {
                    // A 213 reply carries the time as "213 yyyyMMddHHmmss", e.g. "213
                    // 20200131120000"; Substring(4) skips the code and space. AssumeUniversal
                    // treats the value as UTC and returns it converted to local time.
                    if (Line.StartsWith(213.ToString()))
                    {
                        DateTime dtResult;
                        if (DateTime.TryParseExact(Line.Substring(4).TrimEnd('\r'),
                            "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture, 
                            System.Globalization.DateTimeStyles.AssumeUniversal,
                            out dtResult))
                        {
                            return dtResult;
                        }
                    }
                }
            }
            // Ask the ftp server directly for the modified date
            FtpWebRequest reqFTP;
            // The fallback throws on any failure (WebException) instead of returning null, so a
            // null result never comes from this method.
            reqFTP = (FtpWebRequest)FtpWebRequest.Create("ftp://" + this.FTPServer + "/" + DirectoryThatContainsFile +
                          "/" + FileName);
            reqFTP.Method = WebRequestMethods.Ftp.GetDateTimestamp;
            reqFTP.Credentials = new NetworkCredential(this.FTPUser, this.FTPPassword);
            FtpWebResponse response = (FtpWebResponse)reqFTP.GetResponse();
            DateTime lastModified = response.LastModified;
            response.Close();
            return lastModified;
        }
        /// <summary>
        /// Hate this wasted enumeration, but it is the only way to get the file size until the method is made available
        /// in the core .NET assemblies
        /// </summary>
        /// <param name="DirectoryThatContainsFile"></param>
        /// <param name="FileName"></param>
        /// <returns></returns>
        public long GetFileSize(string DirectoryThatContainsFile, string FileName)
        {
            bool RetrieveAllOutput;
            for (int i=0; i <= 1; i++)
            {
                string Command = "literal size \"" + ScriptArgument(FileName) + "\"";
                RetrieveAllOutput = i == 1? true: false;
                string Results = RunFTPCommand(DirectoryThatContainsFile, Command, Environment.CurrentDirectory, 10, RetrieveAllOutput);
                // Validate all of the results of this listing
                string[] Lines = Results.Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string PackedLine in Lines)
                {
                    string Line = PackedLine.Replace("\r", "").Replace("\n", "");
                    if (Line.ToLower().Contains(m_sDirectoryNotFound))
                        throw new ApplicationException("Directory not found on ftp server");
                
                    // "literal size" replies "213 <bytes>", e.g. "213 1048576" gives 1048576. The
                    // value is parsed without TryParse, so a non-numeric tail throws
                    // FormatException.
                    if (Line.ToLower().Trim().StartsWith("213 "))
                        return System.Convert.ToInt64(Line.Substring(4));
                }
            }

            FtpWebRequest reqFTP;
            // The fallback uses the framework's FTP client with the same credentials. It throws on
            // failure, and ContentLength may be -1 if the server sends no size.
            reqFTP = (FtpWebRequest)FtpWebRequest.Create("ftp://" + this.FTPServer + "/" + DirectoryThatContainsFile +
                          "/" + FileName);
            reqFTP.Method = WebRequestMethods.Ftp.GetFileSize;
            reqFTP.Credentials = new NetworkCredential(this.FTPUser, this.FTPPassword);
            FtpWebResponse response = (FtpWebResponse)reqFTP.GetResponse();
            long retval = response.ContentLength;
            response.Close();
            return retval;
        }
    }

    enum FTPObjectType
	{
		File,
		Folder
	}
}
