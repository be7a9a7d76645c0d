using System;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class BOMRuleTargetTests
    {
        /// <summary>The editor's data access with no rules: each read returns an empty value of its type.</summary>
        private class NoRules : RealProxy
        {
            public NoRules() : base(typeof(IEditorDataAccess)) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                Type type = ((MethodInfo)call.MethodBase).ReturnType;
                object result = type.IsValueType || type.GetConstructor(Type.EmptyTypes) != null ? Activator.CreateInstance(type) : null;
                return new ReturnMessage(result, call.Args, call.Args.Length, call.LogicalCallContext, call);
            }
        }

        /// <summary>The BOM script generator's exclusion or value functions for one rule type, as the script generator loops them.</summary>
        private static string BOMScript(string generate, SimpleRuleTypes ruleType)
        {
            Type bom = typeof(PKScriptGenerator.ScriptGenerator).Assembly.GetType("WeltaRiaEditor.PKScriptGenerator.BOMScriptGenerator");
            object generator = Activator.CreateInstance(bom, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null,
                new object[] { new PKScriptGenerator.GenerateScriptOptions(), new NoRules().GetTransparentProxy() }, null);
            object function = ((System.Collections.IList)bom.GetMethod(generate).Invoke(generator, new object[] { BOMHelperFunctions.GetBOMRuleTargetType(ruleType),
                BOMHelperFunctions.GetBOMRuleCategory(ruleType), ruleType, new BOMSupportRecords(), null }))[0];
            return (string)function.GetType().GetField("Script").GetValue(function);
        }

        [Fact]
        public void TheScriptGeneratorWritesAWrappingExclusionRuleUnderTheWrappingNames()
        {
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
    }
}
