/*
 * Sends one SMTP mail message and reports the outcome as a bool, with failure details written to
 * an error string instead of thrown. The public EmailMessage overloads fill in a default server
 * and sender where none is given, open ArrayLists of file paths as Attachment objects, and dispose
 * those attachments after the send. They funnel into a private overload that copies the arguments
 * into an EmailOptions. EmailMessage(EmailOptions, ref string) then builds the MailMessage,
 * configures SmtpClient and sends it. Exceptions at either level are caught and turned into text
 * by CreateErrorMessage, which follows the chain of inner exceptions to a fixed depth.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Net.Mail;
using System.Net;
using System.Text;

namespace TormeVex.Email
{
    public class clsEmail
    {
        /// <summary>
        /// Caps how many exceptions CreateErrorMessage writes, counting the outer one; in a chain
        /// of seven nested exceptions only the first five appear.
        /// </summary>
        private const int MaxErrorDepth = 5;
        #region Public Methods
        /// <summary>
        /// Goes through the four-string overload with the default server and sender, then on to
        /// normal priority.
        /// </summary>
        public static bool EmailMessage(string Message, string Subject)
        {
            return EmailMessage("smtp.mailhost.example", Message, Subject, "support@mailsender.example");
        }

        public static bool EmailMessage(string Message, string Subject, string To)
        {
            return EmailMessage("smtp.mailhost.example", Message, Subject, To);
        }

        /// <summary>
        /// The default server is fixed here; From and priority pass through unchanged.
        /// </summary>
        public static bool EmailMessage(string Message, string Subject, string To, string From, MailPriority priority)
        {
            return EmailMessage("smtp.mailhost.example", Message, Subject, To, From, priority);
        }

        public static bool EmailMessage(string EmailServer, string Message, string Subject, string To)
        {
            return EmailMessage(EmailServer, Message, Subject, To, "support@mailsender.example");
        }

        public static bool EmailMessage(string EmailServer, string Message, string Subject, string To, string From)
        {
            // A null or empty From is replaced by the default sender only on this path; the other
            // overloads that take From pass it on as given, and the send step reports an empty
            // From as a failure when MailAddress rejects it.
            return EmailMessage(EmailServer, Message, Subject, To, string.IsNullOrEmpty(From) ? "support@mailsender.example" : From, MailPriority.Normal);
        }

        public static bool EmailMessage(string EmailServer, string Message, string Subject, string To, string From, MailPriority priority)
        {
            // Both nulls after From bind as a string cc and a null attachment list, so this
            // resolves to the overload with user name and password, with no cc, attachments or
            // credentials.
            return EmailMessage(EmailServer, Message, Subject, To, From, null, null, priority, null, null);
        }

        public static bool EmailMessage(string EmailServer, string Message, string Subject, string To, string From, ArrayList cc, ArrayList Attachments, MailPriority priority, ref string EmailErrorMessage)
        {
            // Empty credentials mean the send step sets no NetworkCredential; SSL is off.
            return EmailMessage(EmailServer, Message, Subject, To, From, cc, Attachments, priority, ref EmailErrorMessage, string.Empty, string.Empty, false);
        }

        public static bool EmailMessage(string EmailServer, string Message, string Subject, string To, string From, ArrayList cc, ArrayList Attachments, MailPriority priority, ref string EmailErrorMessage, string Username, string Password, bool UseSsl)
        {
            // Attachments built here are disposed in the finally block whether the send succeeds
            // or throws.
            var attachments = new List<Attachment>();
            try
            {
                if (Attachments != null)
                {
                    // Each element is cast to string and opened as a file; a non-string element or
                    // a missing file throws here, outside any catch, so that exception reaches the
                    // caller instead of being returned in EmailErrorMessage.
                    foreach (string item in Attachments)
                        attachments.Add(new Attachment(item));
                }
                // The ArrayList cc goes into the list slot and the string cc is null; port -1
                // leaves the client's default port.
                return EmailMessage(false, EmailServer, Message, Subject, To, From, null, cc, null, attachments, priority, Username, Password, ref EmailErrorMessage, UseSsl, -1);
            }
            finally
            {
                // Closes the files opened for the attachments, including those created before a
                // later path failed to open.
                foreach (Attachment item in attachments)
                    item.Dispose();
            }
        }

        public static bool EmailMessage(string EmailServer, string Message, string Subject, string To, string From, string cc, ArrayList Attachments,
                                        MailPriority priority, ref string EmailErrorMessage)
        {
            var attachments = new List<Attachment>();
            try
            {
                if (Attachments != null)
                {
                    foreach (string item in Attachments)
                        attachments.Add(new Attachment(item));
                }
                // Here cc is a single string passed as is, the list slot is null, and no
                // credentials or SSL are used.
                return EmailMessage(false, EmailServer, Message, Subject, To, From, cc, null, null, attachments, priority, null, null, ref EmailErrorMessage, false, -1);
            }
            finally
            {
                foreach (Attachment item in attachments)
                    item.Dispose();
            }
        }

        public static bool EmailMessage(string EmailServer, string Message, string Subject, string To, string From, string cc, ArrayList Attachments, MailPriority priority, string AuthUserName, string AuthPassword)
        {
            List<Attachment> _attachments = new List<Attachment>();
            try
            {
                if (Attachments != null)
                {
                    foreach (string item in Attachments)
                        _attachments.Add(new Attachment(item));
                }
                // Continues through the bool-first overload with plain text and no linked
                // resources; that overload discards the error text.
                return EmailMessage(false, EmailServer, Message, Subject, To, From, cc, null, _attachments, priority, AuthUserName, AuthPassword);
            }
            finally
            {
                foreach (Attachment item in _attachments)
                    item.Dispose();
            }
        }

        /// <summary>
        /// The error text is collected into a local and dropped, so callers of this overload only
        /// see the bool.
        /// </summary>
        public static bool EmailMessage(bool IsHTML, string EmailServer, string Message, string Subject, string To, string From, string cc, List<LinkedResource> LinkedResources, List<Attachment> Attachments, MailPriority priority, string AuthUserName, string AuthPassword)
        {
            string str = "";
            // SSL off and port -1, so the client keeps its default port.
            return EmailMessage(IsHTML, EmailServer, Message, Subject, To, From, cc, null, LinkedResources, Attachments, priority, AuthUserName, AuthPassword, ref str, false, -1);
        }

        /// <summary>
        /// Email the specified Message
        /// </summary>
        /// <param name="Message">Message to send</param>
        /// <param name="Subject">Subject of message</param>
        /// <param name="To">To address</param>
        /// <param name="PortNumber">Port number for sending mail.</param>
        /// <returns>boolean result indicating successful delivery or not</returns>
        public static bool EmailMessage(string Message, string Subject, string To, int PortNumber)
        {
            // Only the server is defaulted here; the next overload also defaults the sender.
            return EmailMessage("smtp.mailhost.example", Message, Subject, To, PortNumber);
        }

        /// <summary>
        /// Email the specified Message
        /// </summary>
        /// <param name="EmailServer">Name of email server to use for sending email</param>
        /// <param name="Message">Message to send</param>
        /// <param name="Subject">Subject of message</param>
        /// <param name="To">To address</param>
        /// <param name="PortNumber">Port number for sending mail.</param>
        /// <returns>boolean result indicating successful delivery or not</returns>
        public static bool EmailMessage(string EmailServer, string Message, string Subject, string To, int PortNumber)
        {
            string _error = "";
            // Default sender, no cc or attachments and normal priority; the error text is dropped.
            return EmailMessage(EmailServer, Message, Subject, To, "support@mailsender.example", null, null, MailPriority.Normal, ref _error, PortNumber);
        }

        /// <summary>
        /// Email the specified Message
        /// </summary>
        /// <param name="EmailServer">Name of email server to use for sending email</param>
        /// <param name="Message">Message to send</param>
        /// <param name="Subject">Subject of message</param>
        /// <param name="To">To address</param>
        /// <param name="From">From address</param>
        /// <param name="cc">Carbon copy to recipients</param>
        /// <param name="Attachments">Array list of paths where the file attachments are located</param>
        /// <param name="priority">Email priority</param>
        /// <param name="EmailErrorMessage">Any error messages encountered while sending are returned here</param>
        /// <param name="PortNumber">Port number for sending mail.</param>
        /// <returns>boolean result indicating successful delivery or not</returns>
        public static bool EmailMessage(string EmailServer, string Message, string Subject, string To, string From, ArrayList cc, ArrayList Attachments, MailPriority priority, ref string EmailErrorMessage, int PortNumber)
        {
            // Empty credentials and no SSL, with the given port.
            return EmailMessage(EmailServer, Message, Subject, To, From, cc, Attachments, priority, ref EmailErrorMessage, string.Empty, string.Empty, false, PortNumber);
        }

        /// <summary>
        /// Email the specified Message
        /// </summary>
        /// <param name="EmailServer">Name of email server to use for sending email</param>
        /// <param name="Message">Message to send</param>
        /// <param name="Subject">Subject of message</param>
        /// <param name="To">To address</param>
        /// <param name="From">From address</param>
        /// <param name="cc">Carbon copy to recipients</param>
        /// <param name="Attachments">Array list of paths where the file attachments are located</param>
        /// <param name="priority">Email priority</param>
        /// <param name="EmailErrorMessage">Any error messages encountered while sending are returned here</param>
        /// <param name="Username">Username for authenticating to SMTP Server</param>
        /// <param name="Password">Password for authenticating to SMTP Server</param>
        /// <param name="UseSsl">Indicates whether the SMTP transaction is encrypted</param>
        /// <param name="PortNumber">Port number for sending mail.</param>
        /// <returns>boolean result indicating successful delivery or not</returns>
        public static bool EmailMessage(string EmailServer, string Message, string Subject, string To, string From, ArrayList cc, ArrayList Attachments, MailPriority priority, 
            ref string EmailErrorMessage, string Username, string Password, bool UseSsl, int PortNumber)
        {
            // Same path as the overload without a port, except that PortNumber is passed through;
            // a value of zero or less still leaves the client's default.
            List<Attachment> _attachments = new List<Attachment>();
            try
            {
                if (Attachments != null)
                {
                    foreach (string item in Attachments)
                        _attachments.Add(new Attachment(item));
                }
                return EmailMessage(false, EmailServer, Message, Subject, To, From, null, cc, null, _attachments, priority, Username, Password, ref EmailErrorMessage,UseSsl, PortNumber);
            }
            finally
            {
                foreach (Attachment item in _attachments)
                    item.Dispose();
            }
        }
        #endregion
        #region Private Methods
        /// <summary>
        /// Copies the arguments into an EmailOptions. BCC and TimeOut are never set here, so every
        /// overload in this class sends with no BCC and the client's default timeout; only callers
        /// that build EmailOptions themselves can use them.
        /// </summary>
        private static bool EmailMessage(bool IsHTML, string EmailServer, string Message, string Subject, string To, string From, string cc, ArrayList ccList, List<LinkedResource> LinkedResources, List<Attachment> Attachments, MailPriority priority, string AuthUserName, string AuthPassword, ref string EmailErrorMessage, bool UseSsl, int PortNumber)
        {
            bool _result = true;
            try
            {
                EmailOptions _options = new EmailOptions();
                _options.IsHTML = IsHTML;
                _options.EmailServer = EmailServer;
                _options.Message = Message;
                _options.Subject = Subject;
                _options.To = To;
                _options.From = From;
                _options.CC = cc;
                if (ccList != null)
                {
                    _options.CCList = new List<string>();
                    // ToArray(typeof(string)) throws InvalidCastException if any element is not a
                    // string; that exception is caught below and reported as a failure.
                    _options.CCList.AddRange((string[])ccList.ToArray(typeof(string)));
                }
                // These can be null here, replacing the constructor's empty lists; the send step
                // checks for null before using them.
                _options.LinkedResources = LinkedResources;
                _options.Attachments = Attachments;
                _options.Priority = priority;
                _options.AuthUserName = AuthUserName;
                _options.AuthPassword = AuthPassword;
                _options.UseSsl = UseSsl;
                _options.PortNumber = PortNumber;
                _result = EmailMessage(_options, ref EmailErrorMessage);
            }
            catch (Exception ex)
            {
                // Only reached for errors while copying the options, since the send method catches
                // its own exceptions and returns false.
                _result = false;
                EmailErrorMessage = CreateErrorMessage(ex);
            }
            return _result;
        }

        /// <summary>
        /// Public entry for callers that fill in EmailOptions directly. The attachments and linked
        /// resources are added to a MailMessage that is disposed at the end of its using block, and
        /// disposing it also disposes them, so the caller's Attachment and LinkedResource objects
        /// cannot be sent again afterwards.
        /// </summary>
        public static bool EmailMessage(EmailOptions Options, ref string EmailErrorMessage)
        {
            bool _result = true;
            try
            {
                // Cleared first so that a successful send leaves the error string empty.
                EmailErrorMessage = string.Empty;
                using (MailMessage message = new MailMessage())
                {
                    // MailAddress throws on a null, empty or malformed From; this is caught below
                    // and reported as a failure.
                    message.From = new MailAddress(Options.From);
                    // To may hold several addresses separated by semicolons; a null To throws
                    // inside the split and is reported as a failure.
                    SetToAddresses(Options.To, message);
                    if (!string.IsNullOrEmpty(Options.CC))
                        message.CC.Add(Options.CC);
                    if (Options.CCList != null && Options.CCList.Count > 0)
                    {
                        foreach (string str in Options.CCList)
                            message.CC.Add(new MailAddress(str));
                    }
                    // BCC is passed as one string and parsed the same way as CC.
                    if (!string.IsNullOrEmpty(Options.BCC))
                        message.Bcc.Add(Options.BCC);
                    if (Options.Attachments != null && Options.Attachments.Count > 0)
                    {
                        foreach (Attachment item in Options.Attachments)
                            message.Attachments.Add(item);
                    }
                    // An HTML alternate view is built only when there are linked resources. With
                    // IsHTML true and an empty list, the HTML goes out through Body and IsBodyHtml
                    // alone.
                    if (Options.IsHTML && Options.LinkedResources != null && Options.LinkedResources.Count > 0)
                    {
                        // The view carries the same HTML as Body, so inline resources referenced
                        // from the markup can be attached to it.
                        AlternateView aView = AlternateView.CreateAlternateViewFromString(Options.Message, null, "text/html");
                        foreach (LinkedResource item in Options.LinkedResources)
                            aView.LinkedResources.Add(item);
                        message.AlternateViews.Add(aView);
                    }

                    // Body is set even when an alternate view carries the same HTML.
                    message.IsBodyHtml = Options.IsHTML;
                    message.Priority = Options.Priority;
                    message.Subject = Options.Subject;
                    message.Body = Options.Message;
                    using (SmtpClient client = new SmtpClient(Options.EmailServer))
                    {
                        // Credentials are set only when both user name and password are present.
                        // SSL follows UseSsl, with or without them.
                        if (!string.IsNullOrEmpty(Options.AuthUserName) && !string.IsNullOrEmpty(Options.AuthPassword))
                        {
                            client.UseDefaultCredentials = false;
                            client.Credentials = new NetworkCredential(Options.AuthUserName, Options.AuthPassword);
                        }
                        if (Options.UseSsl)
                            client.EnableSsl = true;
                        // A PortNumber of zero or less, such as the -1 many overloads pass, leaves
                        // the client on its default port.
                        if (Options.PortNumber > 0)
                            client.Port = Options.PortNumber;
                        // SmtpClient.Timeout is in milliseconds, so a TimeOut of 30000 waits 30
                        // seconds; the default of -1 is skipped.
                        if (Options.TimeOut > 0)
                            client.Timeout = Options.TimeOut;
                        // The send is synchronous; SMTP and network failures are caught below and
                        // reported through EmailErrorMessage.
                        client.Send(message);
                    }
                }
            }
            catch (Exception ex)
            {
                _result = false;
                EmailErrorMessage = CreateErrorMessage(ex);
            }
            return _result;
        }

        /// <summary>
        /// Each address is added separately, so a malformed entry throws and stops the send.
        /// </summary>
        private static void SetToAddresses(string to, MailMessage message)
        {
            List<string> _addresses = GetAddresses(to);
            foreach (string item in _addresses)
                message.To.Add(item);
        }

        private static List<string> GetAddresses(string list)
        {
            List<string> _result = new List<string>();
            string _str = "";
            foreach (string item in list.Split(';'))
            {
                _str = item.Trim();
                if (_str.Length > 0)
                    _result.Add(_str);
            }
            return _result;
        }

        /// <summary>
        /// Writes the message, source, type and stack trace of Error, then recurses into
        /// InnerException with the depth raised by one. The recursion ends when Error is null or
        /// the depth reaches MaxErrorDepth, and that call returns an empty string. A chain of three
        /// nested exceptions gives three blocks.
        /// </summary>
        private static string CreateErrorMessage(Exception Error, ref int CurrentDepth)
        {
            StringBuilder _result = new StringBuilder();
            if (Error != null && CurrentDepth < MaxErrorDepth)
            {
                _result.Append("Error Message : " + Error.Message);
                _result.Append(Environment.NewLine);
                _result.Append("Error Source : " + Error.Source);
                _result.Append(Environment.NewLine);
                _result.Append("Error Type : " + Error.GetType().ToString());
                _result.Append(Environment.NewLine);
                _result.Append("Error Stack Trace : " + Error.StackTrace);
                _result.Append(Environment.NewLine);
                // The extra blank line separates one exception's block from the next.
                _result.Append(Environment.NewLine);
                CurrentDepth++;
                _result.Append(CreateErrorMessage(Error.InnerException, ref CurrentDepth));
            }
            return _result.ToString();
        }

        private static string CreateErrorMessage(Exception Error)
        {
            // Starts at zero so the outer exception counts as the first of the MaxErrorDepth
            // blocks.
            int _depth = 0;
            return CreateErrorMessage(Error, ref _depth);
        }
        #endregion
    }
}
