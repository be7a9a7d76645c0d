/*
 * Drives the looks setup form through its ratio, base look and looks pages by clicking its buttons
 * and radio buttons, then reads the arguments recorded for each save. The base look and looks
 * pages become enabled after the page before them saves. The test therefore primes counts and
 * lists just before each save. The other tests check that an unsaved row blocks a page change and
 * is offered for saving on close, and that disposing the form disposes pages swapped out of its
 * content panel.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using WeltaRiaEditor.Tests;
using Xunit;

namespace WeltaRiaEditor.Screens.Tests
{
    public class LooksSetupTests
    {
        /// <summary>
        /// Searches every nested container for a control by name; the [0] index throws if nothing
        /// matches.
        /// </summary>
        private static T Find<T>(Control form, string name) where T : Control => (T)form.Controls.Find(name, true)[0];

        /// <summary>
        /// Clicks the add button and returns the list's selected item, which is taken to be the row
        /// just added.
        /// </summary>
        private static object AddRow(Form form)
        {
            Find<Button>(form, "butAdd").PerformClick();
            return Find<ListBox>(form, "lstItems").SelectedItem;
        }

        [Fact]
        public void ARatioThenABaseLookOnItThenALookOnBothAreSavedAndEachOpensTheNextPage()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            var ratio = new Ratios { RatioID = 5, Name = "1:2" };
            var baseLook = new BaseLooks { BaseLookID = 7, Name = "Pair" };
            // This becomes the new look's answer order, asserted as 4 at the end.
            dataAccess.Answers["GetMaxLayoutAnswersOrderUseOrder"] = 4;
            using (var form = new frmLooksSetup(EditorMemory.Editor(dataAccess)))
            {
                form.Show();
                Assert.False(Find<RadioButton>(form, "radioBaseLook").Enabled);
                var row = (UCRatioAnswers.RatioAnswer)AddRow(form);
                row.Values = "1, 2";
                // The ratio count and list are answered only from here on: with no count the base
                // look page stays disabled, as asserted above, and after the save it becomes
                // enabled.
                dataAccess.Answers["GetRatioCount"] = 1;
                dataAccess.Answers["GetAllRatios"] = new List<Ratios> { ratio };
                Find<Button>(form, "butSave").PerformClick();
                var savedRatio = dataAccess.Calls.Single(c => c.MethodName == "SaveRatios").Args;
                // The values text 1, 2 splits into two decimal ratio values, and the dimension
                // answer takes the default name New Ratio.
                Assert.Equal(new[] { 1m, 2m }, ((List<RatioValues>)savedRatio[1]).Select(v => v.Value));
                Assert.Equal("New Ratio", ((DimensionAnswers)savedRatio[2]).DisplayName);
                Assert.True(Find<RadioButton>(form, "radioBaseLook").Enabled);
                Assert.False(Find<RadioButton>(form, "radioLooks").Enabled);

                Find<RadioButton>(form, "radioBaseLook").Checked = true;
                ((BaseLooks)AddRow(form)).NumberWindows = 2;
                // Checking the first link, the ratio primed above, makes it the ratio list saved
                // with the base look.
                Find<CheckedListBox>(form, "clbLinks").SetItemChecked(0, true);
                dataAccess.Answers["GetBaseLooksCount"] = 1;
                dataAccess.Answers["GetAllBaseLooks"] = new List<BaseLooks> { baseLook };
                Find<Button>(form, "butSave").PerformClick();
                var savedBaseLook = dataAccess.Calls.Single(c => c.MethodName == "SaveBaseLooks").Args;
                Assert.Equal(2, ((BaseLooks)savedBaseLook[0]).NumberWindows);
                Assert.Equal(new[] { ratio }, (List<Ratios>)savedBaseLook[1]);
                Assert.True(Find<RadioButton>(form, "radioLooks").Enabled);

                Find<RadioButton>(form, "radioLooks").Checked = true;
                ((Looks)AddRow(form)).BackendName = "PAIR";
                var links = Find<CheckedListBox>(form, "clbLinks");
                // On the looks page the link list holds ratios first, then base looks, so index 0
                // is the ratio and index 1 the base look.
                Assert.Equal(new object[] { ratio, baseLook }, links.Items.Cast<object>());
                links.SetItemChecked(0, true);
                links.SetItemChecked(1, true);
                Find<Button>(form, "butSave").PerformClick();
                var savedLook = dataAccess.Calls.Single(c => c.MethodName == "SaveLooks").Args;
                Assert.Equal(new[] { ratio }, (List<Ratios>)savedLook[1]);
                // The checked base look becomes one link carrying its ID 7 and BaseLookNumber 1.
                Assert.Equal((7, 1), ((List<LooksToBaseLooks>)savedLook[2]).Select(b => (b.BaseLookID, b.BaseLookNumber)).Single());
                var answer = (LayoutAnswers)savedLook[3];
                // The layout answer takes the default name New Look, the backend name typed on the
                // row, and the order answered for GetMaxLayoutAnswersOrderUseOrder.
                Assert.Equal(("New Look", "PAIR", 4), (answer.DisplayName, answer.BackendName, answer.AnswerOrder));
            }
        }

        [Fact]
        public void UnsavedChangesHoldThePageAndAreOfferedForSavingOnClose()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetRatioCount"] = 1;
            dataAccess.Answers["GetAllRatios"] = new List<Ratios> { new Ratios { RatioID = 5, Name = "1:2" } };
            // The form is not in a using block because the close button is expected to close it;
            // the last assertion accepts either disposal or hiding.
            var form = new frmLooksSetup(EditorMemory.Editor(dataAccess));
            form.Show();
            Find<RadioButton>(form, "radioBaseLook").Checked = true;
            AddRow(form);
            // Run returns the one message shown during the page switch; the switch is refused, so
            // the base look page stays checked and loaded.
            string said = MessageBoxCloser.Run(() => Find<RadioButton>(form, "radioRatioAnswers").Checked = true);
            Assert.Equal("Save the base look changes before changing pages.", said);
            Assert.True(Find<RadioButton>(form, "radioBaseLook").Checked);
            Assert.IsType<UCBaseLooks>(Find<Panel>(form, "pnlContent").Controls[0]);
            // Answering Yes to the save prompt must lead to exactly one base look save before the
            // form goes away.
            var seen = MessageBoxCloser.Answer(() => Find<Button>(form, "butClose").PerformClick(), f => DialogResult.Yes);
            Assert.Equal(new[] { "Do you want to save your changes?" }, seen);
            Assert.Single(dataAccess.Calls, c => c.MethodName == "SaveBaseLooks");
            Assert.True(form.IsDisposed || !form.Visible);
        }

        [Fact]
        public void DisposingTheFormDisposesThePagesNoLongerShown()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetRatioCount"] = 1;
            var form = new frmLooksSetup(EditorMemory.Editor(dataAccess));
            form.Show();
            // The ratio page is captured before the switch so its disposal can be checked after it
            // has left the panel.
            var ratioPage = Find<Panel>(form, "pnlContent").Controls[0];
            Find<RadioButton>(form, "radioBaseLook").Checked = true;
            Assert.IsType<UCBaseLooks>(Find<Panel>(form, "pnlContent").Controls[0]);
            form.Dispose();
            Assert.True(ratioPage.IsDisposed);
        }
    }
}
