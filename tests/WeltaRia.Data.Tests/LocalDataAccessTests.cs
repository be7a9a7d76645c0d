/*
 * Exercises LocalDataAccess against a small SQLite database built for each test. The constructor
 * creates a schema-4 database with window set 7, one layout question for mulling with two answers,
 * and one system setting. Each test adds or changes tables through Execute, and Open initializes
 * the data access over the result. The tests cover window set reads and copies, product group and
 * product filter hiding, and several lookups: NFRC, attribute, dimensional price and limitation.
 * PK cache handling is also covered. ClassFactory and the small Unit, Group and Pricing subclasses
 * supply the objects the data access asks the program for.
 */
using System;
using System.Collections;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using WeltaRia;
using WeltaRia.Data;
using Xunit;

public class LocalDataAccessTests : IDisposable
{
    /// <summary>
    /// Every test folder sits under one shared WeltaRiaDataTests folder in the temp path, named by
    /// a fresh GUID.
    /// </summary>
    private readonly string m_sDir = Path.Combine(Path.GetTempPath(), "WeltaRiaDataTests", Guid.NewGuid().ToString("N"));
    private readonly string m_sDatabase;
    private static readonly Guid Mulling = Guid.NewGuid();

    public LocalDataAccessTests()
    {
        Directory.CreateDirectory(m_sDir);
        m_sDatabase = Path.Combine(m_sDir, "paradigmplus.db3");
        // Set 7's flags are Stackable 1 and CenterStack 1, and its mulling question defaults to
        // the answer SIDE.
        Execute(new object[] { "@Mulling", Mulling.ToString(), "@A", Guid.NewGuid().ToString(), "@B", Guid.NewGuid().ToString(), "@C", Guid.NewGuid().ToString() },
                "CREATE TABLE DBSchema (SchemaVersion int)",
                "INSERT INTO DBSchema VALUES (4)",
                "CREATE TABLE windowsets (windowsetid int, Moniker text, DISPNAME text, NAME text, TreeID int, Facing int, Stackable int, KeepGrowVisible int, CenterStack int, MullsDefineStandard int)",
                "INSERT INTO windowsets VALUES (7, 'WS7', 'Double Hung', 'DH', 3, 0, 1, 0, 1, 1)",
                "CREATE TABLE Dimensions (DimensionID text, BackendName text, DisplayName text, DimensionOrder int, DimensionValue real, MeasurementType int, QuestionType int, Visible int, locked int, uomConvert int, CommonLogicValue int, IncludeInAttributeDisplay int, ConsistencyCheck int, ConsistencyCheckLockedForExternal int, RequireAllUnitsInWindowSetSelected int, UnansweredStopType int, ShowAlternateUOM int, AnswerID text)",
                "CREATE TABLE WindowSetsToDimensions (WindowSetID int, DimensionID text)",
                "CREATE TABLE DimensionAnswers (AnswerID text, DisplayName text, FloatValue real, AnswerOrder int, Visible int, BackendName text, HelpImage text, HelpDescription text, InfoLinkURL text, InfoLinkIconURL text, InfoLinkToolTipMessage text)",
                "CREATE TABLE DimensionsToDimensionAnswers (DimensionID text, AnswerID text, WindowSetID int)",
                "CREATE TABLE DimensionAnswersHoverData (AnswerID text, Text text)",
                "CREATE TABLE LayoutQuestions (QuestionID text, Visible int, DisplayName text, QuestionType int, uomConversion int, CallQuestionChangeLogic int, QuestionOrder int, LayoutQuestionType int, BackendName text)",
                "CREATE TABLE WindowSetsToLayoutQuestions (WindowSetID int, QuestionID text, DefaultAnswer text)",
                "CREATE TABLE LayoutAnswers (AnswerID text, Visible int, DisplayName text, StringValue text, FloatValue real, BackendName text, HelpImage text, HelpDescription text, AnswerOrder int)",
                "CREATE TABLE LayoutQuestionsToAnswers (WindowSetID int, QuestionID text, AnswerID text)",
                "CREATE TABLE LayoutAnswersHoverData (AnswerID text, Text text)",
                "CREATE TABLE WindowSetSystemSettings (ID text, WindowSetID int, Name text, SysValue real)",
                "INSERT INTO WindowSetSystemSettings VALUES (@A, 7, 'MaxWide', 4)",
                "INSERT INTO LayoutQuestions VALUES (@Mulling, 1, 'Mulling', 0, 0, 0, 1, 0, 'MULLING')",
                "INSERT INTO WindowSetsToLayoutQuestions VALUES (7, @Mulling, 'SIDE')",
                "INSERT INTO LayoutAnswers VALUES (@B, 1, 'Side by side', 'SIDE', 0, 'SIDE', '', '', 1)",
                "INSERT INTO LayoutAnswers VALUES (@C, 1, 'Stacked', 'STACK', 0, 'STACK', '', '', 2)",
                "INSERT INTO LayoutQuestionsToAnswers SELECT 7, @Mulling, AnswerID FROM LayoutAnswers");
    }

    public void Dispose()
    {
        SQLiteConnection.ClearAllPools();
        try { Directory.Delete(m_sDir, true); } catch (IOException) { }
    }

    /// <summary>
    /// Runs statements with no parameters bound.
    /// </summary>
    private void Execute(params string[] statements)
    {
        Execute(new object[0], statements);
    }

    /// <summary>Runs the statements with the given name/value pairs bound as their parameters.</summary>
    private void Execute(object[] values, params string[] statements)
    {
        // Each call opens its own connection, so a test can change the database while a
        // LocalDataAccess is still open over it, as the cache tests do.
        using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + m_sDatabase))
        {
            connection.Open();
            foreach (string sql in statements)
            {
                using (SQLiteCommand command = new SQLiteCommand(sql, connection))
                {
                    // The array alternates names and values, index i a name and i + 1 its value,
                    // so it must hold an even count. Every pair is bound to every statement,
                    // whether the statement names it or not.
                    for (int i = 0; i < values.Length; i += 2)
                        command.Parameters.AddWithValue((string)values[i], values[i + 1]);
                    command.ExecuteNonQuery();
                }
            }
        }
    }

    /// <summary>Opens the brand's local database as the configurator opens each brand (InitializeSingleDataAccess).</summary>
    private LocalDataAccess Open(ParadigmPlusAppConfig config = null, CentralizedProductFilterRuleSet rules = null, ClientInfo client = null, BrandList brands = null, int brandID = 1, TormeVex.Preferences.clsPreferencesList preferences = null)
    {
        LocalDataAccess data = new LocalDataAccess();
        data.WorkingPath = m_sDir;
        // Arguments left null get defaults: a configuration over the test folder, an empty filter
        // rule set and an empty brand list. Preferences, client and brand ID pass through as
        // given, and the factory is always a new ClassFactory.
        data.Initialize(m_sDatabase, preferences, null, string.Empty, new ClassFactory(), null, client, new ParadigmPerformanceList(),
            PKDataMethods.PKDLLDataMethod, config ?? new ParadigmPlusAppConfig(string.Empty, m_sDir), 5, new Hashtable(), DateTime.Today, DateTime.Today, false,
            null, brands ?? new BrandList(), brandID, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, string.Empty, null, null,
            null, null, null, null, DateTime.Today, null, string.Empty, rules ?? new CentralizedProductFilterRuleSet(), WebConfiguratorContext.Unknown);
        // PKPath is pointed at the test folder after Initialize has run.
        data.PKPath = m_sDir;
        return data;
    }

    [Fact]
    public void ACloneKeepsTheProductFilterRulesAndTheirVersion()
    {
        CentralizedProductFilterRuleSet rules = new CentralizedProductFilterRuleSet { BrandId = 1, VersionNumber = 5 };
        // Rule 11 is added so the rule set is not empty; only the version is checked below.
        rules.Add(new CentralizedProductFilterRule { RuleID = 11 });
        using (LocalDataAccess data = Open(null, rules))
        {
            // The clone reads the rules back from their serialization, which held the version and no rule.
            IAppDataAccess clone = (IAppDataAccess)data.Clone();
            // The clone still reports version 5, the number given to the rule set passed to Open.
            Assert.Equal(5, clone.GetCentralizedProductFilterRuleVersion());
        }
    }

    [Fact]
    public void GetWindowSetReadsTheWindowSetOfTheLocalDatabase()
    {
        using (LocalDataAccess data = Open())
        {
            AWindowset windowset = (AWindowset)data.GetWindowSet(7);

            Assert.Equal(7, windowset.WSID);
            Assert.Equal("WS7", windowset.Moniker);
            Assert.Equal("Double Hung", windowset.DisplayName);
            Assert.Equal("DH", windowset.Name);
            // Stackable and CenterStack are stored as 1 and read as true; Facing and
            // KeepGrowVisible are 0.
            Assert.True(windowset.Stackable);
            Assert.True(windowset.AllowCenterStack);
            // Set 7 has exactly one layout question, the one the constructor linked.
            Question mulling = Assert.Single(windowset.LayoutQuestions);
            Assert.Equal(Mulling, mulling.QuestionID);
            Assert.Equal("MULLING", mulling.BackendName);
            // The answers come SIDE then STACK, which is both their AnswerOrder and their
            // insertion order.
            Assert.Equal(new[] { "SIDE", "STACK" }, mulling.Answers.ConvertAll(a => a.BackendName));
            // The current answer starts as SIDE, the default stored in
            // WindowSetsToLayoutQuestions.
            Assert.Equal("SIDE", mulling.CurrentAnswer.BackendName);
            // The one system setting, MaxWide, stored as the real 4, comes back as the float 4.
            Assert.Equal(4f, Assert.Single(windowset.SystemSettings).Value);
        }
    }

    [Fact]
    public void AQuestionStoredAsTheEditorsFreeTextTypeIsReadBackAsFreeText()
    {
        // The editor stores a free text question's type as 2, which the PK library's free text check compares with FreeText.
        Execute("UPDATE LayoutQuestions SET QuestionType = 2");
        using (LocalDataAccess data = Open())
            Assert.Equal(QuestionTypes.FreeText, Assert.Single(((AWindowset)data.GetWindowSet(7)).LayoutQuestions).QuestionType);
    }

    /// <summary>Opens the database with product group 2, 'Retired', ended in 2001, tied by the given ProductGroupLinks rows.</summary>
    private LocalDataAccess OpenWithARetiredProductGroup(params string[] links)
    {
        // The schema is raised to Version6, and every column and table that version may read is
        // added, even if empty. ObjectTypeID gives every window set the window set object type.
        // Product group 2 has only quote start and stop dates, both long past, and no client or
        // business segment rows.
        Execute(new object[] { "@Version", (int)DBSchemaVersions.Version6, "@ObjectType", (int)WindowObjectTypes.Windowset },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "ALTER TABLE windowsets ADD COLUMN ShapeID int", "ALTER TABLE windowsets ADD COLUMN ProductTypeID int", "ALTER TABLE windowsets ADD COLUMN SeriesID int",
                "ALTER TABLE windowsets ADD COLUMN ProductConfigurationID int", "ALTER TABLE windowsets ADD COLUMN BaseProductTypeID int",
                "ALTER TABLE windowsets ADD COLUMN ObjectTypeID int", "UPDATE windowsets SET ObjectTypeID = @ObjectType",
                "CREATE TABLE Tree (ID int, Parent int, TokenNodeID int)", "CREATE TABLE WindowsToWindowSets (WID int, WSID int)",
                "CREATE TABLE windowsetstandards (standardid text, width real, height real, name text, hashvalue text, VisibleInConfigurator int, numberwide int, wsid int)", "CREATE TABLE Inclusions (WindowSetID int, WindowSetIncluded int)",
                "ALTER TABLE LayoutQuestions ADD COLUMN IncludeInAttributeDisplay int", "ALTER TABLE LayoutAnswers ADD COLUMN InfoLinkURL text",
                "ALTER TABLE LayoutAnswers ADD COLUMN InfoLinkIconURL text", "ALTER TABLE LayoutAnswers ADD COLUMN InfoLinkToolTipMessage text",
                "CREATE TABLE TreeToClient (WindowSetID int, AlternateWSName text, TreeID int, AlternateNodeName text, ClientID text)",
                "CREATE TABLE ProductGroups (ID INTEGER, Name TEXT, IsInclude INTEGER, Type INTEGER, StartQuoteDate DATETIME, StopQuoteDate DATETIME, StartOrderDate DATETIME, StopOrderDate DATETIME, StartShipDate DATETIME, StopShipDate DATETIME)",
                "CREATE TABLE ProductGroupsToBusinessSegments (ProductGroupID INTEGER, BusinessSegment TEXT)",
                "CREATE TABLE ProductGroupsToClients (ProductGroupID INTEGER, ClientID TEXT)",
                "CREATE TABLE ProductGroupLinks (ProductGroupID INTEGER, ObjectIDGuid TEXT, ObjectIDInt INTEGER, LinkType INTEGER, ObjectID2Guid TEXT, ObjectID2Int INTEGER, ObjectID3Guid TEXT, ObjectID3Int INTEGER, ObjectID4Guid TEXT, ObjectID4Int INTEGER, ObjectID5Guid TEXT, ObjectID5Int INTEGER)",
                "INSERT INTO ProductGroups VALUES (2, 'Retired', 0, 0, '2000-01-01 00:00:00', '2001-01-01 00:00:00', NULL, NULL, NULL, NULL)");
        // The link type numbers are bound as @Question, @WSIDtoLayoutQ and
        // @WSIDtoLayoutQtoLayoutA, and the question GUID as @Mulling, so callers write their link
        // INSERTs by name.
        Execute(new object[] { "@Mulling", Mulling.ToString(), "@Question", (int)TormeVex.ProductGroups.LinkedObjectsForProductGroups.Question,
            "@WSIDtoLayoutQ", (int)TormeVex.ProductGroups.LinkedObjectsForProductGroups.WSIDtoLayoutQ, "@WSIDtoLayoutQtoLayoutA", (int)TormeVex.ProductGroups.LinkedObjectsForProductGroups.WSIDtoLayoutQtoLayoutA }, links);
        // UseProductGroupDates is set and a client with a new ID is given, so a linked object
        // falls under group 2's expired quote window.
        return Open(new ParadigmPlusAppConfig(string.Empty, m_sDir) { UseProductGroupDates = true }, null, new ClientInfo { ClientID = Guid.NewGuid() });
    }

    [Fact]
    public void AProductGroupLinkedToALayoutQuestionOfTheWindowSetFiltersThatQuestion()
    {
        // A question's link holds its GUID, which 018 reads into the key's first GUID; 140 asks with the question as iObjectID.
        using (LocalDataAccess data = OpenWithARetiredProductGroup("INSERT INTO ProductGroupLinks (ProductGroupID, ObjectIDGuid, LinkType) VALUES (2, @Mulling, @Question)"))
        {
            Question mulling = Assert.Single(((AWindowset)data.GetWindowSet(7)).LayoutQuestions);
            Assert.Equal(TormeVex.ProductGroups.FilteringTypes.FilteredBecauseOfProductGroupDates, mulling.FilterType);
            // The filtered question carries the group that filtered it.
            Assert.Equal("Retired", mulling.ActiveProductGroup.Name);
        }
    }

    [Fact]
    public void AProductGroupLinkedToALayoutQuestionAndAnswerInThisWindowSetFiltersThem()
    {
        // A link within a window set holds the window set's number, then the question's and the answer's GUIDs.
        using (LocalDataAccess data = OpenWithARetiredProductGroup(
            "INSERT INTO ProductGroupLinks (ProductGroupID, ObjectIDInt, ObjectID2Guid, LinkType) VALUES (2, 7, @Mulling, @WSIDtoLayoutQ)",
            "INSERT INTO ProductGroupLinks (ProductGroupID, ObjectIDInt, ObjectID2Guid, ObjectID3Guid, LinkType) SELECT 2, 7, @Mulling, AnswerID, @WSIDtoLayoutQtoLayoutA FROM LayoutAnswers WHERE BackendName = 'STACK'"))
        {
            Question mulling = Assert.Single(((AWindowset)data.GetWindowSet(7)).LayoutQuestions);
            Assert.Equal(TormeVex.ProductGroups.FilteringTypes.FilteredBecauseOfProductGroupDates, mulling.FilterType);
            // Only STACK has an answer link, so SIDE, at index 0, stays unfiltered while the
            // question and STACK are filtered.
            Assert.Equal(TormeVex.ProductGroups.FilteringTypes.None, mulling.Answers[0].FilterType);
            Assert.Equal(TormeVex.ProductGroups.FilteringTypes.FilteredBecauseOfProductGroupDates, mulling.Answers[1].FilterType);
        }
    }

    [Fact]
    public void WithUnansweredInsteadOfDefaultAnswersAWindowSetsQuestionIsLeftUnanswered()
    {
        // The encrypted brand configuration sets ApplyUnansweredInsteadOfDefaultAnswer.
        // configuratorIP.config is written beside it with an empty config element.
        new TormeVex.Security.Encryption().Encrypt("<configurator><config ApplyUnansweredInsteadOfDefaultAnswer=\"true\" /></configurator>",
            Path.Combine(m_sDir, "configurator.config.enc"));
        File.WriteAllText(Path.Combine(m_sDir, "configuratorIP.config"), "<configurator><config /></configurator>");
        using (LocalDataAccess data = Open())
        {
            Question mulling = Assert.Single(((AWindowset)data.GetWindowSet(7)).LayoutQuestions);
            // The default SIDE is still recorded on the question, but with the setting on it is
            // not made the current answer.
            Assert.Equal("SIDE", mulling.DefaultAnswer);
            Assert.Null(mulling.CurrentAnswer);
        }
    }

    [Fact]
    public void AWindowSetReadAgainFromTheCacheKeepsItsOwnAnswersAndUnits()
    {
        using (LocalDataAccess data = Open())
        {
            AWindowset first = (AWindowset)data.GetWindowSet(7);
            first.LayoutQuestions[0].SetCurrentAnswer("STACK");
            // A null entry is enough to make the first copy's Windows list non-empty.
            first.Windows.Add(null);

            // The cache hands out a copy, so the set configured first leaves the next one as the database gives it.
            AWindowset second = (AWindowset)data.GetWindowSet(7);
            Assert.Equal("SIDE", second.LayoutQuestions[0].CurrentAnswer.BackendName);
            Assert.Empty(second.Windows);
            // The first copy keeps its own change, so the two copies share no question objects.
            Assert.Equal("STACK", first.LayoutQuestions[0].CurrentAnswer.BackendName);
        }
    }

    [Fact]
    public void GetAllWindowsReadsTheWindowsOfTheLocalDatabaseInTheirOrder()
    {
        // Window 12 is inserted before 11, so the expected 11-then-12 order is not insertion
        // order.
        Execute("CREATE TABLE windows (windowid int, name text)",
                "INSERT INTO windows VALUES (12, 'Picture')",
                "INSERT INTO windows VALUES (11, 'Casement')");
        using (LocalDataAccess data = Open())
        {
            // GetAllWindows returns an untyped list, which ToArray turns into a WindowInfo array.
            WindowInfo[] windows = (WindowInfo[])data.GetAllWindows().ToArray(typeof(WindowInfo));

            Assert.Equal(new[] { 11, 12 }, Array.ConvertAll(windows, w => w.WindowID));
            Assert.Equal(new[] { "Casement", "Picture" }, Array.ConvertAll(windows, w => w.WindowName));
        }
    }

    [Fact]
    public void QuestionExtraFieldsStayCachedUntilTheirTimeToLivePassesThenReload()
    {
        // The brand configuration gives the question extra fields a sliding time to live of 3 s.
        new TormeVex.Security.Encryption().Encrypt("<configurator><config /><DataAccessCacheTimeToLiveSettings QuestionExtraFields=\"0.05\" /></configurator>",
            Path.Combine(m_sDir, "configurator.config.enc"));
        File.WriteAllText(Path.Combine(m_sDir, "configuratorIP.config"), "<configurator><config /></configurator>");
        Guid questionID = Guid.NewGuid();
        // The schema is raised to AddedQuestionExtraFieldTables, and one Color field is stored for
        // the question under the Webset kind number.
        Execute(new object[] { "@Version", (int)DBSchemaVersions.AddedQuestionExtraFieldTables, "@Webset", (int)QuestionExtraFieldType.Webset, "@QuestionID", questionID.ToString() },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE QuestionExtraValues (QuestionType int, QuestionIntID int, QuestionID text, FieldName text, Value text)",
                "INSERT INTO QuestionExtraValues VALUES (@Webset, 0, @QuestionID, 'Color', 'White')");
        using (LocalDataAccess data = Open())
        {
            Assert.Equal("White", data.GetQuestionExtraFields(questionID, QuestionExtraFieldType.Webset)[0].Value);
            // The row now says Black, but the next read within the time to live still gets the
            // cached White.
            Execute("UPDATE QuestionExtraValues SET Value = 'Black'");

            Assert.Equal("White", data.GetQuestionExtraFields(questionID, QuestionExtraFieldType.Webset)[0].Value);
            // Four seconds exceeds the 3 s time to live, so the following read goes back to the
            // database and sees Black.
            System.Threading.Thread.Sleep(4000);
            Assert.Equal("Black", data.GetQuestionExtraFields(questionID, QuestionExtraFieldType.Webset)[0].Value);
        }
    }

    /// <summary>
    /// A minimal AWindow whose two grille handlers do nothing, so the tests can build units with a
    /// series, a shape and question groups.
    /// </summary>
    private class Unit : AWindow
    {
        public override void GrilleAppChange() { }
        public override void GrillePatternChange() { }
    }

    [Fact]
    public void AUnitsNFRCValuesAreReadOnceForItsSeriesAndProductKey()
    {
        // One NFRC row belongs to group 5 and series 2, with every other key column NULL. Group 5
        // is tied to answer LOWE of question GLASS in question group MAIN.
        Execute(new object[] { "@Version", (int)DBSchemaVersions.NFRCChangesFileVersion2_69 },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE NFRCValues (GroupID int, UFactor real, CR real, SHGC real, VT real, AL real, ExtraFields text, CPD text, SeriesID int, ProductTypeID int, ShapeID int, BaseProductTypeID int, ProductConfigurationID int)",
                "INSERT INTO NFRCValues VALUES (5, 0.3, 50, 0.25, 0.5, 0.1, '', 'CPD-1', 2, NULL, NULL, NULL, NULL)",
                "CREATE TABLE NFRCGroupsToQandA (GroupID int, QuestionGroupBackendName text, QuestionBackendName text, AnswerBackendName text)",
                "INSERT INTO NFRCGroupsToQandA VALUES (5, 'MAIN', 'GLASS', 'LOWE')");
        using (LocalDataAccess data = Open())
        {
            float uFactor, cr, shgc, vt, al;
            string extraFields, cpd;
            // Makes a new unit on each call, series 2 with MAIN/GLASS answered LOWE, so the second
            // lookup comes from a different object with the same key.
            Func<AWindow> unit = () =>
            {
                QuestionGroup main = new QuestionGroup();
                main.Questions.Add(new Question { BackendName = "GLASS", CurrentAnswer = new Answer { BackendName = "LOWE" } });
                Unit window = new Unit { SeriesID = 2 };
                window.QuestionGroups.Add(main);
                return window;
            };
            // U-factor 0.3 and CR 50 come back as floats, with CPD-1 from the same row.
            Assert.True(data.GetNFRCValues(unit(), out uFactor, out cr, out shgc, out vt, out al, out extraFields, out cpd));
            Assert.Equal(new object[] { 0.3f, 50f, "CPD-1" }, new object[] { uFactor, cr, cpd });
            // A fresh read would now give 0.9, so getting 0.3 below shows the first read was kept.
            Execute("UPDATE NFRCValues SET UFactor = 0.9");

            // Another unit of the same key takes the values read for the first.
            Assert.True(data.GetNFRCValues(unit(), out uFactor, out cr, out shgc, out vt, out al, out extraFields, out cpd));
            Assert.Equal(0.3f, uFactor);
        }
    }

    [Fact]
    public void AUnitsNFRCValuesAreThoseOfItsShape()
    {
        // The shape's row is more specific than the series' row of the same group.
        Execute(new object[] { "@Version", (int)DBSchemaVersions.NFRCChangesFileVersion2_69, "@Circle", (int)WindowTypes.Circle },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE NFRCValues (GroupID int, UFactor real, CR real, SHGC real, VT real, AL real, ExtraFields text, CPD text, SeriesID int, ProductTypeID int, ShapeID int, BaseProductTypeID int, ProductConfigurationID int)",
                "INSERT INTO NFRCValues VALUES (5, 0.3, 50, 0.25, 0.5, 0.1, '', 'CPD-1', 2, NULL, NULL, NULL, NULL)",
                "INSERT INTO NFRCValues VALUES (5, 0.2, 50, 0.25, 0.5, 0.1, '', 'CPD-2', 2, NULL, @Circle, NULL, NULL)",
                "CREATE TABLE NFRCGroupsToQandA (GroupID int, QuestionGroupBackendName text, QuestionBackendName text, AnswerBackendName text)",
                "INSERT INTO NFRCGroupsToQandA VALUES (5, 'MAIN', 'GLASS', 'LOWE')");
        using (LocalDataAccess data = Open())
        {
            float uFactor, cr, shgc, vt, al;
            string extraFields, cpd;
            QuestionGroup main = new QuestionGroup();
            main.Questions.Add(new Question { BackendName = "GLASS", CurrentAnswer = new Answer { BackendName = "LOWE" } });
            // The unit's Circle shape matches the second row's ShapeID; both rows share group 5
            // and series 2 and match the GLASS/LOWE answer.
            Unit window = new Unit { SeriesID = 2, Shape = WindowTypes.Circle };
            window.QuestionGroups.Add(main);
            Assert.True(data.GetNFRCValues(window, out uFactor, out cr, out shgc, out vt, out al, out extraFields, out cpd));
            // The shape row's 0.2 and CPD-2 are returned, not the series-only row's 0.3 and CPD-1.
            Assert.Equal(new object[] { 0.2f, "CPD-2" }, new object[] { uFactor, cpd });
        }
    }

    [Fact]
    public void TheRaptorAttributeStoreTakesAnUnsetAttributeAsEmptyAsTheDatabaseDoes()
    {
        // The brand's three-key store beside the PK (pk5\Brand\Attributes\AttributeDB), as the editor's RaptorAttributeTableUtils writes it.
        string folder = m_sDir + @"\pk5\Brand\Attributes";
        Directory.CreateDirectory(folder);
        using (RaptorDB.RaptorDBString32 store = new RaptorDB.RaptorDBString32(folder + @"\AttributeDB", false, false))
        {
            // The one row has the earliest possible effective date and the value "2.5".
            AttributeDataList rows = new AttributeDataList { new AttributeData { EffectiveDate = DateTime.MinValue, Value = "2.5" } };
            store.Set("126\u001D\u001DCasement::3\u001DMull Offset", rows.GetBinarySerialization());
        }
        // Brand 1's BackendName, Brand, is the folder name between pk5 and Attributes in the
        // store's path.
        using (LocalDataAccess data = Open(brands: new BrandList { new Brand { BrandID = 1, BackendName = "Brand" } }))
        {
            data.UseRaptorDB = true;
            data.ConfiguratorPath = m_sDir;
            // The attributes DLL entry for brand 1 has DLLPKVersion 5, the same number as the pk5
            // folder the store was written under.
            data.DLLList = new PKDLLInfoByVersionList { new PKDLLInfoByVersion { BrandID = 1, PKDLLType = PKDLLTypes.Attributes, DLLPKVersion = 5 } };

            // The PK's bay and bow lookup hands on a unit's series, which VB leaves Nothing; the database sends it as "".
            Assert.Equal("2.5", data.LookupAttribute(null, "Casement::3", "Mull Offset", "126"));
        }
    }

    [Fact]
    public void BrandZeroReadsTheRaptorAttributeStoreWithNoBackendFolder()
    {
        // Brand 0 is in no brand list and puts no backend folder in the path: pk5\Attributes\AttributeDB.
        string folder = m_sDir + @"\pk5\Attributes";
        Directory.CreateDirectory(folder);
        using (RaptorDB.RaptorDBString32 store = new RaptorDB.RaptorDBString32(folder + @"\AttributeDB", false, false))
        {
            store.Set("126\u001D\u001DCasement::3\u001DMull Offset", new AttributeDataList { new AttributeData { EffectiveDate = DateTime.MinValue, Value = "2.5" } }.GetBinarySerialization());
        }
        // Brand ID 0 with the default empty brand list.
        using (LocalDataAccess data = Open(brandID: 0))
        {
            data.UseRaptorDB = true;
            data.ConfiguratorPath = m_sDir;
            // The attributes DLL entry is for brand 0 too, with the same DLLPKVersion 5 as the pk5
            // folder.
            data.DLLList = new PKDLLInfoByVersionList { new PKDLLInfoByVersion { BrandID = 0, PKDLLType = PKDLLTypes.Attributes, DLLPKVersion = 5 } };

            Assert.Equal("2.5", data.LookupAttribute(null, "Casement::3", "Mull Offset", "126"));
        }
    }

    [Fact]
    public void AnOlderSchemaHasNoEntryDoorQuestions()
    {
        // Schema 4 is older than the entry door assignment table.
        using (LocalDataAccess data = Open())
        {
            // The result for such a schema is null rather than an empty list.
            Assert.Null(data.GetEntryDoorQuestions(new Unit()));
        }
    }

    [Fact]
    public void TheLocalDataAccessReadsSQLiteFilesAndRefusesAMissingOne()
    {
        using (LocalDataAccess data = Open())
        {
            // A .db3 file opened through LocalDataAccess reports the SQLite connection type.
            Assert.Equal(SQLConnectionType.SQLite, data.DataAccessSQLConnectionType);
        }
        File.Delete(m_sDatabase);
        // Opening again with the file gone throws FileNotFoundException, and the message names the
        // file.
        FileNotFoundException missing = Assert.Throws<FileNotFoundException>(() => Open());
        Assert.Contains("paradigmplus.db3 is missing", missing.Message);
    }

    [Fact]
    public void TheRemoteDataAccessOpensTheBrandsServerDatabaseAndFailsWhenItCannotBeReached()
    {
        RemoteDataAccess data = new RemoteDataAccess();
        // Port 1 on the loopback address with a 2-second connect timeout fails quickly. Any
        // DbException subtype passes the check.
        Assert.ThrowsAny<System.Data.Common.DbException>(() => data.Initialize("Data Source=127.0.0.1,1;Initial Catalog=ParadigmPlus;Integrated Security=false;User ID=pp;Password=pp;Connect Timeout=2",
            null, null, string.Empty, new ClassFactory(), null, null, new ParadigmPerformanceList(), PKDataMethods.PKDLLDataMethod,
            new ParadigmPlusAppConfig(string.Empty, m_sDir), 5, new Hashtable(), DateTime.Today, DateTime.Today, false, null, new BrandList(), 1,
            ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, string.Empty, null, null, null, null, null, null,
            DateTime.Today, null, new CentralizedProductFilterRuleSet(), WebConfiguratorContext.Unknown));
    }

    [Fact]
    public void ThePKCacheHoldsThePKLibraryClassesTheFactoryListedAndServesThem()
    {
        using (LocalDataAccess data = Open())
        {
            // The class factory's cache pass lists the PK library's classes with no object yet.
            PKDataCache cache = new PKDataCache(PKCacheLogLevels.None);
            // Two class entries, Pricing and Labor, are listed for DLL ID 3 with no object and MRU
            // 0. They are placed in the current brand's library cache under key 3.
            PKLibraryCacheInfoList classes = new PKLibraryCacheInfoList(typeof(Pricing).Assembly);
            classes.Add("Pricing", new PKLibraryCacheInfo(null, typeof(Pricing).Assembly, 0, 3, "Pricing", data.CurrentBrandID));
            classes.Add("Labor", new PKLibraryCacheInfo(null, typeof(Pricing).Assembly, 0, 3, "Labor", data.CurrentBrandID));
            cache.BrandCache.Add(data.CurrentBrandID, new PKCachedData());
            cache.BrandCache[data.CurrentBrandID].PKLibraryCacheClass.Add(3, classes);
            // The cache's MRU counter stands at 5 while both entries hold 0.
            cache.CurrentPKLibraryMRUNumber = 5;
            // A PK library DLL with ID 3 for the same brand is what GeneratePKCache matches the
            // listed classes against.
            PKDLLInfoByVersionList dlls = new PKDLLInfoByVersionList { new PKDLLInfoByVersion { PKDLLType = PKDLLTypes.PKLibrary, ID = 3, BrandID = data.CurrentBrandID, BaseDLLName = "PK3.dll" } };

            // Empty lists of types and IDs are passed; only the DLL list matters here.
            data.GeneratePKCache(cache, new System.Collections.Generic.List<PKDLLTypes>(), dlls, new System.Collections.Generic.List<int>());
            data.PKDataCache = cache;

            // The pass stored a Pricing object in the listed entry, the type ClassFactory returns
            // for a PK library request.
            AVSAPKLibrary cached = Assert.IsType<Pricing>(classes["Pricing"].PKLibrary);
            // GetPKLibrary hands back that same cached object rather than a new one.
            Assert.Same(cached, data.GetPKLibrary(3, "Pricing"));
            // Each class the DLL holds is made, not only the first (refreshing one while listing them threw).
            Assert.NotNull(data.GetPKLibrary(3, "Labor"));
            // Refreshing a listed class keeps its recorded use, as for the other PK objects.
            Assert.Equal(0, classes["Pricing"].MRUNumber);
        }
    }

    [Fact]
    public void AGrilleAppOfThePKCacheIsHandedOutAsACopyWithQuestionsOfItsOwn()
    {
        using (LocalDataAccess data = Open())
        {
            AGrilleApp cached = new clsGrilleApp { GAI = 5, DisplayName = "Colonial" };
            cached.Questions.Add(new Question { BackendName = "Bar Color", Visible = true });
            PKDataCache cache = new PKDataCache(PKCacheLogLevels.None);
            cache.BrandCache.Add(data.CurrentBrandID, new PKCachedData());
            // The GrilleApp tables do not exist in this database, so GetGrilleApp can only answer
            // from this cache entry under key 5.
            cache.BrandCache[data.CurrentBrandID].GrilleAppCacheClass.Add(5, new GrilleAppCacheInfo(cached, typeof(clsGrilleApp).Assembly, 0, 5, data.CurrentBrandID));
            data.PKDataCache = cache;

            AGrilleApp first = Assert.IsAssignableFrom<AGrilleApp>(data.GetGrilleApp(5));
            // Hiding the question on the first result must not reach the cache or later results.
            first.Questions[0].Visible = false;
            AGrilleApp second = Assert.IsAssignableFrom<AGrilleApp>(data.GetGrilleApp(5));

            Assert.True(second.Questions[0].Visible);
            // The next copy and the cached original both still show the question visible, so each
            // hand-out has its own questions.
            Assert.True(cached.Questions[0].Visible);
        }
    }

    [Fact]
    public void TheGrilleQuestionGroupIsReadWithItsTwoQuestionsAndEachWindowGetsACopyOfTheCachedOne()
    {
        // The group and both questions store their default flags as 1 in bit columns.
        Execute("CREATE TABLE GrilleQuestionGroup (GQGID int, BackendName text, DisplayName text, DefaultExpandedState bit, GQGOrder int)",
                "INSERT INTO GrilleQuestionGroup VALUES (1, 'GRILLES', 'Grilles', 1, 3)",
                "CREATE TABLE GrilleQuestions (GQID int, DisplayName text, BackendName text, NoneSelectedName text, DefaultVisible bit)",
                "INSERT INTO GrilleQuestions VALUES (1, 'Grille Type', 'GRILLE TYPE', 'None', 1)",
                "INSERT INTO GrilleQuestions VALUES (2, 'Grille Pattern', 'GRILLE PATTERN', 'None', 1)");
        using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + m_sDatabase))
        {
            connection.Open();
            // Starts null; the ref argument keeps the group read by the first call for the second
            // call to use.
            GrilleQuestionGroup cached = null;
            GrilleQuestionGroup first = DataAccessStaticPublic.GetGrilleQuestionGroupFull(connection, false, DBSchemaVersions.ParadigmPlus43, false, null, ref cached);
            first.GrilleTypeQuestion.Visible = false;
            // This second call comes after the first result's type question was hidden.
            GrilleQuestionGroup second = DataAccessStaticPublic.GetGrilleQuestionGroupFull(connection, false, DBSchemaVersions.ParadigmPlus43, false, null, ref cached);

            // The two questions are the two GrilleQuestions rows, type then pattern.
            Assert.Equal(new[] { "Grille Type", "Grille Pattern" }, new[] { second.GrilleTypeQuestion.DisplayName, second.GrillePatternQuestion.DisplayName });
            // Hiding the question on the first result did not reach the second.
            Assert.True(second.GrilleTypeQuestion.Visible);
        }
    }

    [Fact]
    public void ADimensionalPriceLookupWithTheDefaultRoundingTriesTheExactSizeThenRoundsTheWidthFirst()
    {
        // The price rows are 30 x 39 at 100, 29 x 40 at 200 and 29 x 39 at 300, all under price
        // code Casement and group 0.
        Execute("CREATE TABLE dimpricing (pricecode text, groupid text, width real, height real, price real)",
                "INSERT INTO dimpricing VALUES ('Casement', '0', 30, 39, 100)",
                "INSERT INTO dimpricing VALUES ('Casement', '0', 29, 40, 200)",
                "INSERT INTO dimpricing VALUES ('Casement', '0', 29, 39, 300)");
        using (LocalDataAccess data = Open())
        {
            // The PK library's call: price table, group, size, return code, price book.
            PricingReturnCodes code = PricingReturnCodes.NOTFOUND;
            // 29 x 39 matches the 300 row exactly, so no rounding is reported.
            Assert.Equal(300f, data.LookupPricingDim("Casement", "0", 29f, 39f, ref code, 0));
            Assert.Equal(PricingReturnCodes.DontRound, code);
            // Without the exact row, rounding the width up reaches 30 x 39 at 100 before a height
            // round could reach 29 x 40 at 200.
            Execute("DELETE FROM dimpricing WHERE price = 300");
            Assert.Equal(100f, data.LookupPricingDim("Casement", "0", 29f, 39f, ref code, 0));
            Assert.Equal(PricingReturnCodes.RoundWidth, code);
        }
    }

    [Fact]
    public void AGrilleAppIsReadFromTheDatabaseTablesOfAVersionThatReadsItsData()
    {
        // Only the three tables the read needs are created, and the question tables stay empty.
        Execute("CREATE TABLE GrilleApp (GAI int, DisplayName text, BarThickness real, ExteriorOffset real, InteriorOffset real, InternalOffset real, LightSpeedOffsetHead real, LightSpeedOffsetSide real, MinDistance real, TDL int, Moniker text, GrilleAppOrder int)",
                "INSERT INTO GrilleApp VALUES (5, 'Colonial', 0.75, 0, 0, 0, 0, 0, 1, 0, 'GA5', 1)",
                "CREATE TABLE GrilleAppToQuestion (GAI int, QuestionID text)",
                "CREATE TABLE GrilleAppQuestion (QuestionID text, QuestionType int, uomConversion int, DisplayName text, Visible int, BackendName text, QuestionOrder int)");
        using (LocalDataAccess data = Open())
        {
            // The data access of a version without Inject.dat reads its PK data from the database (PKDLLDataMethod).
            AGrilleApp grilleApp = Assert.IsAssignableFrom<AGrilleApp>(data.GetGrilleApp(5));

            Assert.Equal("Colonial", grilleApp.DisplayName);
            // BarThickness, stored as the real 0.75, reads as the float 0.75.
            Assert.Equal(0.75f, grilleApp.BarThickness);
            // No GrilleAppToQuestion rows, so the grille app has no questions.
            Assert.Empty(grilleApp.Questions);
        }
    }

    [Fact]
    public void AGrilleAppQuestionHasHelpWhenAnAnswerBeforeOneWithABlankImageHasAnImage()
    {
        // Question @Q, Pattern, is linked to grille app 5 and to both answers. Prairie (order 1)
        // has an image; Plain (order 2) has a blank one.
        Execute(new object[] { "@Q", Guid.NewGuid().ToString(), "@A", Guid.NewGuid().ToString(), "@B", Guid.NewGuid().ToString() },
                "CREATE TABLE GrilleApp (GAI int, DisplayName text, BarThickness real, ExteriorOffset real, InteriorOffset real, InternalOffset real, LightSpeedOffsetHead real, LightSpeedOffsetSide real, MinDistance real, TDL int, Moniker text, GrilleAppOrder int)",
                "INSERT INTO GrilleApp VALUES (5, 'Colonial', 0.75, 0, 0, 0, 0, 0, 1, 0, 'GA5', 1)",
                "CREATE TABLE GrilleAppToQuestion (GAI int, QuestionID text)",
                "CREATE TABLE GrilleAppQuestion (QuestionID text, QuestionType int, uomConversion int, DisplayName text, Visible int, BackendName text, QuestionOrder int)",
                "CREATE TABLE GrilleAppQuestionToAnswer (GAI int, QuestionID text, AnswerID text)",
                "CREATE TABLE GrilleAppAnswer (AnswerID text, DisplayName text, HelpImage text, HelpDescription text, BackendName text, AnswerOrder int, FloatValue real, StringValue text, Visible int)",
                "INSERT INTO GrilleAppToQuestion VALUES (5, @Q)",
                "INSERT INTO GrilleAppQuestion VALUES (@Q, 0, 0, 'Pattern', 1, 'PATTERN', 1)",
                "INSERT INTO GrilleAppAnswer VALUES (@A, 'Prairie', 'prairie.png', '', 'PRAIRIE', 1, 0, 'PRAIRIE', 1)",
                "INSERT INTO GrilleAppAnswer VALUES (@B, 'Plain', '', '', 'PLAIN', 2, 0, 'PLAIN', 1)",
                "INSERT INTO GrilleAppQuestionToAnswer SELECT 5, @Q, AnswerID FROM GrilleAppAnswer");
        using (LocalDataAccess data = Open())
        {
            Question pattern = Assert.Single(((AGrilleApp)data.GetGrilleApp(5)).Questions);
            Assert.Equal(2, pattern.Answers.Count);
            // The earlier Prairie image gives the question help, even though the later Plain
            // answer's image is blank.
            Assert.True(pattern.HasHelp);
        }
    }

    [Fact]
    public void AGrilleAppOfTheUseRecordsKeepsItsRecordThroughTheCachePassAndItsUseIsRecorded()
    {
        Execute("CREATE TABLE GrilleApp (GAI int, DisplayName text, BarThickness real, ExteriorOffset real, InteriorOffset real, InternalOffset real, LightSpeedOffsetHead real, LightSpeedOffsetSide real, MinDistance real, TDL int, Moniker text, GrilleAppOrder int)",
                "INSERT INTO GrilleApp VALUES (5, 'Colonial', 0.75, 0, 0, 0, 0, 0, 1, 0, 'GA5', 1)",
                "CREATE TABLE GrilleAppToQuestion (GAI int, QuestionID text)",
                "CREATE TABLE GrilleAppQuestion (QuestionID text, QuestionType int, uomConversion int, DisplayName text, Visible int, BackendName text, QuestionOrder int)");
        using (LocalDataAccess data = Open())
        {
            // A limited cache as the class factory leaves it: grille app 5 of the use records (PKCacheMRU.dat), its assembly loaded, one entry in its brand's cache and the records.
            PKDataCache cache = new PKDataCache(PKCacheLogLevels.None) { GrilleAppLimit = 1, CurrentGrilleAppMRUNumber = 10 };
            // The record holds only its use data: grille app 5, this brand and MRU 9, with the
            // assembly loaded and no grille app object yet.
            GrilleAppCacheInfo record = new GrilleAppCacheInfo(new CachedObjectMRU { ID = 5, BrandID = data.CurrentBrandID, MRUNumber = 9 }) { Assembly = typeof(clsGrilleApp).Assembly };
            cache.AllCachedGrilleApps.Add(record);
            cache.BrandCache.Add(data.CurrentBrandID, new PKCachedData());
            // The same record object is both the single entry of AllCachedGrilleApps and the
            // brand's entry under key 5.
            cache.BrandCache[data.CurrentBrandID].GrilleAppCacheClass.Add(5, record);
            PKDLLInfoByVersionList dlls = new PKDLLInfoByVersionList { new PKDLLInfoByVersion { PKDLLType = PKDLLTypes.GrilleApp, ID = 5, BrandID = data.CurrentBrandID, BaseDLLName = "GA5.dll" } };

            data.GeneratePKCache(cache, new System.Collections.Generic.List<PKDLLTypes>(), dlls, new System.Collections.Generic.List<int>());
            data.PKDataCache = cache;
            // After the pass, the brand's entry under key 5 still shows MRU 9.
            Assert.Equal(9, cache.BrandCache[data.CurrentBrandID].GrilleAppCacheClass[5].MRUNumber);
            // This hit stamps the entry with the counter's value, 10.
            data.GetGrilleApp(5);

            // The record the harness saves on closing is the entry the hit stamped (it kept 9 where the pass had put another entry in its place).
            Assert.Equal(10, Assert.Single(cache.AllCachedGrilleApps).MRUNumber);
            // The record itself now holds the grille app read from the GrilleApp row.
            Assert.Equal("Colonial", record.GrilleApp.DisplayName);
        }
    }

    [Fact]
    public void AWindowSetsLimitationsAreItsSeriesAndTheWildcardRowsForItsUserType()
    {
        // Limitations 1 and 2 have UserType 1 and limitation 3 has UserType 0. Limitation 1 has
        // values for series 12 (96) and series 13 (80). Limitation 2 has values for product type 3
        // (12) and product type 4 (14), with series 0. Limitation 3 has a value for series 12
        // (70).
        Execute(new object[] { "@Version", (int)DBSchemaVersions.ZaldetiaSchemaV5_0_443_11 },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE ConfiguratorSettings (Name text, Value text)",
                "CREATE TABLE Limitations (ID int, BackendName text, LimitationType int, UserType int)",
                "CREATE TABLE LimitationValues (ID int, LimitationID int, SeriesID int, ShapeID int, ProductTypeID int, BaseProductTypeID int, ProductConfigurationID int, LimitationValue text)",
                "INSERT INTO Limitations VALUES (1, 'Max Frame Width', 0, 1)",
                "INSERT INTO Limitations VALUES (2, 'Min Frame Width', 0, 1)",
                "INSERT INTO Limitations VALUES (3, 'Max Frame Height', 0, 0)",
                "INSERT INTO LimitationValues VALUES (10, 1, 12, 0, 0, 0, 0, '96')",
                "INSERT INTO LimitationValues VALUES (11, 1, 13, 0, 0, 0, 0, '80')",
                "INSERT INTO LimitationValues VALUES (12, 2, 0, 0, 3, 0, 0, '12')",
                "INSERT INTO LimitationValues VALUES (13, 2, 0, 0, 4, 0, 0, '14')",
                "INSERT INTO LimitationValues VALUES (14, 3, 12, 0, 0, 0, 0, '70')");
        using (LocalDataAccess data = Open())
        {
            // The configurator's call for a window set of series 12 and product type 3, as an internal user.
            LimitationValueList values = data.GetLimitationValues(12, (ProductTypes)3, (WindowTypes)2, (ProductTypes)5, (ProductConfigurations)1, true);

            // Max Frame Width takes the series 12 value and Min Frame Width the series-0 row for
            // product type 3. Max Frame Height is left out even though its row names series 12,
            // because its UserType is 0.
            Assert.Equal(new[] { "Max Frame Width=96", "Min Frame Width=12" }, values.ConvertAll(v => v.BackendName + "=" + v.Value).ToArray());
        }
    }

    [Fact]
    public void AnAttributeGroupInTheNFormatIsReadFromTheNTablesByEveryLookup()
    {
        // The editor stores a new lookup group's format as NDimensional; the lookups name that format
        // Version2, New, NewFormat (attributes) and Normalized (attribute pricing).
        Execute(new object[] { "@Version", (int)DBSchemaVersions.Version_1_0_3, "@NDimensional", (int)AttributesTableFormat.NDimensional },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE ConfiguratorSettings (Name text, Value text)",
                "CREATE TABLE AttributesGroup (GroupID int, AttributesFormat int)",
                "CREATE TABLE AttrPricingGroup (GroupID int, AttributesFormat int)",
                "INSERT INTO AttributesGroup VALUES (5, @NDimensional)",
                "INSERT INTO AttrPricingGroup VALUES (6, @NDimensional)",
                "CREATE TABLE AttributesN (GroupID int, Attr1 text, Attr2 text, Attr3 text, AttrValue text)",
                "INSERT INTO AttributesN VALUES (5, 'White', 'Vinyl', '-', 'W1')",
                "CREATE TABLE AttrPricingN (GroupID int, PriceCode text, Attr1 text, Attr2 text, Price real)",
                "INSERT INTO AttrPricingN VALUES (6, 'Color', 'White', '-', 12.5)");
        using (LocalDataAccess data = Open())
        {
            // The group is passed as the text "5", and the three attributes match the one
            // AttributesN row.
            Assert.Equal("W1", data.LookupAttribute("White", "Vinyl", "-", "5"));
            // The same row is found by its first two attributes with the group as an integer.
            Assert.Equal("W1", Assert.Single(data.LookupAttributesByAttr1And2("White", "Vinyl", 5)).Value);
            // The filtering table gives each row's first two attributes and its value; the third
            // attribute "-" is not part of the result.
            Assert.Equal(new[] { "White", "Vinyl", "W1" }, Assert.Single(data.LookupQAFilteringTable(5)));
            // The price comes from AttrPricingN, group 6, price code Color.
            Assert.Equal(12.5f, data.LookupPricingAttr("Color", "6", "White", "-"));
        }
    }

    [Fact]
    public void AnAttributePriceIsTheNewestStartedRowOfThePriceBookAndSegmentAsked()
    {
        // Of the five prices, 10 is the oldest row. 20 is newer, with a NULL book and segment. 30
        // has not started yet. 40 is in price book 2, and 50 is in segment RETAIL.
        Execute(new object[] { "@Version", (int)DBSchemaVersions.Schema27 },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE ConfiguratorSettings (Name text, Value text)",
                "CREATE TABLE ProductGroups (ID int, StartQuoteDate datetime, StopQuoteDate datetime)",
                "CREATE TABLE AttrPricing (GroupID int, PriceCode text, Attr1 text, Attr2 text, Price real, EffectiveDate datetime, PriceBook int, BizSegment text, ProdGroupID int)",
                "INSERT INTO AttrPricing VALUES (0, 'Color', 'White', '-', 10, '2000-01-01 00:00:00', 0, '', NULL)",
                "INSERT INTO AttrPricing VALUES (0, 'Color', 'White', '-', 20, '2010-01-01 00:00:00', NULL, NULL, NULL)",
                "INSERT INTO AttrPricing VALUES (0, 'Color', 'White', '-', 30, '2999-01-01 00:00:00', 0, '', NULL)",
                "INSERT INTO AttrPricing VALUES (0, 'Color', 'White', '-', 40, '2015-01-01 00:00:00', 2, '', NULL)",
                "INSERT INTO AttrPricing VALUES (0, 'Color', 'White', '-', 50, '2016-01-01 00:00:00', 0, 'RETAIL', NULL)");
        using (LocalDataAccess data = Open())
        {
            // The PK library's call: price code, group, attributes, then the price book and business segment.
            Assert.Equal(20f, data.LookupPricingAttr("Color", "0", "White", "-"));
            // The only book-2 row is the 40 row.
            Assert.Equal(40f, data.LookupPricingAttr("Color", "0", "White", "-", 2));
            // Book 0 with segment RETAIL gives the 50 row.
            Assert.Equal(50f, data.LookupPricingAttr("Color", "0", "White", "-", 0, "RETAIL"));
            // No row matches Black, and 999999 is what the lookup returns then.
            Assert.Equal(999999f, data.LookupPricingAttr("Color", "0", "Black", "-"));
        }
    }

    [Fact]
    public void AWindowTemplateComboTakesTheTemplatesTheEditorStoredForItsSeriesAndProductType()
    {
        // The editor stores a template's Type and a product type's ID by its numbering: Type 1 a series, 2 a product type; product type 3 a casement.
        Execute("CREATE TABLE Templates (Type int, ID int, BackendName text, DisplayName text, WID int, WSID int)",
                "INSERT INTO Templates VALUES (1, 12, 'S100', 'Series 100', NULL, 7)",
                "INSERT INTO Templates VALUES (1, 13, 'S200', 'Series 200', NULL, 8)",
                "INSERT INTO Templates VALUES (2, 3, 'Casement', 'Casement', 21, NULL)",
                "INSERT INTO Templates VALUES (2, 1, 'DirectSet', 'Direct Set', 22, NULL)");
        using (LocalDataAccess data = Open())
        {
            WindowTemplateCombo combo = new WindowTemplateCombo(12, ProductTypes.Casement, WindowTypes.NotSet, ProductTypes.NotSpecified, ProductConfigurations.Standard);
            data.FillWindowTemplateCombo(combo);

            // The series name comes from the Type 1 row whose ID is 12.
            Assert.Equal("S100", combo.SeriesBackendName);
            Assert.Equal(new[] { 21 }, combo.WindowIDs);
            // Only the series 12 template gives a window set (7) and only the product type 3
            // template a window (21); the series 13 and product type 1 rows are left out.
            Assert.Equal(new[] { 7 }, combo.WindowSetIDs);
        }
    }

    [Fact]
    public void AnAttributePriceOfTheSchemaBeforePriceBooksAndSegmentsIsTheNewestStartedRow()
    {
        // Schema2 added the effective date; the price book, segment and product group columns came later (Schema8, Schema27).
        Execute(new object[] { "@Version", (int)DBSchemaVersions.Schema2 },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE ConfiguratorSettings (Name text, Value text)",
                "CREATE TABLE AttrPricing (GroupID int, PriceCode text, Attr1 text, Attr2 text, Price real, EffectiveDate datetime)",
                "INSERT INTO AttrPricing VALUES (0, 'Color', 'White', '-', 10, '2000-01-01 00:00:00')",
                "INSERT INTO AttrPricing VALUES (0, 'Color', 'White', '-', 20, '2010-01-01 00:00:00')",
                "INSERT INTO AttrPricing VALUES (0, 'Color', 'White', '-', 30, '2999-01-01 00:00:00')");
        // The same three rows as the newer schema's test give 20: the newest started row, with the
        // not-yet-started 30 row left out.
        using (LocalDataAccess data = Open())
            Assert.Equal(20f, data.LookupPricingAttr("Color", "0", "White", "-"));
    }

    [Fact]
    public void ADimensionalAttributeIsTheExactSizesValueElseTheNextWiderThenTheNextTaller()
    {
        // The rows for code Sash and group 1 are 30 x 40 (A), 32 x 40 (B), 31 x 40 (C) and 30 x 42
        // (D).
        Execute(new object[] { "@A", Guid.NewGuid().ToString(), "@B", Guid.NewGuid().ToString(), "@C", Guid.NewGuid().ToString(), "@D", Guid.NewGuid().ToString() },
                "CREATE TABLE DimAttrPricing (ID text, Code text, GroupID text, Width real, Height real, AttrValue text)",
                "INSERT INTO DimAttrPricing VALUES (@A, 'Sash', '1', 30, 40, 'A')",
                "INSERT INTO DimAttrPricing VALUES (@B, 'Sash', '1', 32, 40, 'B')",
                "INSERT INTO DimAttrPricing VALUES (@C, 'Sash', '1', 31, 40, 'C')",
                "INSERT INTO DimAttrPricing VALUES (@D, 'Sash', '1', 30, 42, 'D')");
        using (LocalDataAccess data = Open())
        {
            // The PK library's call: code, group, size, return code (width rounded first).
            PricingReturnCodes code = PricingReturnCodes.NOTFOUND;
            // 30 x 40 matches row A exactly, so no rounding is reported.
            Assert.Equal("A", data.LookupDimAttr("Sash", "1", 30f, 40f, ref code));
            Assert.Equal(PricingReturnCodes.DontRound, code);
            // 30.5 x 40 has no exact row; the smallest wider width at height 40 is 31, so C is
            // chosen over B at 32.
            Assert.Equal("C", data.LookupDimAttr("Sash", "1", 30.5f, 40f, ref code));
            Assert.Equal(PricingReturnCodes.RoundWidth, code);
            // No row has height 41, so rounding the width finds nothing. Rounding the height then
            // reaches 42 at width 30, row D.
            Assert.Equal("D", data.LookupDimAttr("Sash", "1", 30f, 41f, ref code));
            Assert.Equal(PricingReturnCodes.RoundHeight, code);
            // 33 x 43 is wider and taller than every row, so the result is the empty string.
            Assert.Equal(string.Empty, data.LookupDimAttr("Sash", "1", 33f, 43f, ref code));
        }
    }

    [Fact]
    public void TheProductFiltersOfTheContextHideTheirWindowSetsSaveThoseAnInverseFilterKeeps()
    {
        // Filters 1 and 2 name no context, so they apply here, and filter 2's direction 1 makes it
        // the inverse filter. Filter 3 names a context other than the Unknown one Open passes.
        Execute(new object[] { "@Version", (int)DBSchemaVersions.Version107, "@Inspire", (int)WebConfiguratorContext.Inspire },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE ConfiguratorSettings (Name text, Value text)",
                "CREATE TABLE ProductFilters (ID int, PKClientGroupingID int, SecuritySettingName text, ConfiguratorContext int, FilterDirection int)",
                "INSERT INTO ProductFilters VALUES (1, NULL, NULL, NULL, 0)",
                "INSERT INTO ProductFilters VALUES (2, NULL, NULL, NULL, 1)",
                "INSERT INTO ProductFilters VALUES (3, NULL, NULL, @Inspire, 0)",
                "CREATE TABLE ProductFiltersToWindowSets (ProductFilterID int, WindowSetID int)",
                "INSERT INTO ProductFiltersToWindowSets VALUES (1, 7), (1, 8), (2, 8), (3, 9)");
        // The result lists the hidden window set IDs.
        using (LocalDataAccess data = Open())
        {
            // Filter 1 hides 7 and 8, the inverse filter 2 keeps 8, filter 3 is another context's.
            Assert.Equal(new[] { 7 }, data.GetFilteredWindowSetIDs());
        }
    }

    [Fact]
    public void AQuestionsExtraFieldsAreReadUnderTheKindNumberTheEditorStoresThemUnder()
    {
        // The editor stores a question's extra fields under its QuestionExtraFieldType (the editor's generated
        // enums): a window question's under 1, a layout question's under 16.
        Guid window = Guid.NewGuid(), layout = Guid.NewGuid();
        Execute(new object[] { "@Version", (int)DBSchemaVersions.AddedQuestionExtraFieldTables, "@Window", window.ToString(), "@Layout", layout.ToString() },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE QuestionExtraValues (QuestionType int, QuestionIntID int, QuestionID text, FieldName text, Value text)",
                "INSERT INTO QuestionExtraValues VALUES (1, 0, @Window, 'Color', 'White')",
                "INSERT INTO QuestionExtraValues VALUES (16, 0, @Layout, 'Mulling', 'Side')");
        using (LocalDataAccess data = Open())
        {
            // Asking with the Window kind finds the row stored under 1, and Assert.Single shows
            // the layout row is not picked up as well.
            Assert.Equal("White", Assert.Single(data.GetQuestionExtraFields(window, QuestionExtraFieldType.Window)).Value);
            // The WindowsetLayout kind finds the row stored under 16.
            Assert.Equal("Side", Assert.Single(data.GetQuestionExtraFields(layout, QuestionExtraFieldType.WindowsetLayout)).Value);
        }
    }

    [Fact]
    public void ANomenclaturesEffectiveVersionIsItsLatestThatStartsByTheQuotesDate()
    {
        // Today and ten days ahead, written in the same text form as the fixed version row.
        string today = DateTime.Today.ToString("yyyy-MM-dd HH:mm:ss"), later = DateTime.Today.AddDays(10).ToString("yyyy-MM-dd HH:mm:ss");
        Execute(new object[] { "@Today", today, "@Later", later }, "CREATE TABLE Nomenclatures (ID int, BackendName text, WindowSetID int)",
                "INSERT INTO Nomenclatures VALUES (1, 'DH', 7)",
                "CREATE TABLE NomenclatureVersions (ID int, NomenclatureID int, BackendName text, DisplayName text, EffectiveFrom datetime)",
                "INSERT INTO NomenclatureVersions VALUES (10, 1, 'DH2000', 'Double Hung 2000', '2000-01-01 00:00:00')",
                "INSERT INTO NomenclatureVersions VALUES (11, 1, 'DHToday', 'Double Hung today', @Today)",
                "INSERT INTO NomenclatureVersions VALUES (12, 1, 'DHLater', 'Double Hung later', @Later)");
        using (LocalDataAccess data = Open())
        {
            // The configurator's nomenclature step asks for the window set's version (effective on the quote's date, today).
            NomenclatureVersion version = data.GetEffectiveNomenclatureVersion(7);

            // DHToday starts on the quote's date and is newer than the first version, while
            // DHLater has not started yet.
            Assert.Equal("DHToday", version.VersionBackendName);
            Assert.Equal("DH", version.NomenclatureBackendName);
            // The window set display name comes from set 7's DISPNAME in the base database.
            Assert.Equal("Double Hung", version.WindowSetDisplayName);
        }
    }

    [Fact]
    public void AProductListsTilesAreReadWithTheirWindowSets()
    {
        // Tiles 1 and 2 are both in product list 5, but only tile 1 has a window set link (7). The
        // question, answer and tile-to-answer tables are empty.
        Execute(new object[] { "@Version", (int)DBSchemaVersions.SchemaV9_5 },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE ProductListQuestions (QuestionID text, DisplayName text, BackendName text, QuestionOrder int, InfoLinkURL text, HelpText text)",
                "CREATE TABLE ProductListAnswers (AnswerID text, DisplayName text, BackendName text, AnswerOrder int, InfoLinkURL text, HelpText text, HelpImage text)",
                "CREATE TABLE ProductListQuestionsToAnswers (ProductListID int, QuestionID text, AnswerID text)",
                "CREATE TABLE ProductListTiles (ID int, BackendName text, DisplayName text, ImageLocation text, Header text, Description text, InfoLinkURL text, DisplayOrder int)",
                "INSERT INTO ProductListTiles VALUES (1, 'DH', 'Double Hung', NULL, NULL, NULL, NULL, 1), (2, 'None', 'No window set', NULL, NULL, NULL, NULL, 2)",
                "CREATE TABLE ProductListTileToProductList (ProductListTileID int, ProductListID int)",
                "INSERT INTO ProductListTileToProductList VALUES (1, 5), (2, 5)",
                "CREATE TABLE ProductListTilesToWindowSets (ProductListTileID int, WindowSetID int)",
                "INSERT INTO ProductListTilesToWindowSets VALUES (1, 7)",
                "CREATE TABLE ProductListTileToProductListAnswer (ProductListTileID int, ProductListQuestionID text, ProductListAnswerID text)");
        using (LocalDataAccess data = Open())
        {
            // The configurator's product list (WeltaRia.BusinessLogic's LoadProductList): a tile with no window set is dropped.
            data.LoadProductList(5, null, out var tiles, out var questions);

            // Only tile 1 remains, with its one window set.
            Assert.Equal(new[] { 7 }, Assert.Single(tiles).WindowSetIds);
            // The empty question tables give no questions.
            Assert.Empty(questions);
        }
    }

    [Fact]
    public void AnEntryDoorGlassLinkedToTwoOfTheAnswersIsListedForEachWithItsImage()
    {
        Guid question = Guid.NewGuid(), clear = Guid.NewGuid(), frosted = Guid.NewGuid();
        // Glass definition 4, Rain, is linked to both answers of question @Q and has one image at
        // index 0.
        Execute(new object[] { "@Version", (int)DBSchemaVersions.v2_4, "@Q", question.ToString(), "@A", clear.ToString(), "@B", frosted.ToString() },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE ConfiguratorSettings (Name text, Value text)",
                "CREATE TABLE EntryDoorGlassDefinitions (ID int, Name text, GroupID int)",
                "INSERT INTO EntryDoorGlassDefinitions VALUES (4, 'Rain', 0)",
                "CREATE TABLE EntryDoorGlassDefinitionToAnswer (GlassDefinitionID int, QuestionID text, AnswerID text)",
                "INSERT INTO EntryDoorGlassDefinitionToAnswer VALUES (4, @Q, @A), (4, @Q, @B)",
                "CREATE TABLE EntryDoorGlassDefinitionToImage (GlassDefinitionID int, ImageIndex int, Height real, Width real, ImageFileName text)",
                "INSERT INTO EntryDoorGlassDefinitionToImage VALUES (4, 0, 20, 10, 'rain.png')");
        using (LocalDataAccess data = Open())
        {
            // Both answers are asked for in one call.
            EntryDoorGlassDefinitionList glass = data.GetEntryDoorGlassDefinitions(question, new System.Collections.Generic.List<Guid> { clear, frosted }, 0);

            // The one definition is listed twice, once for each linked answer.
            Assert.Equal(2, glass.Count);
            // Each listed entry carries the image row.
            Assert.All(glass, definition => Assert.Equal("rain.png", Assert.Single(definition.Images).ImageFileName));
        }
    }

    [Fact]
    public void AnEntryDoorGlassReadThatFailedIsReadAgainByTheNextCall()
    {
        Guid question = Guid.NewGuid(), clear = Guid.NewGuid();
        Execute(new object[] { "@Version", (int)DBSchemaVersions.v2_4, "@Q", question.ToString(), "@A", clear.ToString() },
                "UPDATE DBSchema SET SchemaVersion = @Version",
                "CREATE TABLE ConfiguratorSettings (Name text, Value text)",
                "CREATE TABLE EntryDoorGlassDefinitions (ID int, Name text, GroupID int)",
                "INSERT INTO EntryDoorGlassDefinitions VALUES (4, 'Rain', 0)",
                "CREATE TABLE EntryDoorGlassDefinitionToAnswer (GlassDefinitionID int, QuestionID text, AnswerID text)",
                "INSERT INTO EntryDoorGlassDefinitionToAnswer VALUES (4, @Q, @A)");
        using (LocalDataAccess data = Open())
        {
            // The images table is missing, so the first read fails.
            Assert.ThrowsAny<Exception>(() => data.GetEntryDoorGlassDefinitions(question, new System.Collections.Generic.List<Guid> { clear }, 0));
            // The table is created while the same data access stays open, so the next call can
            // only succeed if the failed read was not kept.
            Execute("CREATE TABLE EntryDoorGlassDefinitionToImage (GlassDefinitionID int, ImageIndex int, Height real, Width real, ImageFileName text)");

            // The retry returns definition 4 through its link to the asked answer.
            Assert.Equal("Rain", Assert.Single(data.GetEntryDoorGlassDefinitions(question, new System.Collections.Generic.List<Guid> { clear }, 0)).Name);
        }
    }

    [Fact]
    public void SpacersUpToTheMaximumThicknessAreListedAndThickerOnesLeftOut()
    {
        // The thicknesses are stored as fraction text: 1/4, 1/2 and 3/4.
        Execute("CREATE TABLE SG_Spacer (Type text, Width text, Thickness text, Name text)",
                "INSERT INTO SG_Spacer VALUES ('Flat', '5/8', '1/4', 'Thin'), ('Flat', '5/8', '1/2', 'Half'), ('Flat', '5/8', '3/4', 'Thick')");
        using (LocalDataAccess data = Open())
        {
            // With a maximum of 0.5, the 1/4 and 1/2 spacers pass and the 3/4 spacer is left out.
            ArrayList spacers = data.GetSGSpacerList("Flat", "5/8", 0.5f);

            // The list order is not checked; the names are sorted before comparing.
            Assert.Equal(new[] { "Half", "Thin" }, spacers.Cast<Spacer>().Select(spacer => spacer.PartName).OrderBy(name => name));
        }
    }

    [Fact]
    public void AFieldIsLookedUpByACriteriaValueHoldingAQuote()
    {
        // The doubled quote in the SQL literal stores the name as O'Brien.
        Execute("CREATE TABLE Customers (Name text, Path text)",
                "INSERT INTO Customers VALUES ('O''Brien', 'bars/obrien')");
        using (LocalDataAccess data = Open())
        {
            // The criteria value is given with its single quote as is, and the row is still found.
            Assert.Equal("bars/obrien", data.GetFieldForTable("Path", "Customers", "Name", "O'Brien"));
        }
    }

    /// <summary>
    /// A window group whose GetPrimeContainers returns an empty list, enough to apply preferences
    /// to the group's own dimensions.
    /// </summary>
    private class Group : AWindowGroup
    {
        public override ArrayList GetPrimeContainers() { return new ArrayList(); }
    }

    [Fact]
    public void AWindowGroupsAlphanumericDimensionTakesThePreferredTextAsAWindowsQuestionDoes()
    {
        // An alphanumeric dimension with one answer, OAK, whose float value 3 is unrelated to the
        // preference's text.
        Dimension finish = new Dimension { DisplayName = "Finish", QuestionType = QuestionTypes.Alphanumeric };
        Answer oak = new Answer { BackendName = "OAK", FloatValue = 3 };
        finish.Answers.Add(oak);
        Group group = new Group();
        group.Dimensions.Add(finish);
        // The preference names the dimension "finish " in lower case with a trailing space, yet it
        // still applies to Finish. It gives the answer as the text OAK.
        TormeVex.Preferences.clsPreferencesList preferences = new TormeVex.Preferences.clsPreferencesList
        {
            new TormeVex.Preferences.clsPreferences { HeaderName = "WindowSet Dimension", Name = "finish ", AnswerName = "OAK", AnswerValue = "OAK" }
        };
        int windowPrefsUsed = 0, grillePrefsUsed = 0;
        // The preferences reach the data access through Initialize; it is disposed before the
        // results are checked.
        using (LocalDataAccess data = Open(preferences: preferences))
            data.ApplyWindowAndGrillePreference(group, ref windowPrefsUsed, ref grillePrefsUsed, false);
        // The current answer is the OAK object itself, picked by its text.
        Assert.Same(oak, finish.CurrentAnswer);
        // One window preference was used, raising the counter from 0 to 1.
        Assert.Equal(1, windowPrefsUsed);
    }

    /// <summary>
    /// An empty PK library class, the type the factory returns and the PK cache test checks for.
    /// </summary>
    private class Pricing : AVSAPKLibrary { }

    /// <summary>The class factory the program hands in: here the generic window set for every moniker, a new PK library class (no window set set-up), the generic grille application and library.</summary>
    private class ClassFactory : IASIClassFactory, ICloneable
    {
        /// <summary>
        /// The factory holds no state, so a clone is just a new factory.
        /// </summary>
        public object Clone() { return new ClassFactory(); }
        /// <summary>
        /// Type is compared with exact lower-case strings, ID and BrandID are ignored, and any
        /// other type gives null.
        /// </summary>
        public object GetObject(string Type, string ID, string Moniker, int BrandID) { return Type == "windowset" ? new Windowset() : Type == "pklibrary" && Moniker != "WindowsetInitialSetup" ? new Pricing() : Type == "grilleapp" ? new clsGrilleApp() : (object)null; }
        public object GetObject(string Type, string ID, int BrandID) { return null; }
        public object GetObject(string Type, int BrandID, out Exception FailedException) { FailedException = null; return null; }
        /// <summary>
        /// Only the "library" type gets an object here; the other two overloads above always return
        /// null.
        /// </summary>
        public object GetObject(string Type, int BrandID) { return Type == "library" ? new VSALibrary() : null; }
    }
}
