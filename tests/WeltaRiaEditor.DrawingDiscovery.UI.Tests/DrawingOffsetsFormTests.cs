/*
 * Tests the drawing offsets form over EditorMemory's MemoryDataAccess, whose Answers dictionary
 * gives each method's return value by name and whose Calls list records calls with their
 * arguments. Open hands the form that object's transparent proxy as IEditorDataAccess, so the
 * form's data calls land in Calls. Tests press toolstrip buttons by name and let MessageBoxCloser
 * answer the windows a click opens, collecting their texts. They then check which saves, deletes
 * and change-control entries were recorded. Several tests set the listing's CurrentOffsetGroup
 * through reflection rather than by selecting a grid row.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.DrawingDiscovery.UI;
using WeltaRiaEditor.TemplatesLogicCore;
using WeltaRiaEditor.Tests;
using Xunit;
using ZALDETIA.ZalnoTix.DrawingDiscovery.UI;

namespace WeltaRiaEditor.DrawingDiscovery.UI.Tests
{
    public class DrawingOffsetsFormTests
    {
        /// <summary>
        /// Answers every lookup the form makes as it opens; the given groups become the whole list,
        /// and the first of them, or null when none is given, becomes the single-group answer.
        /// </summary>
        private static EditorMemory.MemoryDataAccess DataAccess(params DrawingOffsetGroup[] groups)
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetAllDrawingOffsetGroups"] = groups;
            dataAccess.Answers["GetDrawingOffsetGroup"] = groups.FirstOrDefault();
            // One group type; the listing shows it as Double hung, as the read-only test checks.
            dataAccess.Answers["GetAllDrawingOffsetGroupTypes"] = new[] { new DrawingOffsetGroupType { Name = "Double Hung" } };
            dataAccess.Answers["GetSeries"] = new[] { new KeyValuePair<string, int>("Series 100", 100) };
            dataAccess.Answers["GetProductTypes"] = new KeyValuePair<string, ProductTypes>[0];
            dataAccess.Answers["GetShapes"] = new KeyValuePair<string, WindowTypes>[0];
            dataAccess.Answers["GetProductConfigurations"] = new KeyValuePair<string, ProductConfigurations>[0];
            dataAccess.Answers["GetAssignedDrawingOffsetCases"] = new DrawingOffsetCase[0];
            dataAccess.Answers["GetOffsetGroupAvailableTemplates"] = new KeyValuePair<TemplateTypes, List<KeyValuePair<string, int>>>[0];
            return dataAccess;
        }

        private static DrawingOffsetsForm Open(EditorMemory.MemoryDataAccess dataAccess, bool readOnly = false)
        {
            var editorDataAccess = (IEditorDataAccess)dataAccess.GetTransparentProxy();
            var form = new DrawingOffsetsForm();
            // Initialize gets no first argument, a change control built on the same proxy so that
            // its log entries are recorded too, and the read-only flag.
            form.Initialize(null, new PKChangeControl(1, Guid.NewGuid(), "ann", editorDataAccess), readOnly, editorDataAccess);
            form.Show();
            // DoEvents runs the pending window messages so the shown form's controls are filled
            // before a test reads them.
            Application.DoEvents();
            return form;
        }

        private static ToolStripItem Tool(Control listing, string name)
        {
            // Searches both toolstrips at any depth; Single throws unless exactly one item has the
            // name.
            return listing.Controls.Find("toolStripList", true).Concat(listing.Controls.Find("toolStripDetails", true)).Cast<ToolStrip>()
                .SelectMany(t => t.Items.Cast<ToolStripItem>()).Single(i => i.Name == name);
        }

        [Fact]
        public void AGroupOfTheDatabaseIsCopiedUnderANewNameAndSavedAsANewGroup()
        {
            var group = new DrawingOffsetGroup { Name = "Casement offsets", ID = 4, GroupType = new DrawingOffsetGroupType { Name = "Double Hung" } };
            var dataAccess = DataAccess(group);
            DrawingOffsetsForm form = Open(dataAccess);
            var listing = (DrawingOffsetGroupListingControl)form.Controls.Find("ctlDrawingOffsetGroupListing", true).Single();
            Assert.Equal(new[] { group }, listing.DataContext);
            // Windows' grid selects its first row when it is bound and the list then takes that row's group from
            // the database; Mono's grid selects none.
            typeof(DrawingOffsetGroupListingControl).GetProperty("CurrentOffsetGroup").SetValue(listing, dataAccess.Answers["GetDrawingOffsetGroup"]);
            // Any comes before the series the data access returns.
            Assert.Equal(new[] { "Any", "Series 100" }, listing.AvailableSeries.Select(s => s.Key));

            // Copy makes a new group from the current one; Save then sends it to the data access.
            Tool(listing, "tsbCopy").PerformClick();
            Tool(listing, "tsbSave").PerformClick();

            var saved = (ADrawingOffsetGroup)dataAccess.Calls.Single(c => c.MethodName == "SaveDrawingOffsetGroup").Args[0];
            // Copy of is prefixed to the name and the ID is UNSET_ID, so it is saved as a new
            // group, not over group 4.
            Assert.Equal("Copy of Casement offsets", saved.Name);
            Assert.Equal(ADrawingOffsetGroup.UNSET_ID, saved.ID);
            form.Close();
        }

        [Fact]
        public void AGroupAddedFromTheChosenTypeIsSavedAsANewGroupOfThatType()
        {
            var dataAccess = DataAccess();
            DrawingOffsetsForm form = Open(dataAccess);
            var listing = (DrawingOffsetGroupListingControl)form.Controls.Find("ctlDrawingOffsetGroupListing", true).Single();

            // Add opens the type chooser; OK takes the only type there.
            List<string> asked = MessageBoxCloser.Answer(() => Tool(listing, "tsbAdd").PerformClick(), f => DialogResult.OK);
            Tool(listing, "tsbSave").PerformClick();

            Assert.Equal(new[] { "Select Drawing Group Type" }, asked);
            var saved = (ADrawingOffsetGroup)dataAccess.Calls.Single(c => c.MethodName == "SaveDrawingOffsetGroup").Args[0];
            // (Its name is not checked: once the list is reloaded, Mono's name box writes its next text into it.)
            Assert.Equal("Double hung", saved.GroupType.Name);
            Assert.Equal(ADrawingOffsetGroup.UNSET_ID, saved.ID);
            // The change control logged the save with the Create action as its first argument.
            Assert.Equal((int)ChangeControlActions.Create, dataAccess.Calls.Single(c => c.MethodName == "SaveChangeControlChange").Args[0]);
            form.Close();
        }

        [Fact]
        public void AGroupsSaveAndRemovalAreLoggedAsTheChangeControlNamesThem()
        {
            var group = new DrawingOffsetGroup { Name = "Casement offsets", ID = 4, GroupType = new DrawingOffsetGroupType { Name = "Double Hung" } };
            var dataAccess = DataAccess(group);
            DrawingOffsetsForm form = Open(dataAccess);
            var listing = (DrawingOffsetGroupListingControl)form.Controls.Find("ctlDrawingOffsetGroupListing", true).Single();
            typeof(DrawingOffsetGroupListingControl).GetProperty("CurrentOffsetGroup").SetValue(listing, group);

            Tool(listing, "tsbSave").PerformClick();
            // Made current again before the delete, which is confirmed with Yes.
            typeof(DrawingOffsetGroupListingControl).GetProperty("CurrentOffsetGroup").SetValue(listing, group);
            MessageBoxCloser.Answer(() => Tool(listing, "tsbDelete").PerformClick(), f => DialogResult.Yes);

            // The delete receives the group's ID, 4.
            Assert.Equal(4, dataAccess.Calls.Single(c => c.MethodName == "DeleteDrawingOffsetGroup").Args[0]);
            // The form named another version's actions (Modify, Remove), which the change control logs with no details.
            var logged = dataAccess.Calls.Where(c => c.MethodName == "SaveChangeControlChange").Select(c => Tuple.Create((int)c.Args[0], (string)c.Args[5]));
            // Each entry is the action and the sixth argument, the logged text; the save's entry
            // comes before the delete's.
            Assert.Equal(new[] {
                Tuple.Create((int)ChangeControlActions.Alter, "Successfully changed the offset group"),
                Tuple.Create((int)ChangeControlActions.Delete, "Successfully deleted drawing offset group") }, logged);
            form.Close();
        }

        [Fact]
        public void TheCurrentGroupsOffsetsAreListedUnderTheirCategoriesInTheModelsOrder()
        {
            var groupType = new DrawingOffsetGroupType { Name = "Double Hung" };
            var prefit = new DrawingOffsetType { ID = 1, BackendName = "Prefit", DisplayName = "Prefit", Catagory = DrawingOffsetTypeCatagories.Prefit };
            var glass = new DrawingOffsetType { ID = 2, BackendName = "Glass Top", DisplayName = "Glass top", Catagory = DrawingOffsetTypeCatagories.GlassOffset };
            var daylight = new DrawingOffsetType { ID = 3, BackendName = "DLO Top", DisplayName = "DLO top", Catagory = DrawingOffsetTypeCatagories.DLOOffset };
            foreach (var type in new[] { prefit, glass, daylight })
                groupType.DrawingOffsetTypes.Add(type);
            // The new group gets one offset per type of its group type, three here, which the
            // Single checks below rely on.
            DrawingOffsetGroup group = DrawingOffsetGroup.GenerateNewOffsetGroup(groupType);
            group.ID = 4;
            DrawingOffsetsForm form = Open(DataAccess(group));
            var listing = (DrawingOffsetGroupListingControl)form.Controls.Find("ctlDrawingOffsetGroupListing", true).Single();
            typeof(DrawingOffsetGroupListingControl).GetProperty("CurrentOffsetGroup").SetValue(listing, group);

            // Every child of pnlOffsets is taken as an offset listing; Cast throws on any other
            // control.
            var offsets = listing.Controls.Find("pnlOffsets", true).Single().Controls.Cast<DrawingOffsetListingControl>();
            // The group control titled WeltaRiaEditor's glass and daylight opening categories by another version's names (Glass, DLO).
            Assert.Equal(new[] { "Glass offsets", "Daylight opening offsets", "Prefit offsets" }, offsets.Select(o => o.ListingHeader));
            // The listings come in the order glass, daylight opening, prefit, though the prefit
            // type was added first.
            Assert.Equal(new[] { glass, daylight, prefit }, offsets.Select(o => Assert.Single(o.DataContext).OffsetType));
            form.Close();
        }

        [Fact]
        public void AGroupIsNotSavedWhileACaseRepeatsAnotherOfItsOwnOrOneAnotherGroupHolds()
        {
            var group = new DrawingOffsetGroup { Name = "Casement offsets", ID = 4, GroupType = new DrawingOffsetGroupType { Name = "Double Hung" } };
            group.DrawingOffsetCases.Add(new DrawingOffsetCase { SeriesID = 100 });
            // Two cases with the same series repeat each other inside this group.
            group.DrawingOffsetCases.Add(new DrawingOffsetCase { SeriesID = 100 });
            var dataAccess = DataAccess(group, new DrawingOffsetGroup { Name = "Slider offsets", ID = 7, GroupType = group.GroupType });
            // Group 7's assigned cases hold a series 100 case too, which clashes once the repeat
            // is gone.
            dataAccess.Answers["GetAssignedDrawingOffsetCases"] = new[] { new DrawingOffsetCase { SeriesID = 100 } };
            DrawingOffsetsForm form = Open(dataAccess);
            var listing = (DrawingOffsetGroupListingControl)form.Controls.Find("ctlDrawingOffsetGroupListing", true).Single();
            typeof(DrawingOffsetGroupListingControl).GetProperty("CurrentOffsetGroup").SetValue(listing, group);

            // The first save stops at the repeat within the group, before other groups are looked
            // up.
            Assert.Equal(new[] { "Offset group cannot be saved as duplicate found" },
                MessageBoxCloser.Answer(() => Tool(listing, "tsbSave").PerformClick(), f => DialogResult.OK));
            // Removing the repeat leaves one case; the next save looks up group 7's cases, finds
            // series 100 there, and names case 1 and Slider offsets.
            group.DrawingOffsetCases.RemoveAt(1);
            Assert.Equal(new[] { "Offset group case 1 cannot be saved as it exists already in Slider offsets." },
                MessageBoxCloser.Answer(() => Tool(listing, "tsbSave").PerformClick(), f => DialogResult.OK));

            Assert.DoesNotContain(dataAccess.Calls, c => c.MethodName == "SaveDrawingOffsetGroup");
            // Only the second save looked up assigned cases, and only for group 7, not for the
            // current group 4.
            Assert.Equal(7, Assert.Single(dataAccess.Calls, c => c.MethodName == "GetAssignedDrawingOffsetCases").Args[0]);
            // The group's unsaved change is asked about on closing.
            MessageBoxCloser.Answer(() => form.Close(), f => DialogResult.No);
        }

        [Fact]
        public void AReadOnlyFormHidesTheEditingToolsAndNamesTheTypesInItsOwnTexts()
        {
            DrawingOffsetsForm form = Open(DataAccess(), readOnly: true);
            var listing = (DrawingOffsetGroupListingControl)form.Controls.Find("ctlDrawingOffsetGroupListing", true).Single();
            // Both toolstrips holding the buttons the other tests press are hidden.
            Assert.False(listing.Controls.Find("toolStripList", true).Single().Visible);
            Assert.False(listing.Controls.Find("toolStripDetails", true).Single().Visible);
            Assert.Equal("Double hung", listing.AvailableDrawingOffsetGroupTypes.Single().Name);
            // The product configuration answer is empty, yet the listing offers one entry,
            // Standard.
            Assert.Equal("Standard", listing.AvailableProductConfigurations.Single().Key);
            form.Close();
        }
    }
}
