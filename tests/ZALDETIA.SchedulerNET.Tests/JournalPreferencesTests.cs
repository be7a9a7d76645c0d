/*
 * Checks that the journal's filter choice outlives the control: clicking quantities-only on one
 * TransactionControl for item 42 saves a preferences file under the configured application path,
 * and a second control for the same item starts with the same request. The finally block deletes
 * that file so other tests start without a saved filter.
 */
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class JournalPreferencesTests
    {
        [Fact]
        public void TheJournalsFilterIsSavedInTheApplicationsFolderAndTheNextJournalOpensWithIt()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            // The file name ends in the enum's number, so the test deletes exactly the file the
            // control saves, even if an assertion fails.
            string file = Path.Combine(data.SchedulerConfiguration.ApplicationPath, "ScanPreferences" + (int)ScanPreferencesEnum.ScanFilterJournal + ".xml");
            try
            {
                using (TransactionControl.TransactionControl control = new TransactionControl.TransactionControl(data, data.SchedulerConfiguration, null, 42, 0, false))
                    ((Button)control.Controls.Find("btnQuantitiesOnly", true)[0]).PerformClick();
                // After the click, the last recorded entry is the request made with the
                // quantities-only filter; clearing the list puts the second control's first
                // request at index 0.
                string quantitiesOnly = data.Writes[data.Writes.Count - 1];
                data.Writes.Clear();

                using (new TransactionControl.TransactionControl(data, data.SchedulerConfiguration, null, 42, 0, false))
                    Assert.Equal(quantitiesOnly, data.Writes[0]);
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
