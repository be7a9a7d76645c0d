using System.Collections.Generic;
using Xunit;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ViewTests
    {
        [Fact]
        public void FilterClauseJoinsTheColumnsFiltersAndTurnsPlainValuesIntoLike()
        {
            ViewField field = new ViewField { Filters = new List<string> { "= 'a'", "OR", "'b%'", "AND", "IS 'null'" } };

            Assert.Equal("(NAME = 'A' OR NAME  LIKE 'B%' AND NAME IS NULL) ", ViewHelper.GenerateFilterClause(field, "Name"));
        }

        [Fact]
        public void AnAssemblyTagsInstructionsComeBackFromItsSerialization()
        {
            AssemblyToScheduleViewTag tag = new AssemblyToScheduleViewTag();
            tag.AssemblyInstructions.Add(new TormeVex.Scheduling.Instruction { Name = "Glaze", Value = "Yes" });
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(tag.GetSerialization());

            AssemblyToScheduleViewTag loaded = new AssemblyToScheduleViewTag();
            Assert.Equal("", loaded.LoadSerialization(doc.DocumentElement));
            Assert.Equal("Yes", Assert.Single(loaded.AssemblyInstructions).Value);
        }
    }
}
