// Stand-in for the maker's web services, which can't be had here: a small HTTP server on this
// machine answering, from one data folder, the web methods the programs call on
//   BaseCampServices.asmx/<Method>  (HTTP POST) what BaseCampCommon.DataAccess calls;
//   SecureServices.asmx, AutoloaderServices.asmx  (SOAP) what the Autoloader calls (AutoloaderServices.cs);
//   QuoteService.asmx  (SOAP) what ZALDETIA.RemoteDataAccess calls (QuoteService.cs).
// The data folder:
//   AutoloaderFiles.txt   files ("\name") that the Autoloader needs, one a line
//   ThrottlingMax.txt     most Autoloaders that may run at once (none: no limit)
//   UseBackup.txt         client names that use the backup, one a line
//   Overrides\<AppName>.config   Autoloader configuration overrides of a client
//   Updates\              the current Base Camp files
//   Remote.log            the errors, messages, performance data and Autoloader status that installs send
//   Users.xml, Applications.xml, <application>\, Quotes\, Messages\   see AutoloaderServices.cs and QuoteService.cs
// The integration licence is always refused.
// Start: mono BaseCampWebServices.exe http://127.0.0.1:8731/ <data folder>
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Web;
using System.Xml;

namespace BaseCampWebServices
{
    public partial class Program
    {
        private readonly string m_sDataPath;
        private readonly Dictionary<string, int> m_oThrottlingCounts = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

        public Program(string DataPath)
        {
            m_sDataPath = Path.GetFullPath(DataPath);
        }

        public static void Main(string[] args)
        {
            new Program(args[1]).Start(args[0]);
            Console.WriteLine("Web services stand-in at " + args[0] + " serving " + Path.GetFullPath(args[1]));
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>Answers the calls to the prefix on a background thread until the listener is closed.</summary>
        public HttpListener Start(string Prefix)
        {
            HttpListener oListener = new HttpListener();
            oListener.Prefixes.Add(Prefix);
            oListener.Start();
            new Thread(() => Serve(oListener)) { IsBackground = true }.Start();
            return oListener;
        }

        private void Serve(HttpListener Listener)
        {
            while (Listener.IsListening)
            {
                HttpListenerContext oContext;
                try
                {
                    oContext = Listener.GetContext();
                }
                catch (Exception)
                {
                    return; // the listener was closed
                }
                byte[] bResponse;
                try
                {
                    lock (m_oThrottlingCounts)
                        bResponse = oContext.Request.Headers["SOAPAction"] != null ? AnswerSoap(oContext) : AnswerPost(oContext);
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex.Message);
                    bResponse = Encoding.UTF8.GetBytes(SoapCall.Fault(ex.Message));
                    oContext.Response.StatusCode = 500;
                }
                oContext.Response.ContentType = "text/xml; charset=utf-8";
                oContext.Response.OutputStream.Write(bResponse, 0, bResponse.Length);
                oContext.Response.Close();
            }
        }

        /// <summary>A SOAP call to SecureServices, AutoloaderServices or QuoteService, by the .asmx the path names.</summary>
        private byte[] AnswerSoap(HttpListenerContext Context)
        {
            SoapCall oCall = new SoapCall(Context.Request.InputStream);
            string sService = Path.GetFileNameWithoutExtension(Context.Request.Url.AbsolutePath);
            bool bKnown = sService == "QuoteService" ? AnswerQuoteService(oCall) : AnswerAutoloader(oCall);
            Console.WriteLine(sService + "." + oCall.Method + (bKnown ? "" : ": unknown"));
            if (bKnown)
                return Encoding.UTF8.GetBytes(oCall.Envelope());
            Context.Response.StatusCode = 500;
            return Encoding.UTF8.GetBytes(SoapCall.Fault("Unknown web method " + oCall.Method));
        }

        /// <summary>An HTTP POST to BaseCampServices.asmx/&lt;Method&gt;; the answer is a Result element.</summary>
        private byte[] AnswerPost(HttpListenerContext Context)
        {
            NameValueCollection oValues;
            using (StreamReader oReader = new StreamReader(Context.Request.InputStream))
                oValues = HttpUtility.ParseQueryString(oReader.ReadToEnd());

            string sMethod = Context.Request.Url.Segments[Context.Request.Url.Segments.Length - 1];
            XmlDocument oDoc = new XmlDocument();
            oDoc.AppendChild(oDoc.CreateElement("Result"));
            bool bKnown = Answer(sMethod, oValues, oDoc.DocumentElement);
            Console.WriteLine(sMethod + (bKnown ? "" : ": unknown"));
            Context.Response.StatusCode = bKnown ? 200 : 404;
            return Encoding.UTF8.GetBytes(oDoc.OuterXml);
        }

        private bool Answer(string Method, NameValueCollection Values, XmlElement Result)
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
                    StringBuilder oEntry = new StringBuilder();
                    foreach (string sKey in Values.AllKeys)
                        oEntry.Append(" " + sKey + "=" + Values[sKey]);
                    WriteRemoteLog(Method, oEntry.ToString());
                    return true;
                default:
                    return false;
            }
        }

        private void WriteRemoteLog(string Method, string Entry)
        {
            File.AppendAllText(Path.Combine(m_sDataPath, "Remote.log"), DateTime.Now.ToString("s") + " " + Method + Entry + Environment.NewLine);
        }

        private void AddUpdates(XmlElement Result, bool ForCompare, string[] FilesNeeded)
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

        private string[] Lines(string FileName)
        {
            string sFile = Path.Combine(m_sDataPath, FileName);
            return File.Exists(sFile) ? File.ReadAllLines(sFile) : new string[0];
        }

        /// <summary>A child element in the parent's namespace holding the value as text.</summary>
        private static XmlElement Add(XmlElement Parent, string Name, string Value)
        {
            XmlElement oNode = Parent.OwnerDocument.CreateElement(Name, Parent.NamespaceURI);
            if (Value != null)
                oNode.InnerText = Value;
            Parent.AppendChild(oNode);
            return oNode;
        }
    }
}
