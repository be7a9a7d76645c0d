using System.Data.Common;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class EditorRemoteDataAccessTests
    {
        [Fact]
        public void TheDataAccessReadsTheUpgraderInfoAtOnceAndFailsWhenTheDatabaseServerIsUnreachable()
        {
            // The PK Plus connection points at this machine, on a port no server listens on.
            const string unreachable = "Server=127.0.0.1,1;Database=PKPlus;User ID=editor;Password=editor;Connect Timeout=2";

            Assert.ThrowsAny<DbException>(() => new EditorRemoteDataAccess(unreachable, unreachable, "", "", new SourceCodeHelper()));
        }

        [Fact]
        public void ABOMRuleListIsLookedUpForEachBOMRuleCategoryTheBOMHelpersGive()
        {
            // The data access as the rule view holds it, its PK database on this machine with no server.
            var dataAccess = (EditorRemoteDataAccess)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(EditorRemoteDataAccess));
            typeof(EditorRemoteDataAccess).GetField("m_sPPlusConnectionString", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .SetValue(dataAccess, "Server=127.0.0.1,1;Database=PKPlus;User ID=editor;Password=editor;Connect Timeout=1");

            // Each target's rule type reaches the database (here: no server) instead of being refused as unrecognized.
            foreach (SimpleRuleTypes ruleType in new[] { SimpleRuleTypes.WindowAssemblyExclusion, SimpleRuleTypes.WindowAssmInstrValue, SimpleRuleTypes.WrappingPartCode, SimpleRuleTypes.MullPartInstrExclusion, SimpleRuleTypes.WindowRoutingCodeExclusion })
                Assert.ThrowsAny<DbException>(() => dataAccess.GetBOMRuleListID(ruleType, 7));
        }
    }
}
