/*
 * Holds every setting for one mail send: server, port, addresses, body, credentials, SSL,
 * priority, timeout, attachments and linked resources. The constructor sets each string to empty
 * and each list to a new empty list, so the send step can test them with IsNullOrEmpty or Count.
 * CCList is the one collection left null.
 */
using System.Collections.Generic;
using System.Net.Mail;

namespace TormeVex.Email
{
    public class EmailOptions
    {
        public EmailOptions()
        {
            this.EmailServer = string.Empty;
            this.Message = string.Empty;
            this.Subject = string.Empty;
            this.To = string.Empty;
            this.From = string.Empty;
            this.AuthUserName = string.Empty;
            this.AuthPassword = string.Empty;
            this.CC = string.Empty;
            this.LinkedResources = new List<LinkedResource>();
            this.Attachments = new List<Attachment>();
            this.BCC = string.Empty;
            // Only values above zero are applied to the client, so -1 keeps the client's own
            // timeout; PortNumber's default of 0 follows the same rule.
            this.TimeOut = -1;
        }

        public bool IsHTML { get; set; }
        public string EmailServer { get; set; }
        public int PortNumber { get; set; }
        public string Message { get; set; }
        public string Subject { get; set; }
        public string To { get; set; }
        public string From { get; set; }
        public string AuthUserName { get; set; }
        public string AuthPassword { get; set; }
        public bool UseSsl { get; set; }
        public string CC { get; set; }
        public List<string> CCList { get; set; }
        public List<LinkedResource> LinkedResources { get; set; }
        public List<Attachment> Attachments { get; set; }
        public MailPriority Priority { get; set; }
        public string BCC { get; set; }
        public int TimeOut { get; set; }
    }
}
