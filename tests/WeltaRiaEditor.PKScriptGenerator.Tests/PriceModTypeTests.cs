/*
 * Runs PricingScriptGenerator against an in-memory editor data access that offers one price book,
 * the given mods and no rules, then checks where the generated pricing code puts each mod type.
 * Per-wrapping mods go into the common mods and per-mull mods into the standard mull loop. A price
 * book that mixes standard and continuous mull mods makes generation throw.
 */
using System;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    /// <summary>The pricing generator's setup of a price book's mods, by the mods' types.</summary>
    public class PriceModTypeTests
    {
        /// <summary>The editor's data access handing the pricing generator one price book with the given mods and no rules.</summary>
        private class PriceBookInMemory : RealProxy
        {
            private readonly PriceModList mods;

            public PriceBookInMemory(PriceModList mods) : base(typeof(IEditorDataAccess)) { this.mods = mods; }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                // The arguments are copied so that UseDynamicNFRCRatings can hand back false in
                // its first argument through the ReturnMessage.
                object[] args = call.Args.ToArray();
                object result = null;
                // Any member not listed below returns null.
                switch (call.MethodName)
                {
                    case "get_DBAppVersion": case "get_StandardPKVersion": result = "3.5.1020.0"; break;
                    case "UseDynamicNFRCRatings": args[0] = false; result = false; break;
                    case "GetTemplateSettings": result = new TemplateSettings(); break;
                    case "GetPriceBooks": result = new PriceBookList { new PriceBook(1, "Retail") }; break;
                    case "GetRuleSupportRecords": result = new RuleSupportRecords { PriceMods = mods }; break;
                    case "GetFullRules": result = new RuleDefinitionList(); break;
                }
                return new ReturnMessage(result, args, args.Length, call.LogicalCallContext, call);
            }
        }

        private static string PricingScript(params PriceMod[] mods)
        {
            var data = new PriceBookInMemory(new PriceModList(mods));
            var generator = new PricingScriptGenerator(new GenerateScriptOptions(), (IEditorDataAccess)data.GetTransparentProxy());
            // Joins the Script of every item the generator returns, so that a single Contains
            // covers them all.
            return string.Join(Environment.NewLine, generator.GeneratePricingScript(new Version(3, 5, 1020, 0)).Select(c => c.Script));
        }

        [Fact]
        public void APriceBooksPerWrappingModIsACommonModAndItsPerMullModAStandardMullMod()
        {
            string script = PricingScript(new PriceMod { ID = 1, Name = "Freight", Type = PriceModTypes.PerWrapping }, new PriceMod { ID = 2, Name = "MullLabor", Type = PriceModTypes.PerMull });

            Assert.Contains("m_CommonPriceMods.lPriceMods.Add(New ScriptPriceMod(\"Freight\"", script);
            Assert.Contains("For Each pmc As PriceModContainer In m_lMullPriceMods", script);
        }

        [Fact]
        public void APriceBookWithBothStandardAndContinuousMullModsIsRefused()
        {
            // Pairs one per-mull mod with one per-continuous-mull mod.
            var error = Assert.Throws<NotSupportedException>(() => PricingScript(new PriceMod { ID = 1, Name = "MullLabor", Type = PriceModTypes.PerMull }, new PriceMod { ID = 2, Name = "Stacking", Type = PriceModTypes.PerContinuousMull }));

            Assert.Contains("both standard and continuous", error.Message);
        }
    }
}
