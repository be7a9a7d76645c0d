/*
 * Drives several editor screens and their modal dialogs over EditorMemory's in-memory data access,
 * then checks the arguments of the calls it recorded. WhenOpen polls Application.OpenForms on a
 * WinForms timer and runs the given steps once for each newly visible form of a type. This lets a
 * test fill and close a modal dialog that blocks the click that opened it, and each test stops its
 * timers afterwards. FieldOf reads private control fields by reflection. The screens covered are
 * grille apps, the mull list, mull option value links, window set mulls and product filters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using WeltaRia;
using Xunit;
using WeltaRiaEditor.Tests;

namespace WeltaRiaEditor.Screens.Tests
{
    public class DialogsTests
    {
        // Runs the given steps on each form of type T as it opens (a modal dialog of the screen under test).
        private static Timer WhenOpen<T>(Action<T> steps) where T : Form
        {
            // HashSet.Add returns false for a form already handled, so each form gets the steps
            // only once.
            var seen = new HashSet<Form>();
            // A Windows Forms timer ticks on the UI thread's message loop, including the loop of a
            // modal dialog, every 50 ms.
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                // ToList copies the matches before the steps run, since steps may close forms and
                // change OpenForms.
                foreach (var form in Application.OpenForms.OfType<T>().Where(f => f.Visible && seen.Add(f)).ToList())
                    steps(form);
            };
            timer.Start();
            return timer;
        }

        /// <summary>
        /// If no such instance field exists, GetField returns null and the call throws
        /// NullReferenceException.
        /// </summary>
        private static Control FieldOf(Form form, string name) =>
            (Control)form.GetType().GetField(name, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(form);

        [Fact]
        public void GrilleAppsSaveANewAppAsGAIMinusOneAndDeleteTheSelectedOneByItsGAI()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            // One existing grille app with GAI 4.
            dataAccess.Answers["GetAllGrilleAppsRecords"] = new List<GrilleAppRecord> { new GrilleAppRecord(4, "Colonial") };
            using (var screen = new GrilleApps(EditorMemory.Editor(dataAccess)))
            {
                screen.Show();
                var list = (ListBox)FieldOf(screen, "lstGrilleApps");
                // Buttons are matched by their text among the screen's direct child controls only.
                Button button(string text) => screen.Controls.OfType<Button>().Single(b => b.Text == text);
                button("Add").PerformClick();
                ((GrilleAppRecord)list.SelectedItem).DisplayName = "Prairie";
                // Saves the new record after it has been renamed Prairie.
                button("Save").PerformClick();
                // The first item is expected to be the existing app, since the delete is asserted
                // with GAI 4.
                list.SelectedIndex = 0;
                button("Delete").PerformClick();
            }
            var saved = (GrilleAppRecord)dataAccess.Calls.Single(c => c.MethodName == "AddEditGrilleApp").Args[0];
            // A new grille app is saved with GAI -1.
            Assert.Equal(new object[] { -1, "Prairie" }, new object[] { saved.GAI, saved.DisplayName });
            Assert.Equal(4, dataAccess.Calls.Single(c => c.MethodName == "DeleteGrilleApp").Args[0]);
        }

        [Fact]
        public void MullListAddsAMullValueThroughTheDataAccess()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            // Fills in and saves the mull value dialog that Add opens.
            var timer = WhenOpen<frmMullValues>(dialog =>
            {
                FieldOf(dialog, "txtDisplayName").Text = "Narrow";
                FieldOf(dialog, "txtValue").Text = "1.5";
                FieldOf(dialog, "txtOrder").Text = "2";
                ((ComboBox)FieldOf(dialog, "cboOrientation")).SelectedItem = MullOrientations.Horizontal;
                ((Button)FieldOf(dialog, "butSave")).PerformClick();
            });
            using (var list = new frmMullList(7, EditorMemory.Editor(dataAccess)))
            {
                list.Show();
                ((Button)list.Controls.Find("butAddMull", true)[0]).PerformClick();
            }
            // Stopped only after the screen is disposed, so the dialog could still be handled
            // while it was open.
            timer.Stop();
            var saved = (MullValues)dataAccess.Calls.Single(c => c.MethodName == "SaveMullValue").Args[0];
            // A new value has an empty Guid ID, the text values parsed to 1.5f and 2, and Visible
            // set to true.
            Assert.Equal(new object[] { Guid.Empty, "Narrow", 1.5f, 2, MullOrientations.Horizontal, true }, new object[] { saved.ID, saved.DisplayName, saved.MullValue, saved.MullOrder, saved.MullOrientation, saved.Visible });
        }

        [Fact]
        public void MullOptionValuesLinkTheAddedValueOfItsOrientationAndUnlinkTheSavedOnesNoLongerShown()
        {
            MullValues narrow = new MullValues { ID = Guid.NewGuid(), DisplayName = "Narrow" }, wide = new MullValues { ID = Guid.NewGuid(), DisplayName = "Wide" };
            Guid otherOrientation = Guid.NewGuid();
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetMullValuesByOrientation"] = new List<MullValues> { narrow, wide };
            // The option links Narrow plus one value that is not among this orientation's values.
            dataAccess.Answers["GetMullValuesByMullOption"] = new List<MullValues> { new MullValues { ID = narrow.ID }, new MullValues { ID = otherOrientation } };
            var shown = new List<string>();
            // Closes every standard message box, meaning any form whose type is in
            // System.Windows.Forms; the project's own forms are skipped.
            var boxes = WhenOpen<Form>(box =>
            {
                if (box.GetType().Namespace == "System.Windows.Forms")
                    box.Close();
            });
            var timer = WhenOpen<frmMullOptionsToValues>(dialog =>
            {
                var linked = (ListView)FieldOf(dialog, "lstMullValues");
                var available = (ListView)FieldOf(dialog, "lstMullValueList");
                // Records the linked items shown when the dialog opens.
                shown.AddRange(linked.Items.Cast<ListViewItem>().Select(i => i.Text));
                // The test expects this first available item to be Wide, since Wide is what is
                // saved.
                available.Items[0].Selected = true;
                ((Button)FieldOf(dialog, "butAdd")).PerformClick();
                ((Button)FieldOf(dialog, "butSave")).PerformClick();
                dialog.Close();
            });
            using (var option = new frmMulls(7, EditorMemory.Editor(dataAccess), new ExtensibleMull { MullID = 3, MullOrientation = MullOrientations.Horizontal }))
            {
                option.Show();
                option.Controls.OfType<Button>().Single(b => b.Text == "Values").PerformClick();
            }
            timer.Stop();
            boxes.Stop();
            Assert.Equal(new[] { "Narrow" }, shown);
            // Values are listed for the option's own orientation.
            Assert.Equal(MullOrientations.Horizontal, dataAccess.Calls.Single(c => c.MethodName == "GetMullValuesByOrientation").Args[0]);
            // Only the newly added Wide is saved, for mull 3.
            Assert.Equal(new object[] { 3, wide.ID }, new object[] { dataAccess.Calls.Single(c => c.MethodName == "SaveMullValuesForMullOption").Args[0], ((List<Guid>)dataAccess.Calls.Single(c => c.MethodName == "SaveMullValuesForMullOption").Args[1]).Single() });
            // The link that is not among the shown values is the one removed.
            Assert.Equal(otherOrientation, ((List<Guid>)dataAccess.Calls.Single(c => c.MethodName == "DeleteMullValuesForMullOption").Args[1]).Single());
        }

        [Fact]
        public void WindowSetMullsAddsAMullOptionThroughTheDataAccess()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            // The ID returned for the new mull option.
            dataAccess.Answers["AddEditMullOption"] = 12;
            ExtensibleMull added = null;
            var timer = WhenOpen<frmMulls>(dialog =>
            {
                // Captures the dialog's Mull so the assigned ID can be checked after saving.
                added = dialog.Mull;
                FieldOf(dialog, "txtDisplayName").Text = "Center";
                ((ComboBox)FieldOf(dialog, "cboOrientation")).SelectedItem = MullOrientations.Vertical;
                ((Button)FieldOf(dialog, "butSave")).PerformClick();
            });
            using (var mulls = new frmWindowSetMulls(7, EditorMemory.Editor(dataAccess)))
            {
                mulls.Show();
                ((Button)mulls.Controls.Find("butAddMull", true)[0]).PerformClick();
            }
            timer.Stop();
            // A new option is sent with ID 0 and the display name and orientation entered.
            Assert.Equal(new object[] { 0, true, "Center", "", MullOrientations.Vertical, "", "" }, dataAccess.Calls.Single(c => c.MethodName == "AddEditMullOption").Args);
            Assert.Equal(12, added.MullID);
            // The window set's lists are read again once the dialog closes.
            Assert.Equal(2, dataAccess.Calls.Count(c => c.MethodName == "GetAllMullOptions"));
        }

        [Fact]
        public void ProductFiltersRefuseATakenNameAndSaveANewFilterThroughTheDataAccess()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetProductFilters"] = new List<ProductFilter> { new ProductFilter { ID = 4, Name = "Bay" } };
            dataAccess.Answers["GetAllSecuritySettings"] = new List<string> { "Dealer" };
            var editor = EditorMemory.Editor(dataAccess);
            // Gives the editor a change control before the product filter screen opens.
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(0, Guid.Empty, "editor", editor.DataAccess));
            var refused = new List<string>();
            // Records the title of each message box and closes it.
            var boxes = WhenOpen<Form>(box =>
            {
                if (box.GetType().Namespace != "System.Windows.Forms") return;
                refused.Add(box.Text);
                box.Close();
            });
            using (var filters = new FormAddEditProductFilters(editor, false))
            {
                filters.Show();
                ((ToolStrip)FieldOf(filters, "tsRecords")).Items["btnAdd"].PerformClick();
                FieldOf(filters, "textBoxName").Text = "Bay";
                ((ToolStrip)FieldOf(filters, "tsRecords")).Items["btnSave"].PerformClick();
                // The taken name Bay produced one message box and no save.
                Assert.Single(refused);
                Assert.DoesNotContain(dataAccess.Calls, c => c.MethodName == "SaveProductFilter");
                FieldOf(filters, "textBoxName").Text = "Garden";
                ((ComboBox)FieldOf(filters, "comboBoxFilterDirection")).SelectedIndex = 1;
                ((ComboBox)FieldOf(filters, "comboBoxSecuritySetting")).SelectedIndex = 1;
                ((ToolStrip)FieldOf(filters, "tsRecords")).Items["btnSave"].PerformClick();
            }
            boxes.Stop();
            var saved = (ProductFilter)dataAccess.Calls.Single(c => c.MethodName == "SaveProductFilter").Args[0];
            // The new filter has no ID yet, takes the direction and security setting at index 1,
            // and leaves the other two fields null.
            Assert.Equal(new object[] { null, "Garden", true, "Dealer", null, null }, new object[] { saved.ID, saved.Name, saved.FilterDirection, saved.SecuritySettingName, saved.PKClientGroupingID, saved.ConfiguratorContext });
        }
    }
}
