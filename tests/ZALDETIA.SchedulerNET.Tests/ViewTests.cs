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
    }
}
