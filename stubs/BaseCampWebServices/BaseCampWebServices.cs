// Stand-in for the maker's Base Camp web services (BaseCampServices.asmx), which can't be had here: a small
// HTTP server on this machine answering the web methods that BaseCampCommon.DataAccess calls, from a data folder:
//   AutoloaderFiles.txt   files ("\name") that the Autoloader needs, one a line
//   ThrottlingMax.txt     most Autoloaders that may run at once (none: no limit)
//   UseBackup.txt         client names that use the backup, one a line
//   Overrides\<AppName>.config   Autoloader configuration overrides of a client
//   Updates\              the current Base Camp files
//   Remote.log            the errors, messages and performance data that installs send
// The integration licence is always refused.
// Start: mono BaseCampWebServices.exe http://127.0.0.1:8731/BaseCampWebServices/BaseCampServices.asmx/ <data folder>
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using System.Xml;

namespace BaseCampWebServices
{
    public static class Program
    {
        private static string m_sDataPath;
        private static readonly Dictionary<string, int> m_oThrottlingCounts = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

        public static void Main(string[] args)
        {
            m_sDataPath = Path.GetFullPath(args[1]);
            HttpListener oListener = new HttpListener();
            oListener.Prefixes.Add(args[0]);
            oListener.Start();
            Console.WriteLine("Base Camp web services stand-in at " + args[0] + " serving " + m_sDataPath);

            while (true)
            {
                HttpListenerContext oContext = oListener.GetContext();
                try
                {
                    NameValueCollection oValues;
                    using (StreamReader oReader = new StreamReader(oContext.Request.InputStream))
                        oValues = HttpUtility.ParseQueryString(oReader.ReadToEnd());

                    string sMethod = oContext.Request.Url.Segments[oContext.Request.Url.Segments.Length - 1];
                    XmlDocument oDoc = new XmlDocument();
                    oDoc.AppendChild(oDoc.CreateElement("Result"));
                    bool bKnown;
                    lock (m_oThrottlingCounts)
                        bKnown = Answer(sMethod, oValues, oDoc.DocumentElement);
                    Console.WriteLine(sMethod + (bKnown ? "" : ": unknown"));

                    byte[] bResponse = Encoding.UTF8.GetBytes(oDoc.OuterXml);
                    oContext.Response.StatusCode = bKnown ? 200 : 404;
                    oContext.Response.ContentType = "text/xml";
                    oContext.Response.OutputStream.Write(bResponse, 0, bResponse.Length);
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex.Message);
                    oContext.Response.StatusCode = 500;
                }
                oContext.Response.Close();
            }
        }

        private static bool Answer(string Method, NameValueCollection Values, XmlElement Result)
        {
            string sClient = Values["ClientName"] ?? string.Empty;
            int iCount;
            m_oThrottlingCounts.TryGetValue(sClient, out iCount);

            switch (Method)
            {
                case "IsAlive":
                    Add(Result, "IsAlive", "true");
                    return true;
                case "GetAutoloaderFilesList":
                    foreach (string sFile in Lines("AutoloaderFiles.txt"))
                        Add(Result, "File", sFile);
                    return true;
                case "CheckForThrottling":
                    string[] sMax = Lines("ThrottlingMax.txt");
                    Add(Result, "Max", sMax.Length > 0 ? sMax[0] : "-1");
                    Add(Result, "Current", iCount.ToString());
                    return true;
                case "IncrementThrottlingCount":
                    m_oThrottlingCounts[sClient] = iCount + 1;
                    return true;
                case "DecrementThrottlingCount":
                    m_oThrottlingCounts[sClient] = Math.Max(0, iCount - 1);
                    return true;
                case "GetUseBackupStatus":
                    Add(Result, "UseBackup", Array.Exists(Lines("UseBackup.txt"), s => s.Equals(sClient, StringComparison.OrdinalIgnoreCase)) ? "true" : "false");
                    return true;
                case "AutoloaderConfigOverridesGetRecordsByAppName":
                    string sOverride = Path.Combine(Path.Combine(m_sDataPath, "Overrides"), Path.GetFileName(Values["AppName"] ?? string.Empty) + ".config");
                    Add(Result, "Values", File.Exists(sOverride) ? File.ReadAllText(sOverride) : string.Empty);
                    return true;
                case "GetBaseCampFileList":
                    AddUpdates(Result, Values["ForCompare"] == "True", (Values["FilesNeeded"] ?? string.Empty).Split('|'));
                    return true;
                case "GetBaseCampIntegrationLicense":
                    Add(Result, "IntegrationName", string.Empty);
                    Add(Result, "LicensedUsers", "0");
                    return true;
                case "GetBaseCampIntegrationFileList":
                    return true;
                case "WriteRemoteError":
                case "WriteRemoteMessage":
                case "SubmitPerformanceData":
                    StringBuilder oEntry = new StringBuilder(DateTime.Now.ToString("s") + " " + Method);
                    foreach (string sKey in Values.AllKeys)
                        oEntry.Append(" " + sKey + "=" + Values[sKey]);
                    File.AppendAllText(Path.Combine(m_sDataPath, "Remote.log"), oEntry.ToString() + Environment.NewLine);
                    return true;
                default:
                    return false;
            }
        }

        private static void AddUpdates(XmlElement Result, bool ForCompare, string[] FilesNeeded)
        {
            string sUpdates = Path.Combine(m_sDataPath, "Updates");
            if (!Directory.Exists(sUpdates)) return;

            foreach (string sFile in Directory.GetFiles(sUpdates))
            {
                string sName = "\\" + Path.GetFileName(sFile);
                if (!ForCompare && Array.IndexOf(FilesNeeded, sName) < 0) continue;

                byte[] bData = File.ReadAllBytes(sFile);
                XmlElement oFile = Add(Result, "File", ForCompare ? string.Empty : Convert.ToBase64String(bData));
                oFile.SetAttribute("Name", sName);
                oFile.SetAttribute("Length", bData.Length.ToString());
                using (MD5 oMD5 = MD5.Create())
                    oFile.SetAttribute("Hash", Convert.ToBase64String(oMD5.ComputeHash(bData)));
            }
        }

        private static string[] Lines(string FileName)
        {
            string sFile = Path.Combine(m_sDataPath, FileName);
            return File.Exists(sFile) ? File.ReadAllLines(sFile) : new string[0];
        }

        private static XmlElement Add(XmlElement Parent, string Name, string Value)
        {
            XmlElement oNode = Parent.OwnerDocument.CreateElement(Name);
            oNode.InnerText = Value;
            Parent.AppendChild(oNode);
            return oNode;
        }
    }
}
