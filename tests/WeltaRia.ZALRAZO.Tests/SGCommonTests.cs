/*
 * Tests the stained glass common tab, SGCommon, which builds a property list from the design, data
 * access and render control held in SGHelper's static fields. The constructor fills a design with
 * three layers, a cluster and four components, sets those static fields, and subscribes to the
 * status and change events; only then does it call Initialize, which reads them. Tests reach the
 * list's rows by category and label and drive their editors by calling Control's protected event
 * methods through reflection, as typing, leaving, entering or clicking would. FakeDataAccess
 * answers with fixed values, so only its glass list and its thickness answer shape the results.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using WeltaRia;
using WeltaRia.ZALRAZO;
using Xunit;
using ZALDETIA.Controls.PropControl;
using ZALDETIA.Controls.RenderControl;

namespace WeltaRia.ZALRAZO.Tests
{
    public class SGCommonTests
    {
        /// <summary>
        /// A derived design type with no members of its own, so the tests can create an
        /// AStainedGlass.
        /// </summary>
        private class TestGlass : AStainedGlass { }

        private class FakeDataAccess : WeltaRia.Data.IDataAccess
        {
            /// <summary>
            /// GetStainedGlassList returns this same list; the constructor adds G-300 and G-400, so
            /// index 1 in the part picker is G-400.
            /// </summary>
            public ArrayList Glasses = new ArrayList();
            public bool DebugMode { get; set; }
            public bool CreatingPKCache { get; set; }
            public int CurrentBrandID { get { return 0; } }
            public TormeVex.ManufacturerMeasurementTypes BackendMeasurementType { get { return TormeVex.ManufacturerMeasurementTypes.Imperial; } }
            public TormeVex.ManufacturerMeasurementTypes UserMeasurementType { get { return TormeVex.ManufacturerMeasurementTypes.Imperial; } }
            public string ConfiguratorImagesRelativePath { get; set; } = "";
            public Hashtable ProductGroups { get { return new Hashtable(); } }
            public string ConnectionString { get { return ""; } }
            public TormeVex.Preferences.clsPreferencesList GetPreferences(System.Collections.Generic.List<int> Brands) { return new TormeVex.Preferences.clsPreferencesList(); }
            public object GetGrilleEngine() { return null; }
            public object GetGrilleAppClass(int GAI, string monikeranddll) { return null; }
            public object GetGrillePatternClass(int GPI, string monikeranddll) { return null; }
            public object GetMullWindowGroupClass(int WrapID) { return null; }
            public object GetMullWindowGroup(int WrapID, int WID, int WSID) { return null; }
            public object GetPKLibrary(int ID, string ClassName) { return null; }
            public CallWidthToCallHeightList GetWindowCallSizeAnswers(string ShortDescription) { return null; }
            public object GetParametric(string Class) { return null; }
            public object GetWindowSetVMulls(int WSID, int NumberWide, int NumberHigh) { return null; }
            public object GetCommonObject() { return null; }
            public System.Collections.ArrayList GetAllWindowsets() { return null; }
            public System.Collections.Generic.List<WeltaRia.Data.TransformationMapping> GetTransformationMappings(System.Collections.Generic.List<int> SourceWSIDs) { return null; }
            public string AppPath { get { return ""; } }
            public ArrayList GetStainedGlassList() { return Glasses; }
            public int PKVersion { get { return 0; } }
            public string PKPath { get { return ""; } }
            public string ConfiguratorPath { get { return ""; } }
            public WeltaRia.Data.SQLConnectionType DataAccessSQLConnectionType { get { return WeltaRia.Data.SQLConnectionType.SQLite; } }
            public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2) { return 0f; }
            public float LookupPricingAttr(string PriceCode, string PriceGroup, string Attr1, string Attr2, int priceBook) { return 0f; }
            public float LookupPricingDim(string PriceCode, string PriceGroup, float Width, float Height, ref WeltaRia.Data.PricingReturnCodes ReturnCode, int priceBook) { return 0f; }
            public string LookupDimAttrBestFit(string Code, string Group, float Width, float Height, ref WeltaRia.Data.PricingReturnCodes ReturnCode) { return ""; }
            public string LookupLimitationDimAttr(string TableName, string GroupID, float Width, float Height, WeltaRia.Data.PricingReturnCodes ReturnCode, WeltaRia.Data.RoundFirst roundFirst) { return ""; }
            public string LookupLimitationDimAttr(string TableName, string GroupID, float Width, float Height, WeltaRia.Data.PricingReturnCodes ReturnCode, WeltaRia.Data.RoundFirst roundFirst, bool IsMessageNeedToTranslate) { return ""; }
            public DateTime EffectiveOrCurrentDate { get { return DateTime.Today; } }
            public bool ProductGroupApplies(int productGroupID) { return true; }
            public bool IsClientInPKClientGrouping(int groupID) { return false; }
            public string LookupDimAttr(string Code, string Group, float Width, float Height, ref WeltaRia.Data.PricingReturnCodes ReturnCode) { return ""; }
            public string LookupAttribute(string Attr1, string Attr2, string Attr3, string Group) { return ""; }
            public int GetLeadTimeCodeValue(string LeadTimeCode) { return 0; }
            public IDictionary<string, string> LookupAttributesByAttr1And2(string Attr1, string Attr2, int GroupID) { return new Dictionary<string, string>(); }
            /// <summary>
            /// Both translations hand back the text they are given, so labels and messages appear
            /// untranslated.
            /// </summary>
            public string TranslateMessage(string keyColumnValue, TranslationTables translationTable) { return keyColumnValue; }
            public string TranslateMessage(string defaultValue, string keyColumnValue, TranslationTables translationTable, string toTranslateColumnName) { return defaultValue; }
            public string GetStandardPKMessageTranslation(int messageId, string defaultValue) { return defaultValue; }
            public string WorkingPath { get { return ""; } }
            public DrawingOffsetList GetDrawingOffsets(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf) { return new DrawingOffsetList(); }
            public string ConfiguratorImagesPath { get { return ""; } }
            public System.Globalization.CultureInfo ReportsCulture { get; set; }
            public object GetLibrary() { return null; }
            public int GetTokenNodeID(string tokenNodeName) { return 0; }
            public object GetWindowGroupStandardObject() { return null; }
            public object GetWindowSet(int WSID) { return null; }
            public object GetWindowSet(int WSID, bool checkProductFilters) { return null; }
            public object GetWindowSetHMull(int WSID) { return null; }
            public object GetWindowSetVMull(int WSID) { return null; }
            public void Dispose() { }
            /// <summary>
            /// Only TotalThickness gets an answer: the ref argument is rewritten to the
            /// comma-separated list "1/2, 3/4" and 1.0 is returned. Any other type returns 0.0 and
            /// leaves the argument alone. The Total Thickness row then offers 1/2, 3/4 and Other.
            /// </summary>
            public double GetSGDimension(ref string type)
            {
                if (type != "TotalThickness")
                    return 0.0;
                type = "1/2, 3/4";
                return 1.0;
            }
        }

        /// <summary>
        /// Starts Complete, with thickness 1/2, the first of the thicknesses the data access
        /// offers.
        /// </summary>
        private readonly TestGlass glass = new TestGlass { DesignName = "Rose", TotalThickness = "1/2", Status = ConfigurationStatus.Complete };
        private readonly FakeDataAccess data = new FakeDataAccess();
        private readonly List<string> statuses = new List<string>();
        private readonly SGCommon common = new SGCommon();
        private int confChanges;

        public SGCommonTests()
        {
            // Grain 135 is whole, so its row gets one icon and the text 135°; the area 12.5 shows
            // as 12.5 sq in.
            glass.SGList.Add(new SGLayer { Name = "Layer 1", Piece = new SGPiece { PartNumber = "G-100", GrainDirection = 135 }, TotalGlassArea = 12.5, ImageID = Guid.NewGuid() });
            // No piece: this layer is listed with only its own row, whose text points to the Glass
            // tab.
            glass.SGList.Add(new SGLayer { Name = "Connected Lead" });
            // Grain 22.5 is not whole, so this layer's grain row has no tag and no icon.
            glass.SGList.Add(new SGLayer { Name = "Layer 2", Piece = new SGPiece { PartNumber = "G-200", GrainDirection = 22.5f }, ImageID = Guid.NewGuid() });
            glass.ClusterList.Add(new ClusterLayer { Name = "Cluster A", PartNumber = "C-1" });
            glass.Caming = new SGComponent { Name = "Lead Came", TotalLength = 40 };
            // Box and spacer each set one limitation, Type Flat and Width 1/4, and the list shows
            // each with "only" after it.
            glass.Box = new SGComponent { Name = "U Channel", Area = 3, Perimeter = 20, LimitationType = "Flat" };
            glass.Spacer = new SGComponent { Name = "Spacer 1", Area = 2, Perimeter = 18, LimitationWidth = "1/4" };
            glass.Backer = new SGComponent { Name = "Backer 1", Area = 100, Perimeter = 40 };
            data.Glasses.Add(new SGPiece { PartNumber = "G-300", GrainDirection = 90 });
            data.Glasses.Add(new SGPiece { PartNumber = "G-400", GrainDirection = 0 });
            // These fields are static, so each test's constructor replaces what an earlier test
            // left; Initialize reads the design through them, as its rerun on a new oSG shows.
            SGHelper.oSG = glass;
            SGHelper.oDA = data;
            SGHelper.oRD = new RenderControl();
            // Subscribed before Initialize so the two statuses it reports, the loading text and
            // then an empty one, are caught.
            common.UpdateStatus += s => statuses.Add(s);
            // confChanges counts each ConfChanged raise; EditsChangeTheDesign checks it.
            common.ConfChanged += () => confChanges++;
            common.Initialize();
        }

        /// <summary>
        /// The property list is the single PropControl on common's first child control; Single
        /// throws if there is none or more than one.
        /// </summary>
        private PropControl Props { get { return common.Controls[0].Controls.OfType<PropControl>().Single(); } }

        private PropCategoryItem Category(string name) { return Props.Categories.Single(c => c.Name == name); }

        /// <summary>
        /// First, because labels such as the indented Part Number repeat under each layer; this
        /// returns the earliest.
        /// </summary>
        private PropAttributeItem Row(string category, string label) { return Category(category).AttributePropItems.First(a => a.Label == label); }

        /// <summary>
        /// Calls a protected On... method of Control by reflection, so the control raises its event
        /// as it would on user input.
        /// </summary>
        private static void Invoke(Control control, string method, EventArgs e)
        {
            typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { e });
        }

        private Control Editor(PropAttributeItem item)
        {
            // UpdateMe is called before the search; the editor is the one control whose Tag is the
            // row item.
            Props.UpdateMe();
            return Props.Controls.Cast<Control>().Single(c => c.Tag == item);
        }

        /// <summary>
        /// Configuration rows only: the editor's text is set and Leave is raised, which is when the
        /// edit reaches the design.
        /// </summary>
        private void Type(string label, string value)
        {
            Control text = Editor(Row("Configuration", label));
            text.Text = value;
            Invoke(text, "OnLeave", EventArgs.Empty);
        }

        [Fact]
        public void InitializeListsTheDesignByCategory()
        {
            Assert.Equal(new[] { "Configuration", "Glass", "Cluster", "Caming", "Box Channel", "Spacer", "Backer" }, Props.Categories.Select(c => c.Name));
            Assert.Equal(new[] { "Unit Type", "Configuration Status", "Total Thickness", "Design Name" }, Category("Configuration").AttributePropItems.Select(a => a.Label));
            Assert.Equal(new[] { "1/2", "3/4", "Other" }, Row("Configuration", "Total Thickness").Values);
            // Locked here, yet Type still changes the unit type in EditsChangeTheDesign, since it
            // sets the editor's text directly.
            Assert.True(Row("Configuration", "Unit Type").Locked);

            // A CONNECTED layer gets only its pointer row; the others their part number, grain and areas.
            Assert.Equal(new[] { "Layer 1", "    Part Number", "    Grain Direction", "    Glass Area Total", "    Glass BoxArea Total", "Connected Lead", "Layer 2", "    Part Number", "    Grain Direction", "    Glass Area Total", "    Glass BoxArea Total" },
                Category("Glass").AttributePropItems.Select(a => a.Label));
            // Indices: 0 is Layer 1, 1 to 4 its four rows, 5 Connected Lead, 6 Layer 2, and 7 to
            // 10 its rows.
            PropAttributeItem[] rows = Category("Glass").AttributePropItems.ToArray();
            Assert.Equal("G-100", rows[1].Attribute);
            Assert.Equal(PropAttributeType.ButtonEdit, rows[1].Type);
            // The grain row's tag carries the degree text, while its Attribute, seen in
            // UpdatePartNumber's test, is the bare 135.
            Assert.Equal("135°", ((DropDownImageItem)rows[2].Tag).Text);
            Assert.Single(rows[2].ImageListIcon.Images);
            Assert.Equal("12.5 sq in", rows[3].Attribute);
            Assert.Equal("Click the Glass tab for more detail.", rows[5].Attribute);
            // A grain angle that is not a whole number gets no icon.
            Assert.Equal("22.5", rows[8].Attribute);
            Assert.Null(rows[8].Tag);
            Assert.Empty(rows[8].ImageListIcon.Images);

            Assert.Equal("C-1", Row("Cluster", "    Part Number").Attribute);
            // Caming is listed by its component name, with its total length.
            Assert.Equal("Total Length: 40 in", Row("Caming", "Lead Came").Attribute);
            // Only the limitations that are set are listed.
            Assert.Equal(new[] { "Box Area: 3 sq in", "Perimeter: 20 in", "Type: Flat only" }, Category("Box Channel").AttributePropItems.Select(a => a.Attribute));
            Assert.Equal(new[] { "Area: 2 sq in", "Perimeter: 18 in", "Width: 1/4 only" }, Category("Spacer").AttributePropItems.Select(a => a.Attribute));
            // Initialize reported exactly these two statuses, in this order.
            Assert.Equal(new[] { "Loading Common tab ...", "" }, statuses);

            // An empty design lists only its configuration.
            SGHelper.oSG = new TestGlass();
            // Initialize rebuilds the list from whatever oSG now holds.
            common.Initialize();
            Assert.Equal(new[] { "Configuration" }, Props.Categories.Select(c => c.Name));
        }

        [Fact]
        public void CompleteIsOfferedOnlyWhileTheConfigurationIsComplete()
        {
            // Fetched once and read again after each call, so the same row item is updated in
            // place.
            PropAttributeItem status = Row("Configuration", "Configuration Status");
            // With true, Complete leaves the offered values and a Complete design drops to
            // Incomplete.
            common.UpdateConfigurationStatuses(true);
            Assert.DoesNotContain("Complete", status.Values);
            Assert.Equal(ConfigurationStatus.Incomplete, glass.Status);
            Assert.Equal("Incomplete", status.Attribute);

            // With false, Complete is offered again, and this design, left Incomplete by the call
            // above, goes back to Complete.
            common.UpdateConfigurationStatuses(false);
            Assert.Contains("Complete", status.Values);
            Assert.Equal(ConfigurationStatus.Complete, glass.Status);
            Assert.Equal("Complete", status.Attribute);

            // Only Complete is demoted: a status the user picked stays.
            Type("Configuration Status", "NeedCAD");
            // Typing into the status row sets the design's status directly.
            Assert.Equal(ConfigurationStatus.NeedCAD, glass.Status);
            common.UpdateConfigurationStatuses(true);
            Assert.Equal(ConfigurationStatus.NeedCAD, glass.Status);
        }

        [Fact]
        public void EditsChangeTheDesign()
        {
            // Leading and trailing spaces are trimmed off.
            Type("Design Name", "  Tulip ");
            Assert.Equal("Tulip", glass.DesignName);

            Type("Unit Type", "Laminated");
            Assert.Equal(SGUnitType.Laminated, glass.UnitType);
            // The unit type edit raised ConfChanged once; the design name edit above raised none.
            Assert.Equal(1, confChanges);

            // Other keeps the thickness and adds a row to type one in.
            Type("Total Thickness", "Other");
            Assert.Equal("1/2", glass.TotalThickness);
            // Picking Other empties the row's text but keeps 1/2 in the design.
            Assert.Equal("", Row("Configuration", "Total Thickness").Attribute);
            // The added row's label is indented six spaces; its value is trimmed before it is
            // stored, and the row is then removed.
            Type("      Other", " 5/8 ");
            Assert.Equal("5/8", glass.TotalThickness);
            Assert.DoesNotContain(Category("Configuration").AttributePropItems, a => a.Label == "      Other");

            Type("Total Thickness", "3/4");
            Assert.Equal("3/4", glass.TotalThickness);
            // The three thickness edits, Other, 5/8 and 3/4, bring the count from 1 to 4.
            Assert.Equal(4, confChanges);
        }

        [Fact]
        public void UpdatePartNumberRewritesOnlyThatLayersRows()
        {
            // Layer 2's part and grain rows are 7 and 8; layer 1's rows keep their values.
            common.UpdatePartNumber("Layer 2", "G-900", "45");
            PropAttributeItem[] rows = Category("Glass").AttributePropItems.ToArray();
            Assert.Equal(new[] { "G-100", "135" }, new[] { rows[1].Attribute, rows[2].Attribute });
            Assert.Equal(new[] { "G-900", "45" }, new[] { rows[7].Attribute, rows[8].Attribute });

            // A layer name not in the list changes nothing.
            common.UpdatePartNumber("Layer 9", "G-1", "0");
            Assert.Equal("G-100", Category("Glass").AttributePropItems[1].Attribute);

            // An earlier layer's update stops at the next layer.
            common.UpdatePartNumber("Layer 1", "G-5", "15");
            // rows was taken before these updates, so the row items are rewritten in place; layer
            // 1's update stops at Layer 2's row and leaves G-900.
            Assert.Equal(new[] { "G-5", "G-900" }, new[] { rows[1].Attribute, rows[7].Attribute });
        }

        [Fact]
        public void PickingAGlassChangesTheLayersPart()
        {
            string changedLayer = null;
            // The handler records the layer and puts the chosen piece into the design's first
            // layer.
            common.PartNumberChanged += (layer, piece) =>
            {
                changedLayer = layer;
                ((SGLayer)glass.SGList[0]).Piece = piece;
            };
            // A 50 ms timer answers the part picker while the part button's click is being
            // handled; ticks before the SGSelectPart form is open just return.
            Timer pick = new Timer { Interval = 50 };
            pick.Tick += delegate
            {
                SGSelectPart form = Application.OpenForms.OfType<SGSelectPart>().FirstOrDefault();
                if (form == null)
                    return;
                // Stopped first so later ticks do not answer again.
                pick.Stop();
                ListBox list = form.Controls.OfType<ListBox>().Single();
                // Index 1 is G-400 with grain 0, so the part and grain rows end up as G-400 and 0.
                list.SelectedIndex = 1;
                Invoke(form.Controls.OfType<Button>().Single(b => b.Text == "OK"), "OnClick", EventArgs.Empty);
            };
            pick.Start();
            Control partNumber = Editor(Category("Glass").AttributePropItems[1]);
            // The Part Number row's editor holds a single button, which opens the picker.
            Invoke(partNumber.Controls.OfType<Button>().Single(), "OnClick", EventArgs.Empty);

            Assert.Equal("Layer 1", changedLayer);
            Assert.Equal("G-400", Category("Glass").AttributePropItems[1].Attribute);
            Assert.Equal("0", Category("Glass").AttributePropItems[2].Attribute);
        }

        [Fact]
        public void SelectingALayersRowSelectsItInTheDrawing()
        {
            // Entering a layer's row selects that layer's image in the render control.
            Invoke(Editor(Row("Glass", "Layer 1")), "OnEnter", EventArgs.Empty);
            Assert.Equal(((SGLayer)glass.SGList[0]).ImageID, SGHelper.oRD.SelectedImageID);

            // Entering a row that is not a layer's leaves the selection where it was.
            Invoke(Editor(Row("Configuration", "Design Name")), "OnEnter", EventArgs.Empty);
            Assert.Equal(((SGLayer)glass.SGList[0]).ImageID, SGHelper.oRD.SelectedImageID);
        }
    }
}
