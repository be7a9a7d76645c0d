/*
 * Checks the script generator's output for BOM exclusion and value rules, dimension lookups and
 * pricing lookups. The generators are internal, so they are created and called through reflection,
 * each over a RealProxy data access that answers every call with an empty value. The BOM tests
 * call a generate method for one rule type and read the Script field of the first function it
 * returns. The lookup tests call a generator's non-public method and inspect either the script it
 * writes or the exception it throws.
 */
using System;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class GeneratedScriptTests
    {
        /// <summary>The editor's data access with no rules: each read returns an empty value of its type.</summary>
        private class NoRules : RealProxy
        {
            /// <summary>
            /// The proxy stands for IEditorDataAccess, so its transparent proxy can be cast to that
            /// interface and passed where the generators take data access.
            /// </summary>
            public NoRules() : base(typeof(IEditorDataAccess)) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                Type type = ((MethodInfo)call.MethodBase).ReturnType;
                // Value types and types with a public parameterless constructor get a new
                // instance; for example, an int gives 0 and a list gives an empty list. Others,
                // such as string, give null.
                object result = type.IsValueType || type.GetConstructor(Type.EmptyTypes) != null ? Activator.CreateInstance(type) : null;
                // The call's own arguments are handed back as the out arguments, so any out or ref
                // parameters keep the values they came in with.
                return new ReturnMessage(result, call.Args, call.Args.Length, call.LogicalCallContext, call);
            }
        }

        /// <summary>One of the script generator's generators (internal to it) over a data access with no rules.</summary>
        private static object Generator(string name, out Type type)
        {
            // The type is looked up by its full name in the script generator's assembly; a wrong
            // name gives null, and creating the instance then fails.
            type = typeof(PKScriptGenerator.ScriptGenerator).Assembly.GetType("WeltaRiaEditor.PKScriptGenerator." + name);
            // The non-public binding flag lets this reach a constructor that is not public; it
            // takes the options and then the data access.
            return Activator.CreateInstance(type, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null,
                new object[] { new PKScriptGenerator.GenerateScriptOptions(), new NoRules().GetTransparentProxy() }, null);
        }

        /// <summary>The BOM script generator's exclusion or value functions for one rule type, as the script generator loops them.</summary>
        private static string BOMScript(string generate, SimpleRuleTypes ruleType)
        {
            Type bom;
            object generator = Generator("BOMScriptGenerator", out bom);
            // The arguments are the rule's target type and category from the BOM helpers, the rule
            // type, empty support records and null; only the first function returned is read.
            object function = ((System.Collections.IList)bom.GetMethod(generate).Invoke(generator, new object[] { BOMHelperFunctions.GetBOMRuleTargetType(ruleType),
                BOMHelperFunctions.GetBOMRuleCategory(ruleType), ruleType, new BOMSupportRecords(), null }))[0];
            return (string)function.GetType().GetField("Script").GetValue(function);
        }

        [Fact]
        public void TheScriptGeneratorWritesAWrappingExclusionRuleUnderTheWrappingNames()
        {
            // The wrapping exclusion's target type must be one of the target types the BOM helpers
            // list.
            Assert.Contains(BOMHelperFunctions.GetBOMRuleTargetType(SimpleRuleTypes.WrappingPartExclusion), BOMHelperFunctions.GetBOMRuleTargetTypes());

            Assert.Contains("Function CSWrappingAssemblyPartFiltering(ByVal SourceCommon As AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As Boolean",
                BOMScript("GenerateExclusionScript", SimpleRuleTypes.WrappingPartExclusion));
        }

        [Fact]
        public void TheScriptGeneratorWritesPartCodeAndWarehouseLocationValueRulesUnderTheirFunctions()
        {
            Assert.Contains("Function GetPartIDValue(ByVal SourceWindow As AWindow, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String",
                BOMScript("GenerateValueScript", SimpleRuleTypes.WindowPartCode));
            Assert.Contains("Function GetPartWarehouseLocationValue(ByVal SourceWindow As AWindow, ByVal AssemblyID As Integer, ByVal PartID As Integer) As String",
                BOMScript("GenerateValueScript", SimpleRuleTypes.WindowPartWarehouseLocation));
        }

        [Fact]
        public void ADimensionTableAsTheDatabaseHoldsItIsLookedUpByTheUnitsSize()
        {
            // The editor's attribute group queries (and its screens' translations) take lookup type 1 as a dimension table, 2 as an attribute table;
            // a table with no calculation dimension (NULL) keeps the one a new table has.
            var table = new RuleLookup { Name = "Sizes", LookupType = (RuleLookupTypes)1 };
            RuleDefinition rule = RuleDefinition.ReturnNewBlankRule(SimpleRuleTypes.WindowQADefault);
            rule.ActionInformation.RuleLookupTableID = 3;
            rule.ActionInformation.RuleLookup = table;
            Type type;
            object generator = Generator("SimpleRuleScriptGenerator", out type);
            var script = new System.Text.StringBuilder();
            // Clear is run first so that the lookup is written from the generator's starting
            // state; the overload is picked by its empty parameter list.
            type.GetMethod("Clear", BindingFlags.Instance | BindingFlags.NonPublic, null, Type.EmptyTypes, null).Invoke(generator, null);

            // The arguments are the builder to append to, the table, the rule and a version.
            type.GetMethod("GenerateRuleLookup", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(generator, new object[] { script, table, rule, new Version(3, 5, 1020, 0) });

            // A type 1 table with no calculation dimension is read through the best-fit dimension
            // and attribute lookup, called with the table's name.
            Assert.Contains("sTmp = DataAccess.LookupDimAttrBestFit(\"Sizes\"", script.ToString());
        }
    
        [Fact]
        public void ALookupTheTargetPriceModCannotTakeIsRefusedWithThePriceModsType()
        {
            // A dimensional table on the subunit dimension, paired with a per-wrapping price
            // modifier, is the mismatch this test expects to be refused.
            var table = new RuleLookup { Name = "Panels", LookupType = RuleLookupTypes.Dimensional, CalcDimension = CustomCalculationDimensions.SubUnit };
            Type type;
            object generator = Generator("PricingScriptGenerator", out type);

            // Reflection wraps the thrown exception in TargetInvocationException, so the refusal's
            // message is read from its inner exception.
            var refusal = Assert.Throws<TargetInvocationException>(() => type.GetMethod("GeneratePricingActionLookup", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(generator, new object[] { new System.Text.StringBuilder(), table, new PriceMod { Name = "Freight", Type = PriceModTypes.PerWrapping }, new Version(3, 5, 1020, 0) }));

            Assert.Equal("Panels cannot be used to set a per wrapping price modifier Freight", refusal.InnerException.Message);
        }
    }
}
