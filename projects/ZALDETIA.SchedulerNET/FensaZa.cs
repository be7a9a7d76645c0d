/*
 * Loads an XML settings document from the text that the Encryption object's Decrypt call returns.
 * It flattens the global and FensaZa application sections into dotted keys in configValues, and
 * builds a SQL Server connection string from the credential and connection nodes those keys point
 * to. loadConfig must run first, since getDebugFlag and getMilenixConnectionString read the static
 * configValues and xSettings it fills. WriteMilenixEvents sends event rows through that connection
 * to a stored procedure and writes to the Windows event log when that fails. SendErrorEmail sends
 * alerts by SMTP.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Net.Mail;
using System.Net;

using TormeVex.Security;


namespace ZALDETIA.SchedulerNET
{
    public static class FensaZa
    {
        /// <summary>
        /// Shared across the process. Entries are replaced by key and never removed, so a repeated
        /// loadConfig keeps keys that the newer document lacks.
        /// </summary>
        public static Dictionary<string, string> configValues = new Dictionary<string, string>();
        /// <summary>
        /// Name path for the recursion in addConfigSettings; each call pushes its node name and
        /// pops it on exit.
        /// </summary>
        private static List<string> configPrefix = new List<string>();
        private static int iCommandTimeout = 300;
        /// <summary>
        /// Holds the parsed document for the XPath lookups in getMilenixConnectionString.
        /// </summary>
        private static XmlDocument xSettings = new XmlDocument();


        public static void loadConfig()
        {
            Encryption encryption = new Encryption();
            // LoadXml throws XmlException if the text Decrypt returns is not a well-formed
            // document, and nothing reaches configValues.
            String encryptConfigFile = encryption.Decrypt("MilenixSettings.config.enc");
            xSettings.LoadXml(encryptConfigFile);
            // A missing section makes SelectSingleNode return null, and addConfigSettings then
            // throws on node.Name.
            addConfigSettings(xSettings.SelectSingleNode("/CONFIGURATION/GlobalSettings"), false);
            // Global settings load first, then the FensaZa application section. Keys are prefixed
            // with the section's node name, so the two sets do not collide.
            addConfigSettings(xSettings.SelectSingleNode("/CONFIGURATION/Applications/Application[@Key='FensaZa']"), false);
        }



        /// <summary>
        /// Flattens attributes into dotted keys. For example, `&lt;Application
        /// Key='FensaZa'&gt;&lt;X Debug="true"/&gt;` yields "Application.FensaZa.Debug" = "true".
        /// </summary>
        private static void addConfigSettings(XmlNode node, bool recursive)
        {
            // Only the outermost call resets the stack, so nested calls extend their caller's
            // path.
            if (!recursive) { configPrefix.Clear(); }
            configPrefix.Add(node.Name);

            String ParentText;
            foreach (XmlNode childNode in node)
            {
                // Text and comment nodes have no attribute collection.
                if (childNode.Attributes == null) { continue; }
                foreach (XmlAttribute attribute in childNode.Attributes)
                {
                    // Prefix
                    ParentText = string.Join(".", configPrefix.ToArray());
                    // For the top-level call the enclosing node is the section itself, so the
                    // Application section's Key='FensaZa' enters every key in that section.
                    if (childNode.ParentNode.Attributes["Key"] != null) { ParentText = ParentText + "." + childNode.ParentNode.Attributes["Key"].Value; }
                    // A child's own Key also joins the key and is itself stored. For example, <C
                    // Key='A' P='1'/> under GlobalSettings gives GlobalSettings.A.P = 1 and
                    // GlobalSettings.A.Key = A.
                    if (childNode.Attributes["Key"] != null) { ParentText = ParentText + "." + childNode.Attributes["Key"].Value; }
                    ParentText = ParentText + "." + attribute.Name;
                    configValues[ParentText] = attribute.Value;
                }
                if (childNode.HasChildNodes)
                {
                    // The child's name is pushed for its descendants, so a grandchild's key is the
                    // name path, then the child's Key, its own Key and the attribute.
                    addConfigSettings(childNode, true);
                }
            }
            configPrefix.RemoveAt(configPrefix.Count - 1);
        }

        /// <summary>
        /// Returns debug flag value from MilenixSettings.config.
        /// </summary>
        /// <returns></returns>
        public static bool getDebugFlag()
        {
            bool bDebug = false;
            // A missing key, or a value bool.TryParse rejects such as "yes", leaves false; "True"
            // and "true" both give true.
            if (configValues.ContainsKey("Application.FensaZa.Debug"))
            {
                bool.TryParse(configValues["Application.FensaZa.Debug"].ToString(), out bDebug);
            }
            return bDebug;
        }
        public static string getMilenixConnectionString()
        {
            XmlNode cred;
            bool bTrustedConnection;
            // Indexing throws KeyNotFoundException unless the application section supplied
            // CredentialKey. An unmatched Key leaves cred null, and the next line throws.
            cred = xSettings.SelectSingleNode("/CONFIGURATION/Credentials/Credential[@Key='" + configValues["Application.FensaZa.CredentialKey"] + "']");
            bool.TryParse(cred.Attributes["TrustedConnection"].InnerText, out bTrustedConnection);

            string conName = "Current_Milenix";
            XmlNode conSetting = xSettings.SelectSingleNode("/CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='" + conName + "']");

            string conStr = "Server=" + conSetting.Attributes["Server"].InnerText;
            conStr += ";Database=" + conSetting.Attributes["Database"].InnerText;
            // An unparsable TrustedConnection counts as false. A trusted result looks like
            // Server=S;Database=D;Trusted_Connection=True;Application Name=FensaZa.
            if (bTrustedConnection == true)
            {
                conStr += ";Trusted_Connection=True";
            }
            else
            {
                conStr += ";uid=" + cred.Attributes["UserID"].InnerText;
                conStr += ";Password=" + cred.Attributes["Password"].InnerText;
            }
            conStr += ";Application Name=FensaZa";

            return conStr;
        }




        /// <summary>
        /// Sends synchronously on port 25 to a fixed recipient; any SmtpException from Send reaches
        /// the caller.
        /// </summary>
        public static void SendErrorEmail(string subject, string body)
        {
            MailMessage startMail = new MailMessage();
            startMail.Subject = subject;
            startMail.To.Add("alerts@plant-mail.example");
            startMail.From = new MailAddress("binservice@plant-mail.example");
            startMail.Body = body;
            SmtpClient smtpClient = new SmtpClient("smtp.plant-mail.example");
            smtpClient.Credentials = new System.Net.NetworkCredential("", "");
            smtpClient.Port = 25;
            smtpClient.Send(startMail);
        }
        

        /// <summary>
        /// Executes stored procedure [dbo].[Write-MilenixEvents] on connection string MilenixConnectionString.
        /// </summary>
        /// <param name="Note"></param>
        /// <param name="ReferenceID"></param>
        /// <param name="ReferenceString"></param>
        /// <param name="ReferenceInt"></param>
        public static void WriteMilenixEvents(string Note, Guid ReferenceID = new Guid(), string ReferenceString = null, int ReferenceInt = -1)
        {
            try
            {
                string procName = "[dbo].[Write-MilenixEvents]";  // Stored procedure call.


                //retrieve the connection string from settings file                
                if (getMilenixConnectionString() == null) { throw new Exception("MilenixConnectionString is NULL."); }

                //create the command parameters
                using (SqlConnection cn = new SqlConnection(getMilenixConnectionString()))
                {
                    cn.Open();

                    using (SqlCommand cmd = new SqlCommand(procName, cn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandTimeout = iCommandTimeout;

                        cmd.Parameters.AddWithValue("@Source", "FensaZa");
                        cmd.Parameters.AddWithValue("@Owner", "Jordan Miller");
                        cmd.Parameters.AddWithValue("@Message", Note);
                        // Optional values still at their defaults (empty GUID, null, -1) are left
                        // out of the call.
                        if (ReferenceID != Guid.Empty) cmd.Parameters.AddWithValue("@RefID", ReferenceID);
                        if (ReferenceString != null) cmd.Parameters.AddWithValue("@RefStr", ReferenceString);
                        if (ReferenceInt != -1) cmd.Parameters.AddWithValue("@RefInt", ReferenceInt);

                        cmd.ExecuteNonQuery();
                        cn.Close();
                    }
                }
            }
            catch (System.Exception ex)
            {
                // Failures here, including a failed settings lookup, go to the Windows event log
                // instead of the caller. Only an exception from WriteEventLog itself propagates.
                WriteEventLog("Error writing to log: \n\n" + ex.ToString(), EventLogEntryType.Error);
            }
            return;
        }

        public static void WriteEventLog(String message, System.Diagnostics.EventLogEntryType type)
        {
            String sSource = "FensaZa";
            String sLog = "Application";
            try
            {
                // Creating the source needs rights the process may lack; any exception is rethrown
                // to the caller.
                if (!EventLog.SourceExists(sSource)) EventLog.CreateEventSource(sSource, sLog);
                EventLog.WriteEntry(sSource, message, type);
            }
            catch (System.Exception e)
            {
                throw e;
            }
        }
        public static void WriteLog(String message)
        {
            WriteEventLog(message, EventLogEntryType.Information);
        }





    }
}
