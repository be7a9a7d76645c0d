using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace ZALDETIA.EvlaRa
{
    /// <summary>
    /// File Transfer Protocol (FTP) is a commonly used protocol for exchanging files
    /// over TCP/IP connections. An FTP client can interact with a Windows FTP
    /// Server using the commands indicated in the RFC.
    /// </summary>
    public class FileTransferProtocol
    {
        private const string CONNECTION_ALREADY_OPEN = "125";
        private const string TRANSFER_OKAY = "226";

        private const string CONNECTION_ACCEPTED = "150";
        private const string CHANGE_DIRECTORY_SUCCESSFUL = "250";
        private const string ENTERING_PASSIVE_MODE = "227";
        private const string TYPE_SET_SUCCESSFUL = "200";
        /// <summary>
        /// This is matched against reply text, not a code, so it depends on the server's wording.
        /// </summary>
        private const string REST_SUPPORTED = "rest supported";
        /// <summary>
        /// This has the same value as TRANSFER_OKAY, so tests on either constant match the same
        /// replies.
        /// </summary>
        private const string REQUESTED_FILE_ACTION_OK = "226";
        private const string FILE_ACTION_PENDING_FURTHER_INFO = "350";
        private const string FILE_EXISTS_READY_FOR_DESTINATION_NAME = "file exists, ready for destination name";
        /// <summary>
        /// The delete and rename constants share "250" with CHANGE_DIRECTORY_SUCCESSFUL.
        /// </summary>
        private const string FILE_DELETED_SUCCESSFULLY = "250";
        private const string FILE_RENAMED_SUCCESSFULLY = "250";
        private const string PATHNAME_CREATED = "257";
        private const int SIZE_RESPONSE_CODE = 213;
        private const int LOGIN_RESPONSE_CODE = 220;
        private const int USER_LOGGED_IN_RESPONSE_CODE = 230;
        private const int USER_NAME_OKAY_NEED_PASSWORD_RESPONSE_CODE = 331;

        /// <summary>
        /// This sets the buffer size for every socket read and every upload chunk. ReadLine treats
        /// a full buffer as a sign that more reply data may follow.
        /// </summary>
        private static int BLOCK_SIZE = 512;

        public const int MESSAGE_RECEIVE_TIMEOUT_SECONDS = 60;
        public const int MESSAGE_SEND_TIMEOUT_SECONDS = 60;

        // default information is used for your typical FTP Service installation
        // on your local machine.

        // Remote Host Name
        private string m_sRemoteHost;
        // Remote host path negotiated by CWD commands
        private string m_sRemotePath;
        // Remote user name - defaulted to anonymous login, most common for FTP
        private string m_sRemoteUser;
        // Remote user password
        private string m_sRemotePassword;
        // Remote server port
        private int m_iRemotePort;
        // Bytes transfered in the last data connection
        private int m_iBytes;

        private Socket m_oClientSocket;
        // Debugging mode flag
        private bool m_bDebugMode;
        // If the user is already logged in flag
        private bool m_bIsLoggedIn;
        
        // Return value of the server response code
        private int m_iReturnValue;
        // Server response
        private string m_sReply;
        // Server response message
        private string m_sMessage;

        // The logging file
        private string m_sLoggingFile;

        // Flag to indicate if logging is enabled.
        private bool m_bIsLogging;

        // The number of seconds to wait on a receive message before timing out
        private int m_iMessageReceiveTimeoutSeconds;

        // The number of seconds to wait on a send message before timing out
        private int m_iMessageSendTimeoutSeconds;

        // The entire message 
        private string[] m_sFullMessage;

        // Data stream
        private byte[] m_oBuffer;

        // Binary mode flag
        private bool m_bBinaryMode;

        private System.Text.Encoding ASCII = System.Text.Encoding.ASCII;

        /// <summary>
        /// Default Constructor.  Intializes everything to the values needed
        /// for your typical File Transfer Protocol Service.  This means that remoteHost
        /// is localhost, remotePath is ".", remoteUser is "anonymous", remotePassword
        /// is "hack", the remotePort is 21, and debug mode is false.
        /// </summary>
        public FileTransferProtocol()
        {
            // Initialization ( we are using the local machine to test against )
            m_sRemoteHost = "localhost";
            m_sRemotePath = ".";
            m_sRemoteUser = "anonymous";
            m_sRemotePassword = "hack";
            m_iRemotePort = 21;
            m_bDebugMode = false;
            m_bIsLoggedIn = false;

            m_bBinaryMode = false;

            // The same 512-byte buffer is shared by control replies and data transfers, so this
            // class cannot run two operations at once.
            m_oBuffer = new byte[BLOCK_SIZE];

            m_bIsLogging = true;

            // The log folder FTPLogging sits next to this assembly and is created in the
            // constructor, so building an instance needs write access there.
            m_sLoggingFile = typeof(FileTransferProtocol).Assembly.Location;
            // The folder is cut at the last backslash, which assumes a Windows path.
            m_sLoggingFile = m_sLoggingFile.Substring(0, m_sLoggingFile.LastIndexOf("\\"));

            DirectoryInfo oDir = new DirectoryInfo(m_sLoggingFile + @"\FTPLogging");
            if(!oDir.Exists)
            {
                oDir.Create();
            }

            m_sLoggingFile = oDir.FullName + @"\FTPDebugTraceLog.log";

            // The properties are used instead of the fields, so the starting values are also
            // written to the trace log.
            this.MessageReceiveTimeoutSeconds = FileTransferProtocol.MESSAGE_RECEIVE_TIMEOUT_SECONDS;
            this.MessageSendTimeoutSeconds = FileTransferProtocol.MESSAGE_SEND_TIMEOUT_SECONDS;
        }

        public int MessageReceiveTimeoutSeconds
        {
            get
            {
                return m_iMessageReceiveTimeoutSeconds;
            }
            set
            {
                m_iMessageReceiveTimeoutSeconds = value;
                LogInfo("set_MessageReceiveTimeoutSeconds: " + m_iMessageReceiveTimeoutSeconds.ToString());
            }
        }

        public int MessageSendTimeoutSeconds
        {
            get
            {
                return m_iMessageSendTimeoutSeconds;
            }
            set
            {
                m_iMessageSendTimeoutSeconds = value;
                LogInfo("set_MessageSendTimeoutSeconds: " + m_iMessageSendTimeoutSeconds.ToString());
            }
        }

        /// <summary>
        /// Used to access the property which enables or disables the use of
        /// logging for debugging and analysis purposes.
        /// </summary>
        public bool IsLogging
        {
            get
            {
                return m_bIsLogging;
            }
            set
            {
                m_bIsLogging = value;
            }
        }

        /// <summary>
        /// Used to access the property which sets the file that contains the logged information.
        /// </summary>
        public string LoggingFile
        {
            get
            {
                return m_sLoggingFile;
            }
            set
            {
                m_sLoggingFile = value;
            }
        }

        /// <summary>
        /// Used to access the property which indicates whether or not binary protocol
        /// will be used to transfer data.
        /// </summary>
        public bool BinaryMode
        {
            get
            {
                return m_bBinaryMode;
            }
            set
            {
                m_bBinaryMode = value;
            }
        }

        /// <summary>
        /// Used to access the property which sets the remote host.
        /// </summary>
        public string RemoteHost
        {
            get
            {
                return m_sRemoteHost;
            }

            set
            {
                m_sRemoteHost = value;
            }
        }

        /// <summary>
        /// Used to access the property which sets the port for the remote host.
        /// </summary>
        public int RemotePort
        {
            get
            {
                return m_iRemotePort;
            }

            set
            {
                m_iRemotePort = value;
            }
        }

        /// <summary>
        /// Used to access the property which tells you what the remote path is or 
        /// allows you to set the remote path.
        /// </summary>
        public string RemotePath
        {
            get
            {
                return m_sRemotePath;
            }
            set
            {
                m_sRemotePath = value;
            }
        }

        /// <summary>
        /// Used to access the property which tells you what the remote user is or
        /// allows you to set the remote user.
        /// </summary>
        public string RemoteUser
        {
            get
            {
                return m_sRemoteUser;
            }

            set
            {
                m_sRemoteUser = value;
            }
        }

        /// <summary>
        /// Used to access the property which sets the password for the remote user.
        /// </summary>
        public string RemotePassword
        {
            get
            {
                return m_sRemotePassword;
            }
            set
            {
                m_sRemotePassword = value;
            }
        }

        /// <summary>
        /// Used to access the property which toggles debug mode.  True means to write all
        /// commands and actions out to the console.
        /// </summary>
        public bool DebugMode
        {
            get
            {
                return m_bDebugMode;
            }
            set
            {
                m_bDebugMode = value;
            }
        }

        /// <summary>
        /// Used to access the property which indicates whether or not the current user is
        /// logged on to the remote server.
        /// </summary>
        public bool IsLoggedIn
        {
            get
            {
                return m_bIsLoggedIn;
            }
        }

        /// <summary>
        /// Used to delete the logging file in the event that you have multiple runs
        /// through the program, but you don't want data to accumulate in the logging
        /// file.
        /// </summary>
        public void DeleteLoggingFile()
        {
            if (File.Exists(m_sLoggingFile))
            {
                File.SetAttributes(m_sLoggingFile, FileAttributes.Normal);
                File.Delete(m_sLoggingFile);
            }
        }

        /// <summary>
        /// A simple logging function that appends the information
        /// that is input straight to the logging file.
        /// </summary>
        /// <param name="Info">Information to write into the log file</param>
        private void LogInfo(string Info)
        {
            LogInfo(Info, false);
        }
        /// <summary>
        /// Another version of log info that allows the user to indicate whether or
        /// not the time should be included as well.  
        /// </summary>
        /// <param name="Info">Info to write to the log file.</param>
        /// <param name="IncludeTime">Indication of whether or not to include the time in the log info.</param>
        private void LogInfo(string Info, bool IncludeTime)
        {
            if (!m_bIsLogging)
            {
                return;
            }
            TextWriter sw = null;
            try
            {
                // The log file is opened for each line in append mode, so nothing stays locked
                // between calls. Write failures are ignored so that logging cannot break a
                // transfer.
                sw = new StreamWriter(m_sLoggingFile, true);
                if (IncludeTime)
                {
                    sw.WriteLine("----- " + DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToShortTimeString() + " -----");
                }
                sw.WriteLine(Info);
            }
            catch
            {
            }
            finally
            {
                if (sw != null)
                {
                    sw.Flush();
                    sw.Close();
                    sw.Dispose();
                }
            }
        }

        /// <summary>
        /// Creates an error message that contains all of the messages from the last
        /// command.
        /// </summary>
        /// <param name="Leader">Leading error message to any additional messages from the
        /// last FTP command.</param>
        /// <returns>An error message (multi-line if there are multiple lines of messages, 
        /// that was retrieved on the last FTP command.</returns>
        private string GetErrorMessage(string Leader)
        {
            string sRetVal = "";
            // A null leader is treated as empty. m_sFullMessage must be set by an earlier read, or
            // the foreach throws NullReferenceException.
            if (Leader == null)
            {
                Leader = "";
            }
            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    sRetVal = sRetVal + s + "\r\n";
                }
            }
            sRetVal = Leader + "  Messages received: " + sRetVal;
            return sRetVal;
        }

        /// <summary>
        /// Enables the user to request a list of files from the remote server.
        /// </summary>
        /// <param name="mask">A command line mask that can be used to target certain files.</param>
        /// <returns>An array list containing all of the file names.</returns>
        public List<String> GetFileList(string mask)
        {
            LogInfo("GetFileList(): Mask: " + mask);

            if (!IsLoggedIn)
            {
                this.Login();
            }

            Socket socketData = null;
            bool bConnectionOkay = false;
            bool bTransferOkay = false;
            string[] sRawFileData;
            string sCommand;

            try
            {
                socketData = this.CreateDataSocket();

                // May also use NLST
                // NLST - Name list (a list of names of files with no other information).

                if (!String.IsNullOrEmpty(mask) && mask.Length > 0)
                {
                    sCommand = "LIST " + mask;
                }
                else
                {
                    sCommand = "LIST";
                }

                this.SendCommand(sCommand);

                // SendCommand reads only one final reply, normally the 150 or 125. The 226 is
                // usually read later, after the data socket closes. It can also arrive in the same
                // packet, and then it is already seen here.
                foreach (String s in this.m_sFullMessage)
                {
                    if (!string.IsNullOrEmpty(s))
                    {
                        // All these checks use Contains on the lowercased reply lines. Any line
                        // that contains "226", including text that happens to contain it, is taken
                        // as a completed transfer. The other status codes in this class are
                        // matched the same way.
                        if (s.ToLower().Contains(TRANSFER_OKAY))
                        {
                            bTransferOkay = true;
                        }
                        if ((s.ToLower().Contains(CONNECTION_ALREADY_OPEN)) || (s.ToLower().Contains(FileTransferProtocol.CONNECTION_ACCEPTED)))
                        {
                            bConnectionOkay = true;
                        }
                    }
                }

                if (!bConnectionOkay)
                {
                    string sErrorMessage = this.GetErrorMessage("Error in GetFileList after LIST.  We were expecting to see a data connection okay message.");
                    this.LogInfo(sErrorMessage);
                    throw new System.IO.IOException(sErrorMessage);
                }

                m_sMessage = "";
                int iBytes = this.m_oBuffer.Length;
                SocketError oSocketError;

                // Get the file list and fill the given list view with the information
                while (true)
                {
                    this.m_iBytes = socketData.Receive(this.m_oBuffer, 0, iBytes, SocketFlags.None, out oSocketError);
                
                    if (oSocketError != SocketError.Success)
                    {
                        string sSocketError = "An error occurred in GetFileList() when trying to read data off of the data socket: " + oSocketError.ToString();
                        this.LogInfo(sSocketError);
                        throw new System.IO.IOException(sSocketError);
                    }
                    if (m_iBytes == 0)
                    {
                        break;
                    }
                    m_sMessage = m_sMessage + ASCII.GetString(m_oBuffer, 0, m_iBytes);
                }
                sRawFileData = m_sMessage.Split(('\n'));
            }
            finally
            {
                if (socketData != null)
                {
                    socketData.Close();
                }
            }

            // If the 226 was not part of the first reply, read it now from the control connection.
            // Skipping this would leave the 226 waiting, and the next command would read it as its
            // own reply.
            if (!bTransferOkay)
            {
                this.ReadReply();
                foreach (String s in m_sFullMessage)
                {
                    if (!string.IsNullOrEmpty(s))
                    {
                        if (s.ToLower().Contains(TRANSFER_OKAY))
                        {
                            bTransferOkay = true;
                        }
                    }
                }
            }
            if (!bTransferOkay)
            {
                string sErrorMessage = this.GetErrorMessage("Error in GetFileList after acquiring the data.  We were expecting a transfer okay message that we didn't receive.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }

            // Now that data has been acquired, lets split up the names so we just get the name
            // from a raw reading such as
            // "-rw-r--r-- 1 ftp ftp 1787 Apr 20 12:53 ASPErrorLog090801-106.txt".

            string[] months = { "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };
            List<String> oFileNameList = new List<String>();
            // For each of the lines received from the FTP server
            foreach (String s in sRawFileData)
            {
                // If the line is a file (no 'd' at the start)
                if ((s.Length > 0) && (s[0] != 'd'))
                {
                    int iIndex = -1;
                    int iMonthNumber = 0;
                    string sMonth = "";
                    // Find the location of the first occurrence of a three character month
                    // (starting at the first month and working our way up to the last month)
                    // The concern here is that the pattern could be part of the part
                    // of the file name if we don't find it as the right month indicator
                    while ((iIndex == -1) && (iMonthNumber < months.Length))
                    {   
                        sMonth = " " + months[iMonthNumber] + " ";
                        iIndex = s.IndexOf(sMonth);
                        iMonthNumber++;
                    }

                    // If we hit anywhere in the month locating code
                    if (iIndex != -1)
                    {
                        string sFile = "";

                        if (s.Length > 14)
                        {
                            // The date field " Mmm dd hh:mm " is 14 characters long counting from
                            // the space before the month, so the name starts at iIndex + 14. For
                            // "... 1787 Apr 20 12:53 a.txt" that is "a.txt". A year-style date
                            // such as " Apr 20  2009 " is 14 characters too. The Length > 14 test
                            // checks the whole line, not iIndex + 14, so a short line can make
                            // Substring throw.
                            sFile = s.Substring(iIndex + 14);
                        }

                        // If there is indeed a file to work with, lets pull out just the file
                        if ((sFile != null) && (sFile.Length > 0) && (sFile != "\r"))
                        {
                            // Remove the ending "\r" which we don't need and could be
                            // confusing if we're sorting based on names.
                            if (sFile.EndsWith("\r"))
                            {
                                oFileNameList.Add(sFile.Substring(0, sFile.Length - 1));
                            }
                            else
                            {
                                oFileNameList.Add(sFile);
                            }
                        }
                    }
                }
            }

            return oFileNameList;
        }

        /// <summary>
        /// Enables the user to request a list of files from the remote server along
        /// with file sizes.  This can also be used to verify that a file's size matches
        /// the File Size.  This can also be used to get a list of names and sizes for a
        /// target mask.
        /// </summary>
        /// <param name="mask">A command line mask that can be used to target certain files.</param>
        /// <returns>An array list containing all of the file names.</returns>
        public List<FTPFileCouplet> GetFileListWithSizes(string mask)
        {
            LogInfo("GetFileListWithSizes(): Mask: " + mask);

            if (!IsLoggedIn)
            {
                this.Login();
            }

            Socket socketData = null;
            bool bConnectionOkay = false;
            bool bTransferOkay = false;
            string[] sRawFileData;
            string sCommand;

            try
            {
                socketData = this.CreateDataSocket();

                // May also use NLST
                // NLST - Name list (a list of names of files with no other information).

                if (!String.IsNullOrEmpty(mask) && mask.Length > 0)
                {
                    sCommand = "LIST " + mask;
                }
                else
                {
                    sCommand = "LIST";
                }

                this.SendCommand(sCommand);

                foreach (String s in this.m_sFullMessage)
                {
                    if (!string.IsNullOrEmpty(s))
                    {
                        if (s.ToLower().Contains(TRANSFER_OKAY))
                        {
                            bTransferOkay = true;
                        }
                        if ((s.ToLower().Contains(CONNECTION_ALREADY_OPEN)) || (s.ToLower().Contains(FileTransferProtocol.CONNECTION_ACCEPTED)))
                        {
                            bConnectionOkay = true;
                        }
                    }
                }

                if (!bConnectionOkay)
                {
                    string sErrorMessage = this.GetErrorMessage("Error in GetFileListWithSizes after LIST.  We were expecting to see a data connection okay message.");
                    this.LogInfo(sErrorMessage);
                    throw new System.IO.IOException(sErrorMessage);
                }

                m_sMessage = "";
                int iBytes = this.m_oBuffer.Length;
                SocketError oSocketError;

                // Get the file list and fill the given list view with the information
                while (true)
                {
                    this.m_iBytes = socketData.Receive(this.m_oBuffer, 0, iBytes, SocketFlags.None, out oSocketError);
                
                    if (oSocketError != SocketError.Success)
                    {
                        string sSocketError = "An error occurred in GetFileListWithSizes() when trying to read data off of the data socket: " + oSocketError.ToString();
                        this.LogInfo(sSocketError);
                        throw new System.IO.IOException(sSocketError);
                    }
                    if (m_iBytes == 0)
                    {
                        break;
                    }
                    m_sMessage = m_sMessage + ASCII.GetString(m_oBuffer, 0, m_iBytes);
                }
                sRawFileData = m_sMessage.Split(('\n'));
            }
            finally
            {
                if (socketData != null)
                {
                    socketData.Close();
                }
            }

            if (!bTransferOkay)
            {
                this.ReadReply();
                foreach (String s in m_sFullMessage)
                {
                    if (!string.IsNullOrEmpty(s))
                    {
                        if (s.ToLower().Contains(TRANSFER_OKAY))
                        {
                            bTransferOkay = true;
                        }
                    }
                }
            }
            if (!bTransferOkay)
            {
                string sErrorMessage = this.GetErrorMessage("Error in GetFileListWithSizes after acquiring the data.  We were expecting a transfer okay message that we didn't receive.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }

            // Now that data has been acquired, lets split up the names so we just get the name
            // from a raw reading such as
            // "-rw-r--r-- 1 ftp ftp 1787 Apr 20 12:53 ASPErrorLog090801-106.txt".

            string[] months = { "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };
            List<FTPFileCouplet> oFileNameList = new List<FTPFileCouplet>();
            // For each of the lines received from the FTP server
            foreach (String s in sRawFileData)
            {
                // If the line is a file (no 'd' at the start)
                if ((s.Length > 0) && (s[0] != 'd'))
                {
                    int iIndex = -1;
                    int iMonthNumber = 0;
                    string sMonth = "";
                    // Find the location of the first occurrence of a three character month
                    // (starting at the first month and working our way up to the last month)
                    // The concern here is that the pattern could be part of the part
                    // of the file name if we don't find it as the right month indicator
                    while ((iIndex == -1) && (iMonthNumber < months.Length))
                    {   
                        sMonth = " " + months[iMonthNumber] + " ";
                        iIndex = s.IndexOf(sMonth);
                        iMonthNumber++;
                    }

                    // If we hit anywhere in the month locating code
                    if (iIndex != -1)
                    {
                        string sFile = "";
                        long lFileSize = -1;

                        if (s.Length > 14)
                        {
                            sFile = s.Substring(iIndex + 14);
                            // Split up the file name and size
                            string sDetails = s.Substring(0, iIndex);
                            string[] sDetailPieces = sDetails.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                            string sFileSize = sDetailPieces[sDetailPieces.Length - 1];
                            lFileSize = Convert.ToInt64(sFileSize);
                        }

                        // If there is indeed a file to work with, lets pull out just the file
                        if ((sFile != null) && (sFile.Length > 0) && (sFile != "\r"))
                        {
                            // Remove the ending "\r" which we don't need and could be
                            // confusing if we're sorting based on names.
                            FTPFileCouplet oFTPFileCouplet = new FTPFileCouplet();
                            oFTPFileCouplet.FileSize = lFileSize;
                            if (sFile.EndsWith("\r"))
                            {
                                oFTPFileCouplet.FileName = sFile.Substring(0, sFile.Length - 1);
                            }
                            else
                            {
                                oFTPFileCouplet.FileName = sFile;
                            }
                            oFileNameList.Add(oFTPFileCouplet);
                        }
                    }
                }
            }

            return oFileNameList;
        }

        /// <summary>
        /// Enables the user to request a list of folders from the remote server.
        /// </summary>
        /// <param name="mask">A command line mask that can be used to target certain folders.</param>
        /// <returns>An array list containing all of the folder names.</returns>
        public List<String> GetFolderList(string mask)
        {
            LogInfo("GetFolderList(): Mask: " + mask);

            if (!IsLoggedIn)
            {
                this.Login();
            }

            Socket socketData = null;
            bool bConnectionOkay = false;
            bool bTransferOkay = false;
            string[] sRawFileData;
            string sCommand;

            try
            {
                socketData = this.CreateDataSocket();

                // May also use NLST
                // NLST - Name list (a list of names of files with no other information).

                if (!String.IsNullOrEmpty(mask) && mask.Length > 0)
                {
                    sCommand = "LIST " + mask;
                }
                else
                {
                    sCommand = "LIST";
                }

                this.SendCommand(sCommand);

                foreach (String s in this.m_sFullMessage)
                {
                    if (!string.IsNullOrEmpty(s))
                    {
                        if (s.ToLower().Contains(TRANSFER_OKAY))
                        {
                            bTransferOkay = true;
                        }
                        if ((s.ToLower().Contains(CONNECTION_ALREADY_OPEN)) || (s.ToLower().Contains(FileTransferProtocol.CONNECTION_ACCEPTED)))
                        {
                            bConnectionOkay = true;
                        }
                    }
                }

                if (!bConnectionOkay)
                {
                    string sErrorMessage = this.GetErrorMessage("Error in GetFolderList after LIST.  We were expecting to see a data connection okay message.");
                    this.LogInfo(sErrorMessage);
                    throw new System.IO.IOException(sErrorMessage);
                }

                m_sMessage = "";
                int iBytes = this.m_oBuffer.Length;
                SocketError oSocketError;

                // Get the file list and fill the given list view with the information
                while (true)
                {
                    this.m_iBytes = socketData.Receive(this.m_oBuffer, 0, iBytes, SocketFlags.None, out oSocketError);
                
                    if (oSocketError != SocketError.Success)
                    {
                        string sSocketError = "An error occurred in GetFolderList() when trying to read data off of the data socket: " + oSocketError.ToString();
                        this.LogInfo(sSocketError);
                        throw new System.IO.IOException(sSocketError);
                    }
                    if (m_iBytes == 0)
                    {
                        break;
                    }
                    m_sMessage = m_sMessage + ASCII.GetString(m_oBuffer, 0, m_iBytes);
                }
                sRawFileData = m_sMessage.Split(('\n'));
            }
            finally
            {
                if (socketData != null)
                {
                    socketData.Close();
                }
            }

            if (!bTransferOkay)
            {
                this.ReadReply();
                foreach (String s in m_sFullMessage)
                {
                    if (!string.IsNullOrEmpty(s))
                    {
                        if (s.ToLower().Contains(TRANSFER_OKAY))
                        {
                            bTransferOkay = true;
                        }
                    }
                }
            }
            if (!bTransferOkay)
            {
                string sErrorMessage = this.GetErrorMessage("Error in GetFolderList after acquiring the data.  We were expecting a transfer okay message that we didn't receive.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }

            // Now that data has been acquired, lets split up the names so we just get the name
            // from a raw reading such as
            // "drw-r--r-- 1 ftp ftp 1787 Apr 20 12:53 ASPErrorLog090801-106".

            string[] months = { "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };
            List<String> oDirectoryNameList = new List<String>();
            // For each of the lines received from the FTP server
            foreach (String s in sRawFileData)
            {
                // If the line is a directory ('d' at the start)
                if ((s.Length > 0) && (s[0] == 'd'))
                {
                    int iIndex = -1;
                    int iMonthNumber = 0;
                    string sMonth = "";
                    // Find the location of the first occurrence of a three character month
                    // (starting at the first month and working our way up to the last month)
                    // The concern here is that the pattern could be part of the part
                    // of the file name if we don't find it as the right month indicator
                    while ((iIndex == -1) && (iMonthNumber < months.Length))
                    {   
                        sMonth = " " + months[iMonthNumber] + " ";
                        iIndex = s.IndexOf(sMonth);
                        iMonthNumber++;
                    }

                    // If we hit anywhere in the month locating code
                    if (iIndex != -1)
                    {
                        string sDirectory = "";

                        if (s.Length > 14)
                        {
                            // Same 14-character date field as in GetFileList.
                            sDirectory = s.Substring(iIndex + 14);
                        }

                        // If there is indeed a directory to work with, lets pull out just the directory
                        if ((sDirectory != null) && (sDirectory.Length > 0) && (sDirectory != ".\r") && (sDirectory != "..\r"))
                        {
                            // Remove the ending "\r" which we don't need and could be
                            // confusing if we're sorting based on names.
                            if (sDirectory.EndsWith("\r"))
                            {
                                oDirectoryNameList.Add(sDirectory.Substring(0, sDirectory.Length - 1));
                            }
                            else
                            {
                                oDirectoryNameList.Add(sDirectory);
                            }
                        }
                    }
                }
            }

            return oDirectoryNameList;
        }

        /// <summary>
        /// Determines the size of the target file.
        /// </summary>
        /// <param name="fileName">The name of the remote target file.</param>
        /// <returns>The file size of the target file in bytes.</returns>
        public long GetFileSize(string fileName)
        {
            LogInfo("GetFileSize(): FileName: " + fileName);

            if (!IsLoggedIn)
            {
                this.Login();
            }
            
            SendCommand("SIZE " + fileName);
            long lSize = 0;

            bool bSizeFound = false;
            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    // Any line that contains "213", for example a 550 error that mentions a file
                    // name with those digits, makes this block try to parse m_sReply and can throw
                    // FormatException.
                    if (s.ToLower().Contains(SIZE_RESPONSE_CODE.ToString()))
                    {
                        // The size is read from m_sReply, the final reply line, starting after
                        // "213 ". The line that matched the test is not used. For "213 1787\r" the
                        // result is 1787, because long.Parse allows trailing whitespace.
                        lSize = long.Parse(m_sReply.Substring(4));
                        bSizeFound = true;
                    }
                }
            }

            if(!bSizeFound)
            {
                string sErrorMessage = this.GetErrorMessage("Error in GetFileSize.  We were expecting to see a size message.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }

            return lSize;
        }

        /// <summary>
        /// Log into an FTP server with the user name and password specified
        /// in the remote user and remote password properties.
        /// </summary>
        /// <remarks>
        /// Logging into the remote server.
        /// 1) Create a Socket to the server.
        /// 2) Send a USER command
        /// 3) Send a PASS command.
        /// 4) Change directory
        /// </remarks>
        public void Login()
        {
            LogInfo("In Login");

            this.m_oClientSocket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
            // The timeouts are in seconds and Socket expects milliseconds. The default 60 seconds
            // gives 60000 ms. A value of zero means the socket waits without limit.
            this.m_oClientSocket.ReceiveTimeout = this.m_iMessageReceiveTimeoutSeconds*1000;
            this.m_oClientSocket.SendTimeout = this.m_iMessageSendTimeoutSeconds*1000;
            LogInfo("m_iMessageReceiveTimeoutSeconds: " + this.m_iMessageReceiveTimeoutSeconds.ToString());
            LogInfo("m_iMessageSendTimeoutSeconds: " + this.m_iMessageSendTimeoutSeconds.ToString());
            LogInfo("Client socket receive timeout: " + m_oClientSocket.ReceiveTimeout.ToString());
            LogInfo("Client socket send timeout: " + m_oClientSocket.SendTimeout.ToString());

            IPEndPoint oIPEndPoint = new IPEndPoint(GetRemoteHostAddress(), m_iRemotePort);

            try
            {
                this.m_oClientSocket.Connect(oIPEndPoint);
            }
            catch (Exception e)
            {
                this.CleanUp();
                throw new System.IO.IOException("In Login, couldn't connect to remote server " + e.ToString());
            }

            // The server greets first with 220, and that greeting must be read before USER is
            // sent. Otherwise it would be taken as the reply to USER.
            this.ReadReply();

            bool bLoginCodeFound = false;
            
            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    if (s.ToLower().Contains(LOGIN_RESPONSE_CODE.ToString()))
                    {
                        bLoginCodeFound = true;
                    }
                }
            }

            if (!bLoginCodeFound)
            {
                // CloseConnection sends QUIT on a socket that has just failed the greeting check,
                // then clears the login state.
                this.CloseConnection();

                if (m_sReply == null)
                {
                    m_sReply = "";
                }

                string sErrorMessage = this.GetErrorMessage("Error in login.  Looking for an FTP return code of " + FileTransferProtocol.LOGIN_RESPONSE_CODE.ToString());
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }

            if (m_bDebugMode)
            {
                Console.WriteLine("USER " + m_sRemoteUser);
            }

            this.SendCommand("USER " + m_sRemoteUser);

            bool bUserLoggedIn = false;
            bool bUserOkayNeedPassword = false;

            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    if (s.ToLower().Contains(USER_LOGGED_IN_RESPONSE_CODE.ToString()))
                    {
                        bUserLoggedIn = true;
                    }
                    if (s.ToLower().Contains(USER_NAME_OKAY_NEED_PASSWORD_RESPONSE_CODE.ToString()))
                    {
                        bUserOkayNeedPassword = true;
                    }

                }
            }
            if (!bUserLoggedIn && !bUserOkayNeedPassword)
            {
                this.CleanUp();
                string sErrorMessage = this.GetErrorMessage("Error in Login.  Was expecting to see a user logged in okay message.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }
            // A 230 reply to USER means no password is needed. A 331 reply means PASS must follow.
            if (bUserOkayNeedPassword)
            {
                if (m_bDebugMode)
                {
                    Console.WriteLine("PASS xxx");
                }

                this.SendCommand("PASS " + m_sRemotePassword);

                foreach (String s in m_sFullMessage)
                {
                    if (!string.IsNullOrEmpty(s))
                    {
                        if (s.ToLower().Contains(USER_LOGGED_IN_RESPONSE_CODE.ToString()))
                        {
                            bUserLoggedIn = true;
                        }

                    }
                }
                if (!bUserLoggedIn)
                {
                    this.CleanUp();
                    string sErrorMessage = this.GetErrorMessage("Error in Login() after PASS command.  We were expecting to see a logged on message.");
                    this.LogInfo(sErrorMessage);
                    throw new System.IO.IOException(sErrorMessage);
                }
            }

            // The flag is set before ChangeDirectory runs. ChangeDirectory logs in again when the
            // flag is false, so this order prevents recursion.
            m_bIsLoggedIn = true;
            if (m_bDebugMode)
            {
                Console.WriteLine("Connected to " + m_sRemoteHost);
            }
            // The session starts in RemotePath. The default "." is skipped by ChangeDirectory, and
            // a failed CWD here throws even though the login has already succeeded.
            this.ChangeDirectory(m_sRemotePath);
        }

        /// <summary>
        /// Set the binary mode to true or false
        /// </summary>
        /// <param name="mode">Boolean value to indicate whether or not to set binary mode to true (1) or false (0)</param>
        public void SetBinaryMode(bool mode)
        {
            LogInfo("In SetBinaryMode, mode: " + mode.ToString());
            
            if (mode)
            {
                SendCommand("TYPE I");
            }
            else
            {
                SendCommand("TYPE A");
            }

            bool bTypeSetSucessful = false;
            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    // "200" is the usual code for the TYPE reply, but the test is Contains.
                    if (s.ToLower().Contains(TYPE_SET_SUCCESSFUL))
                    {
                        bTypeSetSucessful = true;
                    }
                }
            }

            if (!bTypeSetSucessful)
            {
                string sErrorMessage = this.GetErrorMessage("Error in SetBinaryMode().  We were expecting to see a type set message.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }
        }

        /// <summary>
        /// Download a file from the remote server to the current directory on the 
        /// local computer.
        /// </summary>
        /// <param name="RemoteFileName">The name of the target file on the remote server.</param>
        public void DownloadFile(string RemoteFileName)
        {
            LogInfo("DownloadFile(string RemoteFileName): RemoteFileName: " + RemoteFileName);
            this.DownloadFile(RemoteFileName, "", false, false);
        }

        /// <summary>
        /// Download a file from the remote server to the current directory on the 
        /// local computer.
        /// </summary>
        /// <param name="RemoteFileName">The name of the target file on the remote server.</param>
        /// <param name="Resume">A flag to indicate whether or not to resume a past file transfer.</param>
        public void DownloadFile(string RemoteFileName, bool Resume)
        {
            LogInfo("DownloadFile(string RemoteFileName,bool Resume): RemoteFileName: " + RemoteFileName + " Resume: " + Resume.ToString());
            this.DownloadFile(RemoteFileName, "", Resume, false);
        }

        /// <summary>
        /// Download a file from the remote server to a local file with a name
        /// set by the user.
        /// </summary>
        /// <param name="RemoteFileName">The name of the target file on the remote server.</param>
        /// <param name="LocalFileName">The name to give the file after it has been downloaded.</param>
        public void DownloadFile(string RemoteFileName, string LocalFileName)
        {
            LogInfo("DownloadFile(string RemoteFileName,string LocalFileName): RemoteFileName: " + RemoteFileName + " LocalFileName: " + LocalFileName);
            this.DownloadFile(RemoteFileName, LocalFileName, false, false);
        }

        /// <summary>
        /// Download a file from the remote server to a local file with a name
        /// set by the user.
        /// </summary>
        /// <param name="RemoteFileName">The name of the target file on the remote server.</param>
        /// <param name="LocalFileName">The name to give the file after it has been downloaded.</param>
        /// <param name="Resume">A flag to indicate whether or not to resume a past file transfer.</param>
        public void DownloadFile(string RemoteFileName, string LocalFileName, bool Resume)
        {
            LogInfo("DownloadFile(string RemoteFileName,string LocalFileName,bool Resume): RemoteFileName: " + RemoteFileName + " LocalFileName: " + LocalFileName + " Resume: " + Resume.ToString());
            this.DownloadFile(RemoteFileName, LocalFileName, Resume, false);
        }

        /// <summary>
        /// Download a file from the remote server to a local file with a name
        /// set by the user.
        /// </summary>
        /// <param name="RemoteFileName">The name of the target file on the remote server.</param>
        /// <param name="LocalFileName">The name to give the file after it has been downloaded.</param>
        /// <param name="Resume">A flag to indicate whether or not to resume a past file transfer.</param>
        /// <param name="UseFileSizeVerification">A flag to indicate whether or not to use file size
        /// verification to compare the sizes of the local and remote file after the transfer.  An exception will
        /// be thrown in the event that the two file sizes differ.</param>
        public void DownloadFile(string RemoteFileName, string LocalFileName, bool Resume, bool UseFileSizeVerification)
        {
            // This will be the file size of the remote file if we need to verify file
            // sizes after the download.
            long lFileSize = -1;

            // The remote size is read before the transfer starts and is compared with the local
            // file afterwards. This verification path does not read the server's final 226.
            if (UseFileSizeVerification)
            {
                lFileSize = this.GetFileSize(RemoteFileName);
            }

            LogInfo("DownloadFile(string RemoteFileName,string LocalFileName,bool Resume): RemoteFileName: " + RemoteFileName + " LocalFileName: " + LocalFileName + " Resume: " + Resume.ToString() + " UseFileSizeVerification: " + UseFileSizeVerification.ToString());

            // If you haven't already logged in, let's log in now.
            if (!this.IsLoggedIn)
            {
                this.Login();
            }

            // The transfer type is sent on every download, so a change to BinaryMode takes effect
            // without logging in again.
            this.SetBinaryMode(m_bBinaryMode);

            if (m_bDebugMode)
            {
                Console.WriteLine("Downloading file " + RemoteFileName + " from " + m_sRemoteHost + "/" + m_sRemotePath);
            }

            // If we didn't specify the file name as it will appear locally, set the
            // local file name equal to the name of the remote file.
            if (LocalFileName.Equals(""))
            {
                LocalFileName = RemoteFileName;
            }

            // If the target file on the local machine doesn't exist, create a new blank
            // file with the name specified for it.
            if (!System.IO.File.Exists(LocalFileName))
            {
                // An empty local file is created first so that FileMode.Open below always
                // succeeds. Without Resume, an existing file is opened with FileMode.Create, which
                // truncates its old content.
                System.IO.Stream OutputTarget = System.IO.File.Create(LocalFileName);
                OutputTarget.Close();
            }

            FileStream LocalFileStream = null;
            Socket socketData = null;

            bool bConnectionOkay = false;
            bool bTransferOkay = false;
            bool bTransferOkay2 = false;
            try
            {
                LocalFileStream = new System.IO.FileStream(LocalFileName, Resume ? System.IO.FileMode.Open : System.IO.FileMode.Create);

                // We open up the data socket before telling the server where to send this data.
                // Adopting a push mentality toward the data.  Telling the socket to sit and 
                // spin while it waits for the data.
                socketData = this.CreateDataSocket();

                long lCurrentFileSize = 0;

                // Resume should position you just in front of the last byte of data
                // in the local file before you start appending new data to the
                // local file.  This way, a resume should pick up where the last point
                // left off without leaving you in the middle of writing a byte.
                if (Resume)
                {
                    // The resume offset is the local file's length. REST tells the server to start
                    // sending from that byte, so a 1000-byte partial file resumes at byte 1000.
                    lCurrentFileSize = LocalFileStream.Length;

                    if (lCurrentFileSize > 0)
                    {
                        this.SendCommand("REST " + lCurrentFileSize);
                        bool bFileRestarted = false;
                        foreach (String s in m_sFullMessage)
                        {
                            if (!string.IsNullOrEmpty(s))
                            {
                                // Resume goes ahead if the reply to REST starts with 350 or
                                // contains the text "rest supported". Any other reply causes the
                                // download to start again from 0 while the stream stays at the
                                // start, which overwrites the file.
                                if (s.ToLower().Contains(REST_SUPPORTED) || s.StartsWith(FILE_ACTION_PENDING_FURTHER_INFO))
                                {
                                    bFileRestarted = true;
                                }
                            }
                        }

                        if (!bFileRestarted)
                        {
                            lCurrentFileSize = 0;
                        }
                    }
                    if (lCurrentFileSize > 0)
                    {
                        if (m_bDebugMode)
                        {
                            Console.WriteLine("Seeking to " + lCurrentFileSize);
                        }

                        this.LogInfo("DownloadFile(string RemoteFileName,string LocalFileName,bool Resume): Seeking to position: " + lCurrentFileSize.ToString());
                        long lNewPosition = LocalFileStream.Seek(lCurrentFileSize, SeekOrigin.Begin);
                        this.LogInfo("DownloadFile(string RemoteFileName,string LocalFileName,bool Resume): New position: " + lNewPosition.ToString());
                        
                        if (m_bDebugMode)
                        {
                            Console.WriteLine("New position: " + lNewPosition);
                        }
                    }
                }

                // Send the command to retrieve the file from remote server
                // to local machine storage.
                this.SendCommand("RETR " + RemoteFileName);

                   foreach (String s in m_sFullMessage)
                   {
                       if (!string.IsNullOrEmpty(s))
                       {
                           if (s.ToLower().Contains(TRANSFER_OKAY) )
                           {
                               bTransferOkay = true;
                           }
                           // RETR must first get 125 or 150 to show that the data connection was
                           // accepted. Otherwise no data follows and the download stops here.
                           if( (s.ToLower().Contains(CONNECTION_ALREADY_OPEN)) || (s.ToLower().Contains(FileTransferProtocol.CONNECTION_ACCEPTED
)) )
                           {
                               bConnectionOkay = true;
                           }
                           if (s.ToLower().Contains(TRANSFER_OKAY))
                           {
                               bTransferOkay2 = true;
                           }
                       }
                   }

                   if (!bConnectionOkay)
                   {
                       string sErrorMessage = this.GetErrorMessage("Error in DownloadFile after RETR command.  We were expecting to see a data connection okay message.");
                       this.LogInfo(sErrorMessage);
                       throw new System.IO.IOException(sErrorMessage);
                   }

                // Now grab the file off the open socket and fill the target with this data.
                SocketError oSocketError;
                // Data is written until the server closes the data socket. The final Receive
                // returns 0 bytes and writes nothing.
                do
                {
                    this.m_iBytes = socketData.Receive(this.m_oBuffer, 0, this.m_oBuffer.Length, SocketFlags.None, out oSocketError);
                
                    if (oSocketError != SocketError.Success)
                    {
                        string sSocketError = "An error occurred in DownloadFile() when trying to read data off of the data socket: " + oSocketError.ToString();
                        this.LogInfo(sSocketError);
                        throw new System.IO.IOException(sSocketError);
                    }
                    LocalFileStream.Write(m_oBuffer, 0, m_iBytes);
                } while (m_iBytes > 0);
            }
            finally
            {
                if (LocalFileStream != null)
                {
                    LocalFileStream.Close();
                }

                if (socketData != null)
                {
                    socketData.Close();
                }
            }

            if (m_bDebugMode)
            {
                Console.WriteLine();
            }

            if (UseFileSizeVerification)
            {
                FileInfo oFileInfo = new FileInfo(LocalFileName);

                if(!oFileInfo.Exists)
                {
                    throw new IOException("The local file " + LocalFileName + " does not exist.  Therefore, the size cannot be obtained for comparison");
                }

                if (lFileSize != oFileInfo.Length)
                {
                    CleanUp();
                    throw new IOException("The size of the local file " + LocalFileName + " [" + oFileInfo.Length.ToString() + "] does not match the size of the file " + m_sRemotePath + RemoteFileName + " found on the server [" + lFileSize.ToString() + "]");
                }

                // After a size-verified download the control connection is closed. The next call
                // has to log in again.
                CleanUp();
            }
            else
            {
                // As with listings, the 226 that follows the data may not have been read yet. It
                // must be taken off the control connection before the next command.
                if (!bTransferOkay)
                {
                    this.ReadReply();
                    
                    foreach (String s in m_sFullMessage)
                    {
                        if (!string.IsNullOrEmpty(s))
                        {
                            if (s.ToLower().Contains(TRANSFER_OKAY))
                            {
                                bTransferOkay = true;
                            }
                            if (s.ToLower().Contains(TRANSFER_OKAY))
                            {
                                bTransferOkay2 = true;
                            }
                        }
                    }
                }

                if (!bTransferOkay && !bTransferOkay2)
                {
                    string sErrorMessage = this.GetErrorMessage("Error in DownloadFile.  We were expecting to find a transfer okay or file requested action okay message.");
                    this.LogInfo(sErrorMessage);
                    throw new System.IO.IOException(sErrorMessage);
                }
            }
        }

        /// <summary>
        /// Upload a file from the local machine to a remote machine.
        /// </summary>
        /// <param name="FileName">The name of the target file on the local machine.</param>
        public void UploadFile(string FileName)
        {
            LogInfo("UploadFile(): FileName: " + FileName);
            this.UploadFile(FileName, false);
        }

        /// <summary>
        /// Upload a file from the local machine to a remote machine.
        /// </summary>
        /// <param name="FileName">The name of the target file on the local machine.</param>
        /// <param name="Resume">A boolean indicator before you read the file, you should Seek
        /// to the appropriate location.  If Resume is true, then you'll seek to wherever the remote
        /// server last was in writing</param>
      public void UploadFile(string FileName, bool Resume)
        {
            LogInfo("UploadFile(string FileName, bool Resume): FileName: " + FileName + " Resume: " + Resume.ToString());

            if (!IsLoggedIn)
            {
                Login();
            }

            Socket socketData = null;
            FileStream LocalFileStream = null;
            bool bConnectionOkay = false;
            bool bTransferOkay = false;
            bool bTransferOkay2 = false;
            try
            {
                socketData = CreateDataSocket();

                long lCurrentFileSize = 0;

                if (Resume)
                {
                    try
                    {
                        // The type is set before SIZE because servers may refuse or change SIZE
                        // results in ASCII mode.
                        SetBinaryMode(m_bBinaryMode);
                        // The resume offset is the remote file's size, found by SIZE on the local
                        // path as given. Any error, such as a missing remote file, means the
                        // upload starts from 0.
                        lCurrentFileSize = GetFileSize(FileName);
                    }
                    catch (Exception)
                    {
                        lCurrentFileSize = 0;
                    }
                }
                else
                {
                    SetBinaryMode(m_bBinaryMode);
                }
                if (lCurrentFileSize > 0)
                {
                    SendCommand("REST " + lCurrentFileSize);
                    bool bFileRestarted = false;
                    foreach (String s in m_sFullMessage)
                    {
                        if (!string.IsNullOrEmpty(s))
                        {
                            if (s.ToLower().Contains(REST_SUPPORTED) || s.StartsWith(FILE_ACTION_PENDING_FURTHER_INFO))
                            {
                                bFileRestarted = true;
                            }
                        }
                    }
                    
                    if (!bFileRestarted)
                    {
                        lCurrentFileSize = 0;
                    }
                }

                // Only the file name part of the local path is sent. The file is stored in the
                // current remote directory under that name.
                SendCommand("STOR " + System.IO.Path.GetFileName(FileName));
                
                foreach (String s in m_sFullMessage)
                {
                    if (!string.IsNullOrEmpty(s))
                    {
                        if (s.ToLower().Contains(TRANSFER_OKAY) )
                        {
                            bTransferOkay = true;
                        }
                        if( (s.ToLower().Contains(CONNECTION_ALREADY_OPEN)) || (s.ToLower().Contains(FileTransferProtocol.CONNECTION_ACCEPTED)) )
                        {
                            bConnectionOkay = true;
                        }
                        if (s.ToLower().Contains(TRANSFER_OKAY))
                        {
                            bTransferOkay2 = true;
                        }
                    }
                }

                if (!bConnectionOkay)
                {
                    string sErrorMessage = this.GetErrorMessage("Error in UploadFile after STOR command.  We were expecting to see a data connection okay message.");
                    this.LogInfo(sErrorMessage);
                    throw new System.IO.IOException(sErrorMessage);
                }

                LocalFileStream = new System.IO.FileStream(FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                
                // This is a resumption of where we last left off from a file upload.
                if (lCurrentFileSize != 0)
                {
                    if (m_bDebugMode)
                    {
                        Console.WriteLine("Seeking to " + lCurrentFileSize + " for file that we're resuming");
                    }
                    this.LogInfo("UploadFile(): Seeking to " + lCurrentFileSize.ToString());
                    // The local stream skips the bytes the server already has, so the upload
                    // continues from the same offset REST sent.
                    long lNewPosition = LocalFileStream.Seek(lCurrentFileSize, System.IO.SeekOrigin.Begin);
                    this.LogInfo("UploadFile(): New position " + lNewPosition.ToString());
                }

                SocketError oSocketError;
                if (m_bDebugMode)
                {
                    Console.WriteLine("Uploading file " + FileName + " to " + m_sRemotePath);
                }

                // Just read to the end of the local file stream.
                while ((this.m_iBytes = LocalFileStream.Read(this.m_oBuffer, 0, this.m_oBuffer.Length)) > 0)
                {
                    // The return value of Send is not checked. A partial send would be treated as
                    // complete as long as no socket error is reported.
                    socketData.Send(this.m_oBuffer, 0, this.m_iBytes, SocketFlags.None, out oSocketError);
                
                    if (oSocketError != SocketError.Success)
                    {
                        string sSocketError = "An error occurred in UploadFile() when trying to write data to the data socket: " + oSocketError.ToString();
                        this.LogInfo(sSocketError);
                        throw new System.IO.IOException(sSocketError);
                    }
                }
                if (m_bDebugMode)
                {
                    Console.WriteLine();
                }
            }
            finally
            {
                // The data socket must be closed before the final reply is read. For STOR the
                // server sends 226 only after it sees end-of-data.
                if (socketData != null)
                {
                    socketData.Close();
                }

                if (LocalFileStream != null)
                {
                    LocalFileStream.Close();
                }
            }

            // There may have been some skipped messages, lets read the rest since
            // we've sent all the data and the server will send back a
            // 226 Transfer complete
            if (!bTransferOkay && !bTransferOkay2)
            {
                this.ReadReply();
                foreach (String s in m_sFullMessage)
                {
                    if (!string.IsNullOrEmpty(s))
                    {
                        if (s.ToLower().Contains(TRANSFER_OKAY))
                        {
                            bTransferOkay = true;
                        }
                        if (s.ToLower().Contains(TRANSFER_OKAY))
                        {
                            bTransferOkay2 = true;
                        }
                    }
                }
            }

            if (!bTransferOkay && !bTransferOkay2)
            {
                string sErrorMessage = this.GetErrorMessage("Error in UploadFile.  We were expecting to find a transfer okay or file requested action okay message.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }
        }//end of UploadFile

        /// <summary>
        /// Delete the file from the remote server.
        /// </summary>
        /// <param name="FileName">The name of the file that is to be deleted.</param>
        public void DeleteRemoteFile(string FileName)
        {
            if (string.IsNullOrEmpty(FileName))
            {
                return;
            }
            LogInfo("DeleteRemoteFile(): FileName: " + FileName);
            if (!IsLoggedIn)
            {
                Login();
            }

            SendCommand("DELE " + FileName);
            bool bTransferOkay = false;
            bool bFileActionComplete = false;
            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    if (s.ToLower().Contains(TRANSFER_OKAY))
                    {
                        bTransferOkay = true;
                    }
                    // "250" is the usual code for a successful DELE. The "226" test above accepts
                    // another code.
                    if (s.ToLower().Contains(FILE_DELETED_SUCCESSFULLY))
                    {
                        bFileActionComplete = true;
                    }
                }
            }

            if (!bTransferOkay && !bFileActionComplete)
            {
                string sErrorMessage = this.GetErrorMessage("Error in DeleteRemoteFile.  We were expecting a file action okay message or a file deleted successfully message.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }
        }//end of DeleteRemoteFile

        /// <summary>
        /// Rename a remote file.
        /// </summary>
        /// <param name="OldFileName">The old file name.</param>
        /// <param name="NewFileName">The new file name.</param>
        public void RenameRemoteFile(string OldFileName, string NewFileName)
        {

            if (string.IsNullOrEmpty(OldFileName) || string.IsNullOrEmpty(NewFileName))
            {
                return;
            }
            LogInfo("RenameRemoteFile(): OldFileName: " + OldFileName + " NewFileName: " + NewFileName);

            if (!IsLoggedIn)
            {
                Login();
            }

            this.SendCommand("RNFR " + OldFileName);

            bool bReadyForDestinationName = false;
            bool bFileExists = false;
            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    // RNFR must receive 350, or the given text, before RNTO is sent. Without this,
                    // RNTO would run with no pending source name.
                    if (s.ToLower().Contains(FILE_ACTION_PENDING_FURTHER_INFO))
                    {
                        bReadyForDestinationName = true;
                    }
                    if (s.ToLower().Contains(FILE_EXISTS_READY_FOR_DESTINATION_NAME))
                    {
                        bFileExists = true;
                    }
                }
            }
            if (!bReadyForDestinationName && !bFileExists)
            {
                string sErrorMessage = this.GetErrorMessage("Error in RenameRemoteFile() after RNFR.  We were expecting either a file action pending further information message or a file exists, ready for destination name message.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }

            this.SendCommand("RNTO " + NewFileName);

            bool bTransferOkay = false;
            bool bFileActionOkay = false;

            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    if (s.ToLower().Contains(TRANSFER_OKAY))
                    {
                        bTransferOkay = true;
                    }
                    if (s.ToLower().Contains(FILE_RENAMED_SUCCESSFULLY))
                    {
                        bFileActionOkay = true;
                    }
                }
            }
            if (!bTransferOkay && !bFileActionOkay)
            {
                string sErrorMessage = this.GetErrorMessage("Error in RenameRemoteFile() after RNTO command.  We were expecting a file action okay message or a file renamed successfully message.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }
        }//end of rename

        /// <summary>
        /// Create a directory on the remote machine at the current directory.
        /// </summary>
        /// <param name="DirectoryName">The path and name of the directory to create.</param>
        public void CreateDirectory(string DirectoryName)
        {
            if (string.IsNullOrEmpty(DirectoryName))
            {
                return;
            }
            LogInfo("CreateDirectory(): DirectoryName: " + DirectoryName);

            if (!IsLoggedIn)
            {
                this.Login();
            }

            this.SendCommand("MKD " + DirectoryName);
            bool bPathNameCreated = false;
            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    // MKD success is 257, and the reply usually echoes the created path in quotes.
                    if (s.ToLower().Contains(PATHNAME_CREATED))
                    {
                        bPathNameCreated = true;
                    }
                }
            }
            if (!bPathNameCreated)
            {
                string sErrorMessage = this.GetErrorMessage("Error in CreateDirectory().  We were expecting a message of \"PATHNAME\" created.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }
        }

        /// <summary>
        /// Remove a directory from the remote machine at the current directory.
        /// </summary>
        /// <param name="DirectoryName">The path and name of the directory to remvoe.</param>
        public void RemoveDirectory(string DirectoryName)
        {
            if (string.IsNullOrEmpty(DirectoryName))
            {
                return;
            }
            LogInfo("RemoveDirectory(): DirectoryName: " + DirectoryName);

            if (!IsLoggedIn)
            {
                Login();
            }

            this.SendCommand("RMD " + DirectoryName);
            bool bCommandOkay = false;
            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    // RMD success is "250"; "226", through TRANSFER_OKAY, is accepted as well.
                    if (s.ToLower().Contains(TRANSFER_OKAY) || s.ToLower().Contains(FILE_DELETED_SUCCESSFULLY))
                    {
                        bCommandOkay = true;
                    }
                }
            }
            if (!bCommandOkay)
            {
                string sErrorMessage = this.GetErrorMessage("Error in RemoveDirectory().  We were expecting a file action okay message.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }
        }

        /// <summary>
        /// Change the current directory on the remote machine.
        /// </summary>
        /// <param name="DirectoryName">The name of the directory that we wish to
        /// establish as the new current directory.  The input can be an absolute
        /// or relative path.</param>
        public void ChangeDirectory(string DirectoryName)
        {
            if (string.IsNullOrEmpty(DirectoryName))
            {
                return;
            }

            LogInfo("ChangeDirectory(): DirectoryName: " + DirectoryName);

            // "." means stay in the current directory, so no CWD is sent. This lets Login use the
            // default path without a round trip.
            if (DirectoryName.Equals("."))
            {
                return;
            }
            
            if (!IsLoggedIn)
            {
                Login();
            }

            SendCommand("CWD " + DirectoryName);

            bool bChangeDirectoryOkay = false;
            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    if (s.ToLower().Contains(CHANGE_DIRECTORY_SUCCESSFUL))
                    {
                        bChangeDirectoryOkay = true;
                    }
                }
            }
            if (!bChangeDirectoryOkay)
            {
                string sErrorMessage = this.GetErrorMessage("Error in ChangeDirectory after CWD command.  We were expecting a cwd successful message.");
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }

            // RemotePath is updated only after the server confirms 250, so it holds the last path
            // that worked. A relative path is stored as given, not resolved.
            m_sRemotePath = DirectoryName;
            if (m_bDebugMode)
                Console.WriteLine("Current directory is " + m_sRemotePath);
        }

        /// <summary>
        /// Close the connection to the FTP server.
        /// </summary>
        public void CloseConnection()
        {
            // QUIT is sent only when a control socket exists. CleanUp then closes it, so later
            // calls log in again.
            if (m_oClientSocket != null)
            {
                SendCommand("QUIT");
            }
            LogInfo("CloseConnection(): After the QUIT command has been sent.");

            this.CleanUp();

            LogInfo("CloseConnection(): After CleanUp has been performed.");

            if (m_bDebugMode)
            {
                Console.WriteLine("Closing...");
            }
        }

        /// <summary>
        /// This method does is responsible for reading input and putting
        /// it into the server response buffers.  If the input is not valid,
        /// then it assumes that the reads have gotten out of sync between the
        /// server and this message and so it will clean the buffer and try again.
        /// </summary>
        private void ReadReply()
        {
            // The message text is cleared before each read because ReadLine appends every received
            // chunk to it.
            m_sMessage = "";
            m_sReply = this.ReadLine();

            if ((m_sReply != null) && (m_sReply.Length > 3))
            {
                // The first three characters are parsed as the numeric code. A reply that starts
                // with non-digits makes int.Parse throw FormatException here. A reply of three
                // characters or fewer gets -100 instead.
                m_iReturnValue = int.Parse(m_sReply.Substring(0, 3));
            }
            else
            {
                m_iReturnValue = -100;
            }
        }

        /// <summary>
        /// Closes the client and resets all the data items necessary for setting
        /// up a new connection.
        /// </summary>
        private void CleanUp()
        {
            // This clears both the socket and the login flag. Every public operation checks
            // IsLoggedIn and reconnects on its next call.
            if (m_oClientSocket != null)
            {
                m_oClientSocket.Close();
                m_oClientSocket = null;
            }
            m_bIsLoggedIn = false;
        }

        /// <summary>
        /// Read data given to us by the socket.
        /// </summary>
        /// <returns>Socket response data.</returns>
        private string ReadLine()
        {
            SocketError oSocketError;
            do
            {
                LogInfo("ReadLine(): ClientSocket Available: " + this.m_oClientSocket.Available.ToString());
                this.m_iBytes = this.m_oClientSocket.Receive(this.m_oBuffer, 0, this.m_oBuffer.Length, SocketFlags.None, out oSocketError);

                if (oSocketError != SocketError.Success)
                {
                    string sSocketError = "ReadLine(): A socket error occurred: " + oSocketError.ToString();

                    if (oSocketError == SocketError.TimedOut)
                    {
                        sSocketError = sSocketError + " SocketReceiveTimeOut set to " + m_oClientSocket.ReceiveTimeout.ToString();
                    }
                    this.LogInfo(sSocketError);
                    throw new System.IO.IOException(sSocketError);
                }
                if ((this.m_iBytes == 0) && string.IsNullOrEmpty(m_sMessage))
                {
                    string sClosedError = "ReadLine(): The control connection was closed by the server.";
                    this.LogInfo(sClosedError);
                    throw new System.IO.IOException(sClosedError);
                }
                m_sMessage = m_sMessage + ASCII.GetString(this.m_oBuffer, 0, this.m_iBytes);
                this.LogInfo("ReadLine(): SocketError: " + oSocketError.ToString());
                this.LogInfo("ReadLine(): m_sMessage: " + m_sMessage);
                this.LogInfo("ReadLine(): m_iBytes: " + m_iBytes.ToString());
                this.LogInfo("ReadLine(): m_oBuffer.Length: " + m_oBuffer.Length.ToString());

            } while (this.m_iBytes >= this.m_oBuffer.Length);

            LogInfo("ReadLine(): Message: " + m_sMessage);

            char[] seperator = { '\n' };
            m_sFullMessage = null;

            if (m_sMessage != null && m_sMessage.Length > 0)
            {
                // Replies end in "\r\n", so splitting on '\n' leaves an empty last element. For
                // "150 Opening\r\n226 Done\r\n" this gives ["150 Opening\r", "226 Done\r", ""],
                // and the line picked below is element Length - 2, "226 Done\r".
                m_sFullMessage = m_sMessage.Split(seperator);

                // Set the message to the last full response
                if (m_sFullMessage.Length > 2)
                    m_sMessage = m_sFullMessage[m_sFullMessage.Length - 2];
                else
                    m_sMessage = m_sFullMessage[0];
            }

            // A reply counts as final only when its fourth character is a space, as in "226
            // Transfer complete"; a continuation line such as "226-..." fails this test and the
            // method calls itself to read more. A server that keeps sending lines that fail the
            // test keeps this recursion going.
            if ((m_sMessage == null) || (m_sMessage.Length < 4) || (!m_sMessage.Substring(3, 1).Equals(" ")))
            {
                this.LogInfo("ReadLine(): Invalid response, clearing message and trying to obtain another valid response");
                m_sMessage = "";
                return this.ReadLine();
            }

            if (m_bDebugMode)
            {
                for (int i = 0; i < m_sFullMessage.Length - 1; i++)
                {
                    Console.WriteLine(m_sFullMessage[i]);
                }
            }
            return m_sMessage;
        }

        /// <summary>
        /// The function that actually sends the command and sets up the
        /// buffers that hold the return codes.
        /// </summary>
        /// <param name="Command">Command to be sent.</param>
        private void SendCommand(string Command)
        {
            // A PASS command is written to the trace log as "PASS xxx", so the password never
            // reaches the log file from this line.
            LogInfo("SendCommand(): Command: " + (Command.StartsWith("PASS ") ? "PASS xxx" : Command));

            // Every command ends with CRLF, which FTP requires as its line terminator.
            Byte[] cmdBytes = ASCII.GetBytes((Command + "\r\n").ToCharArray());
            try
            {
                SocketError oSocketError;
                int iBytes = this.m_oClientSocket.Send(cmdBytes, 0, cmdBytes.Length, SocketFlags.None, out oSocketError);
                // A send error other than an exception is only logged. Execution still goes on to
                // ReadReply, which then waits for a reply to a command that may never have been
                // sent.
                if (oSocketError == SocketError.Success)
                {
                    this.LogInfo("SendCommand(): " + iBytes.ToString() + " out of " + cmdBytes.Length.ToString() + " bytes were buffered to be sent across the wire");
                }
                else
                {
                    this.LogInfo("SendCommand(): A socket error occurred: " + oSocketError.ToString());
                }
            }
            catch (SocketException oException)
            {
                LogInfo("SendCommand(): A socket exception occurred: " + oException.ToString());

                // Rethrowing with "throw oException" resets the exception's stack trace to this
                // line.
                throw oException;
            }

            if (!Command.Equals("QUIT"))
            {
                // QUIT does not wait for a reply, so closing does not block on a server that has
                // already dropped the connection.
                this.ReadReply();
            }
        }

        /// <summary>
        /// The sockets are IPv4-only, so the first IPv4 address the resolver returns for the remote
        /// host is used, falling back to the first address when there is none.
        /// </summary>
        private IPAddress GetRemoteHostAddress()
        {
            IPAddress[] oAddresses = Dns.GetHostAddresses(m_sRemoteHost);
            return Array.Find(oAddresses, a => a.AddressFamily == AddressFamily.InterNetwork) ?? oAddresses[0];
        }

        /// <summary>
        /// Acquires a socket for a passive mode client connection and 
        /// returns that socket to the calling entity.
        /// </summary>
        /// <returns>A passive data socket for a client connection</returns>
        private Socket CreateDataSocket()
        {
            LogInfo("CreateDataSocket()");

            // PASV is sent on the control connection, so it needs a logged-in m_oClientSocket.
            // Each transfer gets its own new passive port.
            this.SendCommand("PASV");

            bool bEnteringPassiveMode = false;
            foreach (String s in m_sFullMessage)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    // This is a substring test, not a code comparison: a reply line that contains
                    // "227" anywhere counts as success.
                    if (s.ToLower().Contains(ENTERING_PASSIVE_MODE))
                    {
                        bEnteringPassiveMode = true;
                    }
                }
            }

            if (!bEnteringPassiveMode)
            {
                // This builds the same text that GetErrorMessage would give, but the message here
                // is built inline.
                string sErrorMessage = "";
                foreach (String s in m_sFullMessage)
                {
                    if (!string.IsNullOrEmpty(s))
                    {
                        sErrorMessage = sErrorMessage + s + "\r\n";
                    }
                }
                sErrorMessage = "Error in CreateDataSocket: We were expecting an entering passive mode response message.  Messages received: " + sErrorMessage;
                
                this.LogInfo(sErrorMessage);
                throw new System.IO.IOException(sErrorMessage);
            }

            // The 227 reply carries the data address in parentheses as six comma-separated
            // numbers, h1,h2,h3,h4,p1,p2.
            int index1 = m_sReply.IndexOf('(');
            int index2 = m_sReply.IndexOf(')');
            if (index1 == -1 || index2 == -1)
            {
                throw new System.IO.IOException("Error in CreateDataSocket: Reply did not contain IP in correct format.  Reply received: " + m_sReply);
            }
            string ipData =
                m_sReply.Substring(index1 + 1, index2 - index1 - 1);

            int[] parts = new int[6];

            int len = ipData.Length;
            int partCount = 0;
            string buf = "";

            if (m_bDebugMode)
                Console.WriteLine("IPData: " + ipData);

            // Each digit is added to the current number. A comma, or the end of the string, closes
            // the number and stores it in parts. Any other character makes the reply count as
            // malformed. More than six numbers causes IndexOutOfRangeException inside the try,
            // which is reported as a malformed reply.
            for (int i = 0; i < len && partCount <= 6; i++)
            {
                char ch = char.Parse(ipData.Substring(i, 1));
                if (char.IsDigit(ch))
                    buf += ch;
                else if (ch != ',')
                {
                    if (m_sReply == null)
                    {
                        m_sReply = "";
                    }
                    throw new System.IO.IOException("Malformed PASV m_sReply: " +
                        m_sReply);
                }

                if (ch == ',' || i + 1 == len)
                {
                    try
                    {
                        parts[partCount++] = int.Parse(buf);
                        buf = "";
                    }
                    catch (Exception ex)
                    {
                        if (m_sReply == null)
                        {
                            m_sReply = "";
                        }
                        throw new System.IO.IOException("Malformed PASV m_sReply: " +
                                m_sReply + " " + ex.ToString());
                    }
                }
            }

            string ipAddress = parts[0] + "." + parts[1] + "." +
            parts[2] + "." + parts[3];

            if (m_bDebugMode)
                Console.WriteLine("IP Address: " + ipAddress);

            // The port is p1 * 256 + p2. For example, "(192,168,1,5,19,137)" gives port 19 * 256 +
            // 137 = 5001.
            int port = (parts[4] << 8) + parts[5];
            if (m_bDebugMode)
                Console.WriteLine("Port: " + port);

            IPAddress oIPAddress = IPAddress.Parse(ipAddress);
            if (m_bDebugMode)
                Console.WriteLine(oIPAddress.ToString());

            Socket socketClient =
                new Socket(AddressFamily.InterNetwork,
                SocketType.Stream, ProtocolType.Tcp);

            IPEndPoint oIPEndPoint = null;
            try
            {
                // The host name that the control connection used takes priority over the address
                // in the PASV reply. A server behind NAT often advertises a private address that
                // cannot be reached from here. The address from the reply is used only when the
                // DNS lookup throws.
                oIPEndPoint = new IPEndPoint(GetRemoteHostAddress(), port);
            }
            catch (Exception)
            {
                oIPEndPoint = new IPEndPoint(oIPAddress, port);
            }
            try
            {
                socketClient.Connect(oIPEndPoint);
            }
            catch (Exception e)
            {
                socketClient.Close();
                throw new System.IO.IOException("Can't connect to remote server " + e.ToString());
            }
            // The data connection is opened here, before LIST, RETR or STOR is sent. The server
            // may not answer those commands until the connection exists, so this order matters.
            return socketClient;
        }//end of CreateDataSocket
    }
}
