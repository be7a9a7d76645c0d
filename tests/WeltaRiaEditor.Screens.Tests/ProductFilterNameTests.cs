/*
 * Checks that FormAddEditProductFilters refuses to save a product filter named with more than
 * fifty characters, giving the length in its message, and that no save reaches the data access.
 * The form's private toolbar and name box are read through reflection, and MessageBoxCloser.Run
 * closes the message box and returns its text.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using WeltaRiaEditor.Tests;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class ProductFilterNameTests
    {
        [Fact]
        public void AProductFilterNameOverFiftyCharactersIsRefusedWithItsLength()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            // An empty list, so the form opens with no filters.
            dataAccess.Answers["GetProductFilters"] = new List<ProductFilter>();
            var editor = EditorMemory.Editor(dataAccess);
            Func<Form, string, Control> field = (form, name) => (Control)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            using (var filters = new FormAddEditProductFilters(editor, false))
            {
                filters.Show();
                var records = (ToolStrip)field(filters, "tsRecords");
                records.Items["btnAdd"].PerformClick();
                // 51 characters is one past the limit the message states.
                field(filters, "textBoxName").Text = new string('x', 51);

                string said = MessageBoxCloser.Run(() => records.Items["btnSave"].PerformClick());
                Assert.Equal("Name for the product filter is too long. Maximum is 50 characters.  Length is 51", said);
                Assert.DoesNotContain(dataAccess.Calls, c => c.MethodName == "SaveProductFilter");
            }
        }
    }
}
