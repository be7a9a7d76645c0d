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

        [Fact]
        public void TheScriptGeneratorWritesAWrappingExclusionRuleUnderTheWrappingNames()
        {
            // The script generator loops the BOM target types and writes each target's exclusion function.
            BOMRuleTargetTypesFlags wrapping = BOMHelperFunctions.GetBOMRuleTargetType(SimpleRuleTypes.WrappingPartExclusion);
            Assert.Contains(wrapping, BOMHelperFunctions.GetBOMRuleTargetTypes());
            Type bom = typeof(PKScriptGenerator.ScriptGenerator).Assembly.GetType("WeltaRiaEditor.PKScriptGenerator.BOMScriptGenerator");
            object generator = Activator.CreateInstance(bom, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null,
                new object[] { new PKScriptGenerator.GenerateScriptOptions(), new NoRules().GetTransparentProxy() }, null);

            object function = ((System.Collections.IList)bom.GetMethod("GenerateExclusionScript").Invoke(generator,
                new object[] { wrapping, BOMRuleCategories.PartExclusion, SimpleRuleTypes.WrappingPartExclusion, new BOMSupportRecords(), null }))[0];

            Assert.Contains("Function CSWrappingAssemblyPartFiltering(ByVal SourceCommon As AVSACommon, ByVal AssemblyID As Integer, ByVal PartID As Integer) As Boolean",
                (string)function.GetType().GetField("Script").GetValue(function));
        }
    }
}
