/*
 * Checks culture selection in the test harness: the startup's private SelectCulture method, run
 * over a config that asks for the selector, and the layout of the selector form itself. The first
 * test writes an encrypted pktools config into a fresh temporary folder, loads it, and calls
 * SelectCulture by reflection, answering any dialog with Cancel. The folder is removed in finally.
 * The second test walks the selector and its settings group box and checks the controls there by
 * bounds and text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.Security;
using WeltaRia;
using WeltaRia.PKTestHarness;
using Xunit;

namespace PKTestHarness.Tests
{
    public class CultureSelectionTests
    {
        [Fact]
        public void WithCultureSelectionTheStartOpensTheSelectorAndACancelLeavesTheCultureToTheStart()
        {
            string folder = Path.Combine(Path.GetTempPath(), "pktools-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // The config turns DisplayCultureSelection on and names fr-CA as both the chosen
                // and the default option, so the start goes through the selector.
                new Encryption().Encrypt("<pktools><config DisplayCultureSelection=\"true\" CultureSelectionOption=\"fr-CA\" DefaultCultureSelectionOption=\"fr-CA\" /></pktools>",
                    Path.Combine(folder, "pktools.config.enc"));
                PKToolsConfig config = new PKToolsConfig(PKToolsConfig.PKTools.PKTestHarness, folder);
                config.LoadConfiguration();
                MethodInfo selectCulture = typeof(PKTestHarnessMain).GetMethod("SelectCulture", BindingFlags.NonPublic | BindingFlags.Static);

                CultureInfo chosen = null;
                // The selector cancels itself when it has fewer than two cultures to offer (Mono lists no installed ones).
                MessageBoxCloser.Answer(() => chosen = (CultureInfo)selectCulture.Invoke(null, new object[] { config }), dialog => DialogResult.Cancel);

                // A cancelled selection yields null, which leaves the choice of culture to the
                // caller.
                Assert.Null(chosen);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void TheCultureSelectorShowsItsFieldsApartWithTheirLabels()
        {
            using (FormCultureInfoSelector selector = new FormCultureInfoSelector(new List<string>(), null))
            {
                Control box = selector.Controls["gbxSettings"];
                foreach (Control container in new[] { selector, box })
                {
                    Control[] fields = container.Controls.Cast<Control>().ToArray();
                    // There are three checks for each container, and each expects an empty list of
                    // names. No two controls overlap, each control lies inside its container's
                    // client area, and every control except a combo box has text, labels included.
                    Assert.Equal(new string[0], fields.Where(a => fields.Any(b => a != b && a.Bounds.IntersectsWith(b.Bounds))).Select(c => c.Name).ToArray());
                    Assert.Equal(new string[0], fields.Where(c => !container.ClientRectangle.Contains(c.Bounds)).Select(c => c.Name).ToArray());
                    Assert.Equal(new string[0], fields.Where(c => !(c is ComboBox) && string.IsNullOrEmpty(c.Text)).Select(c => c.Name).ToArray());
                }
                Assert.NotEqual("", selector.Text);
            }
        }
    }
}
