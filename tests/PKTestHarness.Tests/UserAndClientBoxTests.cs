using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using WeltaRia.PKTestHarness;
using Xunit;

namespace PKTestHarness.Tests
{
    public class UserAndClientBoxTests
    {
        /// <summary>
        /// The harness fills its user box with users and its client box with name/GUID items, setting no
        /// display member: each shows its name (they showed the classes' type names).
        /// </summary>
        [Fact]
        public void TheUserAndClientBoxesShowTheirItemsNames()
        {
            using (var brand = new NewLineThroughTheConfiguratorTests())
            using (var form = (FormNewTestHarness)typeof(NewLineThroughTheConfiguratorTests).GetMethod("HarnessOverVersion101", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(brand, new object[] { "Part#DH1" }))
            {
                var users = (ComboBox)form.Controls.Find("comboBoxUser", true)[0];
                var clients = (ComboBox)form.Controls.Find("comboBoxClient", true)[0];
                // The default user, then the signed-in one.
                Assert.Equal(new[] { "Load from XML", "demo" }, users.Items.Cast<object>().Select(users.GetItemText));
                Assert.Equal(new[] { "(No client)" }, clients.Items.Cast<object>().Select(clients.GetItemText));
            }
        }
    }
}
