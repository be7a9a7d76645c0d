/*
 * Checks that loading a quote line's saved My Build data into a form already filled by a preset
 * ends with one unit row and eight pair rows, not twice as many. It drives the form's private menu
 * handlers through reflection and then reads its private data set.
 */
using System;
using System.Data;
using System.Reflection;
using TormeVex.Quotation;
using WeltaRia.PKTestHarness;
using Xunit;

namespace PKTestHarness.Tests
{
    public class FormMyBuildTests
    {
        private const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;

        [Fact]
        public void AQuoteLinesDataLoadsOverAPresetWithTheSameUnitIDs()
        {
            var line = new clsLineItemMaster();
            // The form's second argument hands back the line whose MyBuild data the quote item
            // reads.
            using (var form = new FormMyBuild(null, () => Tuple.Create(line, Guid.Empty, Guid.Empty)))
            {
                // The one-wide casement preset: unit 1 and its eight pairs, which the quote's line also holds.
                typeof(FormMyBuild).GetMethod("wideToolStripMenuItem_Click_1", Private).Invoke(form, new object[] { null, EventArgs.Empty });
                // The saved data is the form's own serialization, so both sides hold the same unit
                // IDs.
                line.MyBuild.MyBuildData = form.NameValuePairs.GetSerialization();

                typeof(FormMyBuild).GetMethod("fromBraberenQuoteToolStripMenuItem_Click", Private).Invoke(form, new object[] { null, EventArgs.Empty });

                var data = (DataSet)typeof(FormMyBuild).GetField("_mainData", Private).GetValue(form);
                Assert.Equal(new[] { 1, 8 }, new[] { data.Tables[0].Rows.Count, data.Tables[1].Rows.Count });
            }
        }
    }
}
