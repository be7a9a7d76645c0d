using System.Windows.Forms;
using ZALDETIA.InventoryManager;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class JournalRuleTests
    {
        private class NoPreferences : RecordingDataAccess
        {
            public override ScanPreferencesList LoadPreferencesScanning(ScanPreferencesEnum Form) { return new ScanPreferencesList(); }
        }

        [Fact]
        public void TheJournalOfAllTypesLoadsAndNamesItsFilterAll()
        {
            RecordingDataAccess data = new NoPreferences();
            TransactionControl.TransactionControl control = null;
            string error = MessageBoxCloser.Run(() => control = new TransactionControl.TransactionControl(data, null, null, 42, 0, false));
            using (control)
            {
                StatusStrip status = (StatusStrip)control.Controls.Find("statStrip", true)[0];
                Assert.Null(error);
                Assert.Equal("journal of item 42 types -1", data.Writes[0]);
                Assert.StartsWith("Doc type shown: All |", status.Items["statFilter"].Text);
            }
        }
    }
}
