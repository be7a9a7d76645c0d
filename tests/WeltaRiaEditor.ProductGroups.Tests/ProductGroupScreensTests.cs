/*
 * Builds both product group forms over an in-memory editor and expects SqlException, showing that
 * constructing each form goes on to the catalog. The plural client name is set through a private
 * config field by reflection before the forms are created.
 */
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Reflection;
using System.Windows.Forms;
using WeltaRiaEditor.Tests;
using Xunit;

namespace WeltaRiaEditor.ProductGroups.Tests
{
    public class ProductGroupScreensTests
    {
        [Fact]
        public void TheProductGroupScreensAreLaidOutAndGoOnToTheCatalog()
        {
            EditorAppObject editor = EditorMemory.Editor();
            typeof(WeltaRia.PKToolsConfig).GetField("m_sClientOverrideNamePlural", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(editor.Config, "Clients");

            Assert.Throws<SqlException>(() => new FormMaintainProductGroups(editor));
            Assert.Throws<SqlException>(() => new FormModifyProductGroup(new TormeVex.ProductGroups.clsProductGroup(), new List<ListViewItem>(), editor, "Clients"));
        }
    }
}
