/*
 * Sends the e-mails for one test template: plain error messages and queued report e-mails, both
 * addressed with the template's to, from and subject values. The report is read from the template
 * once, in the constructor. If the report is missing or cannot be queued, the failure is logged
 * and also sent as an error e-mail through SendErrorEmail.
 */
using TormeVex;

namespace PKTestAutomation
{
    public class PKAutomationHelper
    {
        #region members
        private ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject = null;
        private WeltaRia.Log.LogUtility m_oLog = null;
        private PKTestTemplate m_oTemplate = null;
        /// <summary>
        /// Set from template.EmailReport in the constructor; when it is null, SendReportEmail logs
        /// and e-mails an error instead of queuing a report.
        /// </summary>
        private ActiveReport m_oReport = null;
        #endregion members


        #region constructors
        public PKAutomationHelper(ZALDETIA.ApplicationObject.clsApplicationObject appObject, WeltaRia.Log.LogUtility log, PKTestTemplate template)
        {
            this.m_oAppObject = appObject;
            this.m_oTemplate = template;
            this.m_oLog = log;
            this.m_oReport = template.EmailReport;
        }
        #endregion constructors


        #region public functions
        /// <summary>
        /// Passes on the remote send result unchanged and does no logging of its own.
        /// </summary>
        public bool SendErrorEmail(string message)
        { 
            return m_oAppObject.RemoteDataAccessSQL.SendEmailMessage(m_oTemplate.EmailToAddress, m_oTemplate.EmailFromAddress, m_oTemplate.EmailSubject, message);
        }


        public bool SendReportEmail(string reportXml, EmailQueueNonQuoteReportTypes type)
        {
            // Stays false on both failure paths, so true means only that the report was added to
            // the e-mail queue.
            bool bRetVal = false;
            string msg;
            if (m_oReport != null)
            {
                if (m_oAppObject.RemoteDataAccessSQL.SendNonQuoteReportEmail(this.m_oTemplate.EmailToAddress, this.m_oTemplate.EmailFromAddress, this.m_oTemplate.EmailSubject, string.Empty, EmailPriority.Medium,
                                 m_oReport.Name, m_oReport.ReportOptionsXml, type, reportXml))
                {
                    m_oLog.PostMessage(string.Format(Strings.The0ReportWasAddedToTheEmailQueue, m_oReport.Name));
                    bRetVal = true;
                }
                else
                {
                    msg = string.Format(Strings.The0ReportCouldNotBeAddedToTheEmailQueue, m_oReport.Name);
                    this.m_oLog.PostMessage(msg);
                    this.SendErrorEmail(msg);
                }
            }
            else
            {
                msg = string.Format(Strings.TheTestReportForTemplate0CouldNotBeFoundNoReportWillBeSent, m_oTemplate.ID);
                this.m_oLog.PostMessage(msg);
                this.SendErrorEmail(msg);
            }

            return bRetVal;
        }
        #endregion public functions
    }
}
