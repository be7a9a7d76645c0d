/*
 * Enqueue writes each message to its own uniquely named XML file with an attempt count of 0.
 * ProcessQueue later reads every file, sends the message and deletes the file on success. On
 * failure the count in the file goes up by one, and the file is kept for the next run until the
 * count reaches MaxSendAttempts. Enqueue is static and needs only the app path, so mail can be
 * queued without an EmailQueue object.
 */
using System;
using System.IO;
using System.Net.Mail;
using System.Xml;

namespace BaseCampCommon
{
    /// <summary>
    /// E-mail waiting to be sent, one XML file per message in the app folder's EmailQueue folder. ProcessQueue
    /// sends them through the SMTP server of the program's configuration (system.net/mailSettings); a message
    /// that fails MaxSendAttempts times is dropped.
    /// </summary>
    public class EmailQueue
    {
        private string m_sQueuePath;
        private int m_iMaxSendAttempts;
        private Guid m_gInstallGuid;

        public EmailQueue(string AppPath, int MaxSendAttempts, Guid InstallGuid)
        {
            m_sQueuePath = Path.Combine(AppPath, "EmailQueue");
            m_iMaxSendAttempts = MaxSendAttempts;
            m_gInstallGuid = InstallGuid;
        }

        public static void Enqueue(string AppPath, string To, string Subject, string Body)
        {
            string sQueuePath = Path.Combine(AppPath, "EmailQueue");
            // CreateDirectory does nothing when the folder already exists.
            Directory.CreateDirectory(sQueuePath);

            XmlDocument oDoc = new XmlDocument();
            XmlElement oRoot = oDoc.CreateElement("Email");
            oDoc.AppendChild(oRoot);
            oRoot.SetAttribute("Attempts", "0");
            ClientConfigList.Add(oRoot, "To", To);
            ClientConfigList.Add(oRoot, "Subject", Subject);
            ClientConfigList.Add(oRoot, "Body", Body);
            // A new GUID per file keeps messages from overwriting each other.
            oDoc.Save(Path.Combine(sQueuePath, Guid.NewGuid().ToString() + ".xml"));
        }

        public void ProcessQueue()
        {
            // No folder means nothing has been queued.
            if (!Directory.Exists(m_sQueuePath)) return;

            foreach (string sFile in Directory.GetFiles(m_sQueuePath, "*.xml"))
            {
                XmlDocument oDoc = new XmlDocument();
                oDoc.Load(sFile);
                XmlElement oRoot = oDoc.DocumentElement;
                try
                {
                    using (SmtpClient oClient = new SmtpClient())
                    using (MailMessage oMessage = new MailMessage())
                    {
                        // Recipients are split at ';' or ',', with empty entries dropped and each
                        // entry trimmed. An invalid address throws and counts as a failed attempt.
                        foreach (string sTo in ClientConfigList.Text(oRoot, "To").Split(new char[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
                            oMessage.To.Add(sTo.Trim());
                        if (oMessage.From == null)
                            oMessage.From = new MailAddress("basecamp@" + Environment.MachineName);
                        oMessage.Subject = ClientConfigList.Text(oRoot, "Subject");
                        // Every body starts with the install GUID on its own line.
                        oMessage.Body = "Install " + m_gInstallGuid + Environment.NewLine + ClientConfigList.Text(oRoot, "Body");
                        oClient.Send(oMessage);
                    }
                    File.Delete(sFile);
                }
                catch (Exception)
                {
                    int iAttempts = int.Parse(oRoot.GetAttribute("Attempts")) + 1;
                    // Example with MaxSendAttempts 3: the first two failures write 1 and then 2,
                    // and the third deletes the file, so a message is tried three times. A value
                    // of 1 or less deletes the file on its first failure.
                    if (iAttempts >= m_iMaxSendAttempts)
                    {
                        File.Delete(sFile);
                    }
                    else
                    {
                        oRoot.SetAttribute("Attempts", iAttempts.ToString());
                        oDoc.Save(sFile);
                    }
                }
            }
        }
    }
}
