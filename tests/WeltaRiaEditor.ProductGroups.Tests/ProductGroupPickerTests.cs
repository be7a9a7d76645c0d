/*
 * Drives the product group picker over an in-memory data access to check that saving replaces an
 * answer's links with its ticked groups. Initialize first lists the groups from the data access,
 * then throws SqlException while reading the answer's links from the catalog. The test goes on
 * with that picker, reads its private ListView by reflection, ticks Special (ID 9) and saves. The
 * recorded calls show the answer's links being deleted, then one add for the ticked group.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.ProductGroups;
using WeltaRiaEditor.Tests;
using Xunit;

namespace WeltaRiaEditor.ProductGroups.Tests
{
    public class ProductGroupPickerTests
    {
        [Fact]
        public void AnAnswersTickedGroupsAreSavedAsItsOnlyLinks()
        {
            // As frmDimensionAnswers binds the picker to an answer: the hardware groups
            // are listed from the data access, then its links are read from the catalog, which
            // has no server here.
            var data = new EditorMemory.MemoryDataAccess();
            data.Answers["GetProductGroups"] = new Dictionary<int, string> { { 4, "Stock" }, { 9, "Special" } };
            Guid answerID = Guid.NewGuid();
            ctlProductGroups picker = new ctlProductGroups();
            // The list is already filled by the time the catalog read throws, so the picker is
            // still usable for saving.
            Assert.Throws<SqlException>(() => picker.Initialize(EditorMemory.Editor(data), LinkedObjectsForProductGroups.AccessoryDimAnswer, answerID, ProductGroupTypes.HardwareProductGroup));

            ListView groups = (ListView)typeof(ctlProductGroups).GetField("lvwProductGroups", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(picker);
            Assert.Equal(new[] { "Stock", "Special" }, groups.Items.Cast<ListViewItem>().Select(i => i.Text));
            groups.Items[1].Checked = true;

            Assert.True(picker.SaveData());
            // Stock (ID 4) is unticked, so only one add follows the delete.
            Assert.Equal(new[] { "GetProductGroups", "DeleteProductGroupLinks", "AddProductGroupLinks" }, data.Calls.Select(c => c.MethodName));
            Assert.Equal(new object[] { LinkedObjectsForProductGroups.AccessoryDimAnswer, answerID }, data.Calls[1].Args);
            // The add receives the group ID 9, the link type, the answer's ID and null as its
            // fourth argument.
            Assert.Equal(new object[] { 9, LinkedObjectsForProductGroups.AccessoryDimAnswer, answerID, null }, data.Calls[2].Args);
        }
    }
}
