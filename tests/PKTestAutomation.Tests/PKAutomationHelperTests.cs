/*
 * Checks PKAutomationHelper.SendReportEmail against a mocked server data access that accepts one
 * exact report-queue request. The helper gets an application object holding the mock, a log
 * written beside the test assembly, and a template with mail addresses. The template is given a
 * report only in the second part.
 */
using System;
using System.IO;
using Moq;
using TormeVex;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;

namespace PKTestAutomation.Tests
{
    public class PKAutomationHelperTests
    {
        /// <summary>
        /// The run succeeds only once the template's report is queued; without a report, or when the
        /// queue refuses it, the run fails and the reason is logged and mailed to the template's address.
        /// </summary>
        [Fact]
        public void SendReportEmail_SucceedsOnlyWhenTheTemplatesReportIsQueued()
        {
            // A loose Moq mock returns false for any call that does not match this setup, so a
            // send with other results XML counts as refused by the queue.
            Mock<ARemoteDataAccessSQL> server = new Mock<ARemoteDataAccessSQL>();
            server.Setup(s => s.SendNonQuoteReportEmail("qa@to", "pk@from", "PK rules", string.Empty, EmailPriority.Medium, "Conformance", "<Options />",
                EmailQueueNonQuoteReportTypes.PKConformanceRulesAuto, "<Results />")).Returns(true);
            clsApplicationObject app = new clsApplicationObject { RemoteDataAccessSQL = server.Object };
            string folder = Path.GetDirectoryName(typeof(PKAutomationHelperTests).Assembly.Location);
            string log = Path.Combine(folder, "PKAutomationHelperTests.log");
            // The log is removed first so that the final Contains sees only this run's lines.
            File.Delete(log);
            PKTestTemplate template = new PKTestTemplate { ID = 12, EmailToAddress = "qa@to", EmailFromAddress = "pk@from", EmailSubject = "PK rules" };

            Assert.False(new PKAutomationHelper(app, new WeltaRia.Log.LogUtility(folder, "PKAutomationHelperTests.log"), template)
                .SendReportEmail("<Results />", EmailQueueNonQuoteReportTypes.PKConformanceRulesAuto));
            // With no EmailReport, the helper mails the template's addresses a plain message
            // naming template 12 instead of queueing anything.
            server.Verify(s => s.SendEmailMessage("qa@to", "pk@from", "PK rules", "The test report for Template '12' could not be found. No report will be sent."));

            template.EmailReport = new ActiveReport { Name = "Conformance", ReportOptionsXml = "<Options />" };
            PKAutomationHelper helper = new PKAutomationHelper(app, new WeltaRia.Log.LogUtility(folder, "PKAutomationHelperTests.log"), template);
            Assert.True(helper.SendReportEmail("<Results />", EmailQueueNonQuoteReportTypes.PKConformanceRulesAuto));
            // <Other /> does not match the setup, so the queue call gives false and exactly one
            // failure message naming the Conformance report is mailed.
            Assert.False(helper.SendReportEmail("<Other />", EmailQueueNonQuoteReportTypes.PKConformanceRulesAuto));
            server.Verify(s => s.SendEmailMessage("qa@to", "pk@from", "PK rules", "The Conformance report could not be added to the email queue."), Times.Once());
            Assert.Contains("was added to the email queue", File.ReadAllText(log));
            File.Delete(log);
        }
    }
}
