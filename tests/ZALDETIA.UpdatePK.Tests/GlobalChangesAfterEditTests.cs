using System;
using System.Collections.Generic;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia;
using Xunit;
using ZALDETIA.GlobalChanges;

namespace ZALDETIA.UpdatePK.Tests
{
    public class GlobalChangesAfterEditTests
    {
        // The configurator the test harness hands on: it records the changes each line is given and changes line 2 only.
        private class HarnessConfigurator : RealProxy
        {
            /// <summary>
            /// Entries take the form line number, colon, change name, equals sign, replacement
            /// value, in the order received.
            /// </summary>
            public readonly List<string> Applied = new List<string>();

            public HarnessConfigurator() : base(typeof(IConfigurator)) { }

            /// <summary>
            /// Every IConfigurator call is handled here whatever the method. The first argument is
            /// read as serialized GlobalChangesParameters, and the same object, serialized again,
            /// carries MadeAnyChanges back.
            /// </summary>
            public override IMessage Invoke(IMessage message)
            {
                IMethodCallMessage call = (IMethodCallMessage)message;
                GlobalChangesParameters parameters = new GlobalChangesParameters((string)call.Args[0]);
                foreach (GlobalChange change in parameters.GlobalChanges)
                    Applied.Add(parameters.LIM.Number + ":" + change.Name + "=" + change.ReplacementValue);
                parameters.MadeAnyChanges = parameters.LIM.Number == 2;
                // The call returns true, with the re-serialized parameters as its single out
                // argument.
                return new ReturnMessage(true, new object[] { parameters.GetSerialization() }, 1, call.LogicalCallContext, call);
            }
        }

        private static clsLineItemMaster Line(int number, int brandID)
        {
            clsLineItemMaster line = new clsLineItemMaster(number) { BrandID = brandID };
            line.LineItems.Add(new clsLineItem { Quantity = 1 });
            return line;
        }

        [Fact]
        public void TheAnswersChangedInAnEdit_RunThroughTheConfiguratorOfEachOtherLineOfTheBrand()
        {
            clsQuotation quote = new clsQuotation();
            quote.LineItemMasters.AddRange(new[] { Line(1, 4), Line(2, 4), Line(3, 4), Line(4, 5) });
            HarnessConfigurator configurator = new HarnessConfigurator();
            GCNewWorkFlow workflow = new GCNewWorkFlow();
            workflow.Initialize(quote, null, null);
            // The same proxy instance serves every line, so Applied collects the calls for all
            // lines.
            workflow.CreateConfiguratorFromTestHarness = (line, productChange) => (IConfigurator)configurator.GetTransparentProxy();
            List<clsLineItemMaster> changed = null;

            MessageBoxCloser.Answer(() => workflow.GlobalChangesAfterEditWorkflowForNonAssessment(quote.LineItemMasters[0],
                new List<UserConfigurationChange> { new UserConfigurationChange { BrandID = 4, Question = "Color", Answer = "White" } }, null, out changed, -1, true), box => DialogResult.Yes);

            Assert.Equal(new[] { "2:Color=White", "3:Color=White" }, configurator.Applied);
            Assert.Equal(new[] { 2 }, changed.ConvertAll(line => line.Number));
            // Same checks identity, so the changed list must hold the quote's own line object and
            // not a copy.
            Assert.Same(changed[0], quote.LineItemMasters[1]);
        }
    }
}
