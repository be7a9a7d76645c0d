/*
 * Checks that centralized product filter rule sets handed to a configurator in serialized form
 * read back with their rules, version and brand intact.
 */
using TormeVex.CentralizedProductFiltering;
using Xunit;

namespace WeltaRia.Client.Tests
{
    public class CentralizedProductFilterRulesTests
    {
        [Fact]
        public void ARuleSetsVersionCrossesToAConfiguratorInItsOwnAppDomain()
        {
            // ZALDETIA.CallOldParadigm hands a configurator in another AppDomain the rule sets as text; the line it makes records the set's version.
            CentralizedProductFilterRuleSet set = new CentralizedProductFilterRuleSet { BrandId = 3, VersionNumber = 5 };
            set.Add(new CentralizedProductFilterRule { RuleID = 11 });
            CentralizedProductFilterRuleSets sets = new CentralizedProductFilterRuleSets();
            sets.Add(3, set);

            WindowAndDoorConfigurator configurator = new WindowAndDoorConfigurator();
            // Assigning the serialized sets and then reading CentralizedProductFilterRulesNoDomain
            // gives back parsed sets keyed by brand 3. Rule 11 and version 5 come back as they
            // were written.
            configurator.CentralizedProductFilterRules = sets.GetSerialization();
            Assert.Equal(11, configurator.CentralizedProductFilterRulesNoDomain[3][0].RuleID);
            Assert.Equal(5, configurator.CentralizedProductFilterRulesNoDomain[3].VersionNumber);
            Assert.Equal(3, configurator.CentralizedProductFilterRulesNoDomain[3].BrandId);
        }
    }
}
