/*
 * Wraps each web method in a static function. Each one builds form name-value pairs, posts them
 * through Call and, on success, reads the result's child elements into out or ref parameters or
 * into the lists passed in. Call turns every failure into a ReturnCodes value instead of throwing.
 * Logged writes any failing code to the error log and returns it unchanged. Result is read only
 * after Success, because Call leaves it null otherwise.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Net;
using System.Text;
using System.Xml;

namespace BaseCampCommon
{
    /// <summary>
    /// Calls to the Base Camp web services (BaseCampServices.asmx): each web method is an HTTP POST of its
    /// form values to WebServices + "/" + method name, answered by an XML document whose root holds the results.
    /// </summary>
    public static class DataAccess
    {
        /// <summary>
        /// The timeout for each request, 60 seconds, applied by TimedWebClient.
        /// </summary>
        private const int TIMEOUT_MS = 60000;

        public static ReturnCodes IsAlive(string WebServices)
        {
            XmlElement oResult;
            ReturnCodes iReturn = Call(WebServices, "IsAlive", out oResult);
            // A reply that parses but does not say exactly "true" counts as a server error.
            if (iReturn == ReturnCodes.Success && Value(oResult, "IsAlive") != "true")
                iReturn = ReturnCodes.ServerError;
            return iReturn;
        }

        public static void WriteRemoteError(Exception ex, bool SecuritySensitive, Guid InstallGuid, LogFile ErrorLog, string WebServices)
        {
            XmlElement oResult;
            // The return code is discarded, so the caller gets no result from this report. The
            // full exception text, including its stack trace, is sent.
            Call(WebServices, "WriteRemoteError", out oResult, "InstallGuid", InstallGuid.ToString(), "SecuritySensitive", SecuritySensitive.ToString(),
                "Machine", Environment.MachineName, "Error", ex == null ? string.Empty : ex.ToString());
        }

        public static ReturnCodes WriteRemoteMessage(Guid InstallGuid, string Message, LogFile ErrorLog, string WebServices)
        {
            XmlElement oResult;
            return Logged(ErrorLog, "WriteRemoteMessage", Call(WebServices, "WriteRemoteMessage", out oResult, "InstallGuid", InstallGuid.ToString(), "Message", Message));
        }

        public static ReturnCodes GetBaseCampIntegrationLicense(ref BaseCampIntegrationLicense License, LogFile ErrorLog, Guid InstallGuid, string WebServices)
        {
            XmlElement oResult;
            ReturnCodes iReturn = Logged(ErrorLog, "GetBaseCampIntegrationLicense", Call(WebServices, "GetBaseCampIntegrationLicense", out oResult, "InstallGuid", InstallGuid.ToString()));
            // On failure License keeps its old values. On success a missing or non-numeric count
            // becomes 0.
            if (iReturn == ReturnCodes.Success)
            {
                License.IntegrationName = Value(oResult, "IntegrationName");
                int.TryParse(Value(oResult, "LicensedUsers"), out License.LicensedUsers);
            }
            return iReturn;
        }

        public static ReturnCodes GetBaseCampIntegrationFileList(ref BaseCampIntegrationFileList FileList, bool ForCompare, string[] FilesNeeded, LogFile ErrorLog, Guid InstallGuid, string WebServices)
        {
            XmlElement oResult;
            ReturnCodes iReturn = Logged(ErrorLog, "GetBaseCampIntegrationFileList", Call(WebServices, "GetBaseCampIntegrationFileList", out oResult, "InstallGuid", InstallGuid.ToString(),
                "ForCompare", ForCompare.ToString(), "FilesNeeded", FilesNeeded == null ? string.Empty : string.Join("|", FilesNeeded)));
            if (iReturn == ReturnCodes.Success)
            {
                // Files are appended to FileList, which is not cleared first. FromBase64String
                // throws on invalid data, and nothing here catches that exception.
                foreach (XmlElement oNode in oResult.SelectNodes("File"))
                {
                    BaseCampIntegrationFile oFile = new BaseCampIntegrationFile();
                    oFile.FileName = oNode.GetAttribute("Name");
                    oFile.FileVersion = oNode.GetAttribute("Version");
                    oFile.FileData = Convert.FromBase64String(oNode.InnerText);
                    FileList.Add(oFile);
                }
            }
            return iReturn;
        }

        public static ReturnCodes GetBaseCampFileList(BaseCampFileList FileList, bool ForCompare, string[] FilesNeeded, LogFile ErrorLog, Guid InstallGuid, string WebServices, string ServiceVersion, string TrayVersion)
        {
            XmlElement oResult;
            ReturnCodes iReturn = Logged(ErrorLog, "GetBaseCampFileList", Call(WebServices, "GetBaseCampFileList", out oResult, "InstallGuid", InstallGuid.ToString(),
                "ForCompare", ForCompare.ToString(), "FilesNeeded", FilesNeeded == null ? string.Empty : string.Join("|", FilesNeeded),
                "ServiceVersion", ServiceVersion, "TrayVersion", TrayVersion));
            if (iReturn == ReturnCodes.Success)
            {
                foreach (XmlElement oNode in oResult.SelectNodes("File"))
                {
                    BaseCampFile oFile = new BaseCampFile();
                    oFile.FileName = oNode.GetAttribute("Name");
                    // GetAttribute gives an empty string for a missing attribute, so long.Parse
                    // and FromBase64String throw when Length or Hash is missing or malformed.
                    oFile.FileLength = long.Parse(oNode.GetAttribute("Length"));
                    oFile.FileHash = Convert.FromBase64String(oNode.GetAttribute("Hash"));
                    oFile.FileData = Convert.FromBase64String(oNode.InnerText);
                    FileList.Add(oFile);
                }
            }
            return iReturn;
        }

        /// <summary>Sets Rec.UseBackup from the web services.</summary>
        public static ReturnCodes GetUseBackupStatus(Guid InstallGuid, ClientConfig Rec, LogFile ErrorLog, string WebServices)
        {
            XmlElement oResult;
            ReturnCodes iReturn = Logged(ErrorLog, "GetUseBackupStatus", Call(WebServices, "GetUseBackupStatus", out oResult, "InstallGuid", InstallGuid.ToString(), "ClientName", Rec.ClientName));
            if (iReturn == ReturnCodes.Success)
                Rec.UseBackup = Value(oResult, "UseBackup") == "true";
            return iReturn;
        }

        /// <summary>The Autoloader configuration that overrides the client's own for this application (XML, or empty).</summary>
        public static ReturnCodes AutoloaderConfigOverridesGetRecordsByAppName(string AppName, LogFile ErrorLog, string WebServices, out string AppSpecificValues, Guid InstallGuid)
        {
            XmlElement oResult;
            ReturnCodes iReturn = Logged(ErrorLog, "AutoloaderConfigOverridesGetRecordsByAppName", Call(WebServices, "AutoloaderConfigOverridesGetRecordsByAppName", out oResult,
                "InstallGuid", InstallGuid.ToString(), "AppName", AppName));
            // On failure the out value is an empty string rather than null.
            AppSpecificValues = iReturn == ReturnCodes.Success ? Value(oResult, "Values") : string.Empty;
            return iReturn;
        }

        public static ReturnCodes CheckForThrottling(out int ThrottlingMax, out int ThrottlingCurrent, ClientConfig Rec, LogFile ErrorLog, string WebServices, Guid InstallGuid)
        {
            XmlElement oResult;
            // A value of -1 in both outputs marks counts that were not obtained.
            ThrottlingMax = -1;
            ThrottlingCurrent = -1;
            ReturnCodes iReturn = Logged(ErrorLog, "CheckForThrottling", Call(WebServices, "CheckForThrottling", out oResult, "InstallGuid", InstallGuid.ToString(), "ClientName", Rec.ClientName));
            if (iReturn == ReturnCodes.Success)
            {
                // int.Parse throws on a missing or non-numeric value, and that exception is not
                // turned into a return code.
                ThrottlingMax = int.Parse(Value(oResult, "Max"));
                ThrottlingCurrent = int.Parse(Value(oResult, "Current"));
            }
            return iReturn;
        }

        public static ReturnCodes IncrementThrottlingCount(ClientConfig Rec, LogFile ErrorLog, string WebServices, Guid InstallGuid)
        {
            XmlElement oResult;
            return Logged(ErrorLog, "IncrementThrottlingCount", Call(WebServices, "IncrementThrottlingCount", out oResult, "InstallGuid", InstallGuid.ToString(), "ClientName", Rec.ClientName));
        }

        public static ReturnCodes DecrementThrottlingCount(ClientConfig Rec, LogFile ErrorLog, string WebServices, Guid InstallGuid)
        {
            XmlElement oResult;
            return Logged(ErrorLog, "DecrementThrottlingCount", Call(WebServices, "DecrementThrottlingCount", out oResult, "InstallGuid", InstallGuid.ToString(), "ClientName", Rec.ClientName));
        }

        /// <summary>Fills FileList with the files ("\name", under the client folder) that the Autoloader needs to run.</summary>
        public static ReturnCodes GetAutoloaderFilesList(List<string> FileList, LogFile ErrorLog, string WebServices, Guid InstallGuid)
        {
            XmlElement oResult;
            ReturnCodes iReturn = Logged(ErrorLog, "GetAutoloaderFilesList", Call(WebServices, "GetAutoloaderFilesList", out oResult, "InstallGuid", InstallGuid.ToString()));
            if (iReturn == ReturnCodes.Success)
            {
                foreach (XmlNode oNode in oResult.SelectNodes("File"))
                    FileList.Add(oNode.InnerText);
            }
            return iReturn;
        }

        public static ReturnCodes SubmitPerformanceData(Guid InstallGuid, string PerformanceData, LogFile ErrorLog, string WebServices)
        {
            XmlElement oResult;
            return Logged(ErrorLog, "SubmitPerformanceData", Call(WebServices, "SubmitPerformanceData", out oResult, "InstallGuid", InstallGuid.ToString(), "Data", PerformanceData));
        }

        private static ReturnCodes Logged(LogFile ErrorLog, string Method, ReturnCodes ReturnCode)
        {
            // A success or a null log writes nothing. The code is returned as given, so calls can
            // be wrapped inline.
            if (ReturnCode != ReturnCodes.Success && ErrorLog != null)
                ErrorLog.Write("Web method " + Method + ": " + ReturnCode);
            return ReturnCode;
        }

        private static ReturnCodes Call(string WebServices, string Method, out XmlElement Result, params string[] NamesAndValues)
        {
            Result = null;
            try
            {
                NameValueCollection oValues = new NameValueCollection();
                // NamesAndValues alternates names and values. Each pair becomes one form field,
                // and a null value is sent as empty.
                for (int i = 0; i < NamesAndValues.Length; i += 2)
                    oValues.Add(NamesAndValues[i], NamesAndValues[i + 1] ?? string.Empty);

                byte[] bResponse;
                using (TimedWebClient oClient = new TimedWebClient())
                {
                    // TrimEnd stops a base address that ends in '/' from producing a double slash
                    // before the method name. UploadValues sends the fields form-url-encoded.
                    bResponse = oClient.UploadValues(WebServices.TrimEnd('/') + "/" + Method, "POST", oValues);
                }

                XmlDocument oDoc = new XmlDocument();
                // The reply is decoded as UTF-8 whatever encoding it declares.
                oDoc.LoadXml(Encoding.UTF8.GetString(bResponse));
                Result = oDoc.DocumentElement;
                return ReturnCodes.Success;
            }
            catch (WebException ex)
            {
                // A WebException with a response means the server answered with an error status,
                // so the code is ServerError. Without a response the request got no answer (no
                // connection, a name lookup failure or a timeout), so the code is NetworkProblems.
                return ex.Response == null ? ReturnCodes.NetworkProblems : ReturnCodes.ServerError;
            }
            catch (XmlException)
            {
                // A reply that is not well-formed XML is treated as a server fault.
                return ReturnCodes.ServerError;
            }
            catch (Exception)
            {
                // no or a bad web services address
                return ReturnCodes.NetworkProblems;
            }
        }

        private static string Value(XmlElement Result, string Name)
        {
            // A missing result element reads as an empty string.
            return ClientConfigList.Text(Result, Name);
        }

        /// <summary>
        /// WebClient exposes no timeout, so the request it creates is given one here.
        /// </summary>
        private class TimedWebClient : WebClient
        {
            protected override WebRequest GetWebRequest(Uri address)
            {
                WebRequest oRequest = base.GetWebRequest(address);
                oRequest.Timeout = TIMEOUT_MS;
                return oRequest;
            }
        }
    }
}
