/*
 * Opens the info-link viewer on an unreachable local address, then checks its caption and help
 * button, that the browser fills the form and that the first strip item is Print.
 */
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace WeltaRia.UI.Tests
{
    public class InfoLinkViewerFormTests
    {
        [Fact]
        public void InfoLinkViewerForm_OpensWithTheBrowserFillingBelowThePrintBar()
        {
            using (InfoLinkViewerForm form = new InfoLinkViewerForm("http://127.0.0.1:1/doc.html"))
            {
                // Both controls are private fields, so they are read by reflection; if either name
                // changes, GetField returns null and the test fails.
                WebBrowser browser = (WebBrowser)typeof(InfoLinkViewerForm).GetField("webBrowser1", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
                ToolStrip bar = (ToolStrip)typeof(InfoLinkViewerForm).GetField("toolStrip1", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);

                Assert.Equal("Info Link", form.Text);
                Assert.True(form.HelpButton);
                Assert.Equal(DockStyle.Fill, browser.Dock);
                Assert.Equal("Print", bar.Items[0].Text);
            }
        }
    }
}
