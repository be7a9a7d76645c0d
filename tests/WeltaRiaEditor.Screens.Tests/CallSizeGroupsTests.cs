/*
 * Checks that FormCallSizeGroups over an in-memory data access rejects a new call size group,
 * first for a 256-character name and then for missing Call Width and Call Height dimensions, and
 * never calls AddWindowCallSizeGroup.
 */
using System.Reflection;
using System.Windows.Forms;
using WeltaRiaEditor.Tests;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class CallSizeGroupsTests
    {
        [Fact]
        public void ANewCallSizeGroupIsRefusedWhileTheCatalogLacksTheCallSizeDimensions()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            var form = new FormCallSizeGroups(EditorMemory.Editor(dataAccess), false);
            form.Show();
            // ToolStrip buttons are not in the Controls tree, so the private button fields are
            // read by reflection.
            ToolStripButton Button(string name) => (ToolStripButton)typeof(FormCallSizeGroups).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            Button("tsbCSAdd").PerformClick();
            var name = form.Controls.Find("tbxCSGroupName", true)[0];
            // One character over the 255 limit named in the expected message.
            name.Text = new string('S', 256);
            // The save click is expected to raise exactly this one message box, which is answered
            // with OK.
            Assert.Equal(new[] { "Name for the call size group is too long. Maximum is 255 characters.  Length is 256" }, MessageBoxCloser.Answer(() => Button("tsbCSSave").PerformClick(), f => DialogResult.OK));
            name.Text = "Standard";
            // With a valid name, the save is expected to fail next on the missing dimensions.
            Assert.Equal(new[] { "The dimensions Call Width and Call Height must exist for window call sizes." }, MessageBoxCloser.Answer(() => Button("tsbCSSave").PerformClick(), f => DialogResult.OK));
            Assert.DoesNotContain(dataAccess.Calls, c => c.MethodName == "AddWindowCallSizeGroup");
            Button("tsbCSCancel").PerformClick();
            form.Close();
        }
    }
}
