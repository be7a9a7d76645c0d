/*
 * Checks model classes in isolation. Company and IntegrationConfiguration read agents from XML and
 * filter them by platform, and several types survive a GetSerialization and LoadSerialization
 * round trip into a fresh instance. List classes find, filter and remove entries,
 * WindowTemplateCombo is checked as a dictionary key, and EntryDoorGlassDefinition is looked up by
 * question and answer. WBCPKAttributeMapping indexes its records by category and type. The Node
 * helper and the shared agents XML feed the loading tests.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using WeltaRia;
using Xunit;

public class ModelTests
{
    /// <summary>
    /// Parses the string and returns its root element, which stays owned by the new document.
    /// </summary>
    private static XmlNode Node(string xml)
    {
        XmlDocument doc = new XmlDocument();
        doc.LoadXml(xml);
        return doc.DocumentElement;
    }

    /// <summary>
    /// Agent A has ObjectType 1, a ScheduledTime of 02:30 and Enable64Bit true. Agent B has
    /// ObjectType 0, a Time of 60 and no Enable64Bit element, which is what the platform filter
    /// tests tell apart.
    /// </summary>
    private const string AgentsXml =
        "<Company><CompanyName>Acme</CompanyName><WorkingPath>work</WorkingPath>" +
        "<Settings><Setting><Name>Db</Name><Value>Server=.</Value></Setting></Settings>" +
        "<IntegrationObjects>" +
        "<IntegrationObject><Assembly>A.dll</Assembly><Class>A.Agent</Class><Name>A</Name><AssemblyLocation>bin</AssemblyLocation><ObjectType>1</ObjectType><ScheduledTime>02:30:00</ScheduledTime><Enable64Bit>true</Enable64Bit></IntegrationObject>" +
        "<IntegrationObject><Assembly>B.dll</Assembly><Class>B.Agent</Class><Name>B</Name><AssemblyLocation>bin</AssemblyLocation><ObjectType>0</ObjectType><Time>60</Time></IntegrationObject>" +
        "</IntegrationObjects></Company>";

    [Fact]
    public void CompanyLoadsItsAgentsFilteredByPlatform()
    {
        Company company = new Company();
        // With Load64BitOnly the test expects only A, the agent with Enable64Bit true, to be kept.
        company.LoadConfg(Node(AgentsXml), PlatformOptions.Load64BitOnly, false);

        Assert.Equal("Acme", company.CompanyName);
        Assert.Equal("work", company.WorkingPath);
        Assert.Equal("Server=.", company.config.ConfigSettings["Db"]);
        IntegrationObject agent = Assert.Single(company.config.IntegrationObjects);
        Assert.Equal("A.Agent", agent.Class);
        // ObjectType 1 reads as Scheduled, and the ScheduledTime text 02:30:00 reads as two and a
        // half hours.
        Assert.Equal(ObjectTypes.Scheduled, agent.ObjectType);
        Assert.Equal(new TimeSpan(2, 30, 0), agent.ScheduledTime);

        // LoadEverything keeps both agents.
        Assert.Equal(2, new IntegrationConfiguration(Node(AgentsXml), PlatformOptions.LoadEverything, false).IntegrationObjects.Count);
    }

    [Fact]
    public void IntegrationConfigurationWithoutAgentClassIsRefused()
    {
        // Dropping B's Class element must fail the whole load; Assert.Throws wants exactly
        // Exception, not a derived type.
        string xml = AgentsXml.Replace("<Class>B.Agent</Class>", "");
        Assert.Throws<Exception>(() => new IntegrationConfiguration(Node(xml), PlatformOptions.LoadEverything, false));
    }

    [Fact]
    public void IntegrationConfigurationSerializationRoundTrips()
    {
        IntegrationConfiguration config = new IntegrationConfiguration(Node(AgentsXml), PlatformOptions.LoadEverything, true);

        IntegrationConfiguration copy = new IntegrationConfiguration();
        // GetSerialization gives XML text, which is parsed back with Node before loading.
        copy.LoadSerialization(Node(config.GetSerialization()));

        Assert.Equal("Acme", copy.CompanyName);
        Assert.Equal("Server=.", copy.ConfigSettings["Db"]);
        // The agents come back in their original order, A then B.
        Assert.Equal(new[] { "A", "B" }, copy.IntegrationObjects.Select(o => o.Name));
        Assert.Equal(60, copy.IntegrationObjects[1].Time);
        // B had no Enable64Bit element in AgentsXml, yet the test expects true after the round
        // trip of a config built with the third argument true.
        Assert.True(copy.IntegrationObjects[1].Enable64Bit);
    }

    [Fact]
    public void FENMEROImportMappingSerializationRoundTrips()
    {
        FENMEROImportMapping mapping = new FENMEROImportMapping();
        FENMEROImportCondition condition = new FENMEROImportCondition { Name = "Series" };
        // Matches must come back with both values, in this order.
        condition.Matches.AddRange(new[] { "100", "200" });
        mapping.Conditions.Add(condition);

        FENMEROImportMapping loaded = new FENMEROImportMapping();
        // Here the result of GetSerialization goes straight into LoadSerialization without
        // parsing.
        loaded.LoadSerialization(mapping.GetSerialization());

        FENMEROImportCondition read = Assert.Single(loaded.Conditions);
        Assert.Equal("Series", read.Name);
        Assert.Equal(new[] { "100", "200" }, read.Matches);
    }

    [Fact]
    public void TouchQuoteParametersSerializationRoundTrips()
    {
        // As the assertions below check, the record's arguments map first to PKProductTypeID,
        // second to BasePKProductTypeID, third to ShapeID and fifth to ShapeIsExclusion; the
        // fourth is not checked. The decimal 36.5 must survive unrounded.
        TouchQuoteParameters parameters = new TouchQuoteParameters
        {
            ZALRINEXProductCategoryID = 4,
            ZALRINEXProductTypeID = 9,
            TakeOffData = new List<UnitTakeoffData> { new UnitTakeoffData { Name = "Width", StringValue = "36", NumericValue = 36.5m } },
            ZALRINEXProductTypeToPKAttributes = new HashSet<ZALRINEXProductTypeToPKAttributeRecord> { new ZALRINEXProductTypeToPKAttributeRecord(3, null, 7, null, true) },
        };

        TouchQuoteParameters loaded = new TouchQuoteParameters();
        loaded.LoadSerialization(parameters.GetSerialization());

        Assert.Equal(4, loaded.ZALRINEXProductCategoryID);
        Assert.Equal(9, loaded.ZALRINEXProductTypeID);
        UnitTakeoffData data = Assert.Single(loaded.TakeOffData);
        Assert.Equal("Width", data.Name);
        Assert.Equal(36.5m, data.NumericValue);
        ZALRINEXProductTypeToPKAttributeRecord record = Assert.Single(loaded.ZALRINEXProductTypeToPKAttributes);
        Assert.Equal(3, record.PKProductTypeID);
        Assert.Null(record.BasePKProductTypeID);
        Assert.Equal(7, record.ShapeID);
        Assert.True(record.ShapeIsExclusion);
    }

    [Fact]
    public void DrawingSectionsDefaultAndFilter()
    {
        DrawingSection elevation = DrawingSection.GetApplicationDefault();
        // Only the photo section gets Type Photo and an image. The test expects the default
        // section from GetDrawingsToShow and FindZero, and the photo from GetProductPhotos.
        DrawingSection photo = new DrawingSection(1, "Photo", false, false, true, false, false) { Type = DrawingSectionType.Photo, ImageName = "p.png" };
        DrawingSectionList sections = new DrawingSectionList { elevation, photo };

        Assert.Equal("Elevation", elevation.DisplayName);
        Assert.Same(elevation, Assert.Single(sections.GetDrawingsToShow()));
        Assert.Same(elevation, sections.FindZero());
        Assert.Same(photo, Assert.Single(sections.GetProductPhotos()));
    }

    [Fact]
    public void EntryDoorQuestionAssignmentsByCategory()
    {
        Guid glass = Guid.NewGuid();
        // There is one assignment per category, so GetByCategory for MainGlass returns just the
        // glass question.
        EntryDoorQuestionAssignmentList list = new EntryDoorQuestionAssignmentList
        {
            new EntryDoorQuestionAssignment { QuestionID = glass, Category = EntryDoorQuestionCategories.MainGlass },
            new EntryDoorQuestionAssignment { QuestionID = Guid.NewGuid(), Category = EntryDoorQuestionCategories.Slab },
        };

        Assert.Equal(glass, Assert.Single(list.GetByCategory(EntryDoorQuestionCategories.MainGlass)).QuestionID);
        // RemoveByQuestion matches on QuestionID.
        list.RemoveByQuestion(glass);
        Assert.False(list.ContainsQuestion(glass));
    }
}

public class WindowTemplateComboTests
{
    [Fact]
    public void CombosWithTheSameKeysFindEachOther()
    {
        List<SubUnitTypes> split = new List<SubUnitTypes> { (SubUnitTypes)2 };
        WindowTemplateCombo combo = new WindowTemplateCombo(12, ProductTypes.NotSpecified, WindowTypes.NotSet, ProductTypes.NotSpecified, ProductConfigurations.Standard, split);
        Dictionary<WindowTemplateCombo, string> templates = new Dictionary<WindowTemplateCombo, string> { { combo, "found" } };

        // A new combo with equal fields and a separate copy of the list finds the entry, so
        // equality and hashing follow the list's contents, not its reference.
        Assert.Equal("found", templates[new WindowTemplateCombo(12, ProductTypes.NotSpecified, WindowTypes.NotSet, ProductTypes.NotSpecified, ProductConfigurations.Standard, new List<SubUnitTypes>(split))]);
        // A copy of combo built with 13 is a different key.
        Assert.False(templates.ContainsKey(new WindowTemplateCombo(combo, 13)));
        // A combo without the split list is not equal to one that has it.
        Assert.False(combo.Equals(new WindowTemplateCombo(12, ProductTypes.NotSpecified, WindowTypes.NotSet, ProductTypes.NotSpecified, ProductConfigurations.Standard)));

        WindowTemplateCombo pair = new WindowTemplateCombo(combo, new List<SubUnitTypes> { SubUnitTypes.Glass, SubUnitTypes.Sash });
        templates.Add(pair, "pair");
        // The order of the sub-unit list does not matter: Sash then Glass finds the key added as
        // Glass then Sash, while a list of two Glass values is a different key.
        Assert.Equal("pair", templates[new WindowTemplateCombo(combo, new List<SubUnitTypes> { SubUnitTypes.Sash, SubUnitTypes.Glass })]);
        Assert.False(pair.Equals(new WindowTemplateCombo(combo, new List<SubUnitTypes> { SubUnitTypes.Glass, SubUnitTypes.Glass })));
    }

    [Fact]
    public void ShortDescriptionNeedsTheLoadedSeriesAndSkipsANotApplicableConfiguration()
    {
        // ShortDescription throws InvalidOperationException until SeriesBackendName and Loaded are
        // set.
        WindowTemplateCombo combo = new WindowTemplateCombo(12, ProductTypes.NotSpecified, WindowTypes.NotSet, ProductTypes.NotSpecified, ProductConfigurations.NotApplicable);
        Assert.Throws<InvalidOperationException>(() => combo.ShortDescription);

        combo.SeriesBackendName = "S100";
        combo.Loaded = true;
        // The expected text is the series, one product type and the window type, with no word for
        // the NotApplicable configuration.
        Assert.Equal("S100 NotSpecified NotSet", combo.ShortDescription);
    }
}

public class EntryDoorGlassDefinitionTests
{
    [Fact]
    public void GlassDefinitionsAreFoundByQuestionAndAnswer()
    {
        Guid question = Guid.NewGuid(), clear = Guid.NewGuid(), frosted = Guid.NewGuid();
        EntryDoorGlassDefinition clearGlass = new EntryDoorGlassDefinition(1, "Clear");
        clearGlass.QuestionsAnswers.Add(new GenericQuestionToAnswer(question, clear));
        EntryDoorGlassDefinition frostedGlass = new EntryDoorGlassDefinition(2, "Frosted");
        frostedGlass.QuestionsAnswers.Add(new GenericQuestionToAnswer(question, frosted));
        EntryDoorGlassDefinitionList glasses = new EntryDoorGlassDefinitionList { clearGlass, frostedGlass };

        // The index built over the list and the list itself both find a definition by its question
        // and answer pair.
        Assert.Same(frostedGlass, Assert.Single(new EntryDoorGlassDefinitionListIndex(glasses).GetByQuestionAnswer(question, frosted)));
        Assert.Same(clearGlass, Assert.Single(glasses.GetByQuestionAnswer(question, clear)));
        // GetAnswersForQuestion lists the answers in the list's order, clear then frosted.
        Assert.Equal(new[] { clear, frosted }, glasses.GetAnswersForQuestion(question));
        // Swapping question and answer finds nothing, so the lookup does not match the pair either
        // way round.
        Assert.Empty(new EntryDoorGlassDefinitionListIndex(glasses).GetByQuestionAnswer(clear, question));
    }
}

public class WBCPKAttributeMappingTests
{
    [Fact]
    public void ValueEqualRecordsAreIndexedOncePerCategoryAndType()
    {
        // The first two records are equal in value and go under category 1 with types 10 and 11;
        // the third differs only in its last flag. Category 1 counts 2 because the equal pair is
        // kept once, type 10 holds the first and third records, and type 11 holds the second.
        WBCPKAttributeMapping mapping = new WBCPKAttributeMapping();
        mapping.AddAttributeRecord(new ZALRINEXProductTypeToPKAttributeRecord(3, null, 7, null, false), 1, 10);
        mapping.AddAttributeRecord(new ZALRINEXProductTypeToPKAttributeRecord(3, null, 7, null, false), 1, 11);
        mapping.AddAttributeRecord(new ZALRINEXProductTypeToPKAttributeRecord(3, null, 7, null, true), 1, 10);

        Assert.Equal(2, mapping.ZALRINEXProductCategoryToPKAttributes[1].Count);
        Assert.Equal(2, mapping.ZALRINEXProductTypeToPKAttributes[10].Count);
        Assert.Single(mapping.ZALRINEXProductTypeToPKAttributes[11]);
    }
}
