using System;
using System.IO;
using System.Xml;
using System.Text;

namespace ZALDETIA.AutoloaderLib
{
	/// <summary>
	/// Appends timestamped lines to a log whose name comes from autoloader.config in appPath. On
	/// construction, it moves a log that is a week old aside.
	/// </summary>
	public class LogUtility
	{
		const string sConfigFileName = "autoloader.config";
		string sAppPath;
		string sFullLogFilePath;

		public LogUtility(string appPath)
		{
			string sLogFileName = "";

			//Must check to see if appPath has the ending
			//slash
			if (appPath.EndsWith("\\"))
			{
				sAppPath = appPath;
			}
			else
			{
				sAppPath = appPath + "\\";
			}
			sLogFileName = ParseConfigFile();

			sFullLogFilePath = sAppPath + sLogFileName;

			this.CheckLogFileAge();
		}

		/// <summary>
		/// Reads the date from the first line's "[...]" prefix. An empty file makes ReadLine return
		/// null, and that is caught by the try. Note that Replace swaps every "log" in the file
		/// name only, so the backup name depends on that text.
		/// </summary>
		private void CheckLogFileAge()
		{
			const int DAYS_TIL_ROTATE_LOG = 7;

			if (File.Exists(this.sFullLogFilePath))
			{
				StreamReader srLogFile = new StreamReader(this.sFullLogFilePath);
				string strFirstLine = srLogFile.ReadLine();
				srLogFile.Close();
				try
				{
					string strDateTime = strFirstLine.Substring(1, strFirstLine.IndexOf("]")-1);
					DateTime logFileDate = DateTime.Parse(strDateTime);
					DateTime logFileDatePlus30 = logFileDate.AddDays(DAYS_TIL_ROTATE_LOG);
					// Rotates once the first entry is at least 7 days old. The old .bak is deleted
					// first because MoveTo fails if the target exists.
					if (logFileDatePlus30 <= DateTime.Today)
					{
						FileInfo fileInfo = new FileInfo(sFullLogFilePath);
						string newFileName = Path.Combine(Path.GetDirectoryName(this.sFullLogFilePath), Path.GetFileName(this.sFullLogFilePath).Replace("log", "bak"));
						//Delete the previous backup file
						if (File.Exists(newFileName))
						{
							FileInfo backupFileInfo = new FileInfo(newFileName);
							backupFileInfo.Delete();
						}

						fileInfo.MoveTo(newFileName);
					}
				}
				catch
				{
				}

			}

		}

		public void PostMessage(string errorDescription, string errorSource)
		{
			string logEntry;

			StringBuilder sb = new StringBuilder();

			// The timestamp uses the current culture, so it must stay parseable by DateTime.Parse
			// in CheckLogFileAge under the same culture.
			logEntry = "[" + DateTime.Now.ToString() + "] ";

			sb.Append(logEntry);
			sb.Append(errorDescription);
			sb.Append(" (");
			sb.Append(errorSource);
			sb.Append(")");

		
			if (!File.Exists(this.sFullLogFilePath))
			{
				StreamWriter sw = new StreamWriter(this.sFullLogFilePath, false);
				sw.WriteLine(sb.ToString());
				sw.Flush();
				sw.Close();
				sw = null;
				
				return;
			}
			StreamWriter sw2 = new StreamWriter(this.sFullLogFilePath, true);
			sw2.WriteLine(sb.ToString());
			sw2.Flush();
			sw2.Close();
			sw2 = null;
			
		}

		//Will attempt to parse the LogFileName out of the
		//Autoloader.config file.  If file is not found or
		//LogFileName not found, will return a default LogFileName
		private string ParseConfigFile()
		{
			string sReturnValue = "";
			FileInfo fileInfo;
			FileStream fs;
			byte[] arr;
			string sDocument;
			XmlDocument fileDoc;
			XmlNode rootNode;
			XmlNode autoloaderNode;
			bool bFoundTag = false;

			string fullconfigFilePath = sAppPath + sConfigFileName;
			try
			{
				//Open Up the Config File
				fileInfo = new FileInfo(fullconfigFilePath);
			
				fs = fileInfo.OpenRead();
				arr = new byte[(int)fs.Length];

				fs.Read(arr, 0, (int)fs.Length);
				sDocument = Encoding.ASCII.GetString(arr);

				//Close the stream object
				fs.Close();
			
				fileDoc = new XmlDocument();
				fileDoc.XmlResolver = null;
				fileDoc.LoadXml(sDocument);

				//Get Root Node
				rootNode = fileDoc.DocumentElement;
			
				//Import all the childnodes of this particular node list
				foreach(XmlNode node in rootNode.ChildNodes)
				{
			
					if(node.Attributes!=null && node.Attributes["LogFileName"]!=null)
					{
						autoloaderNode = node;
						sReturnValue = autoloaderNode.Attributes["LogFileName"].Value;
						bFoundTag = true;
						break;	
					}
				}
			}
			catch
			{
				bFoundTag = false;
			}
			if (!bFoundTag)
			{
				sReturnValue = "autoloader.log";
			}

			return sReturnValue;
		}
	}
}
