/*
 * Exercises the quote toolstrip module as GarvaFen's CustomBootstrapper loads it for a quote's
 * master control, and as it runs when initialized by hand. The first test loads the
 * "MasterControlQuoteToolstrip" region into a panel, takes the CAD split button from the toolstrip
 * the module writes back into its parameters, and drives its Enabled state through the region's
 * event aggregator. The second builds the module with its own IModuleInitializationInfo, keeps the
 * view's background worker busy through reflection, and clicks Export PDF, expecting no exception.
 * The third checks the two messages with which loading refuses bad parameters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GarvaFen;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.BraberenQuoteControls.CustomUI;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Modularity;
using ZALDETIA.CustomUIFramework.Regions;

namespace TorraTo.Tests
{
    /// <summary>The quote toolstrip, as a quote's master control loads its toolstrip region from GarvaFen's custom UI.</summary>
    public class MasterControlQuoteToolstripTests
    {
        [Fact]
        public void TheToolstripRegionHandsBackTheCADButtonWhichTheSelectedLinesEnableAndTheHostDisables()
        {
            // Initialize runs before LoadCustomRegion here, as in every load of a region in this
            // document; each test makes its own bootstrapper, so no catalogue is shared between
            // tests.
            var oBootstrapper = new CustomBootstrapper();
            oBootstrapper.Initialize();
            // The parameters object is the way back from the module: after the load its
            // CustomToolstrip property holds the toolstrip that the module filled.
            var oParameters = new CustomToolStripParameters { AppObject = new clsApplicationObject() };
            // The returned region carries its own RegionEventAggregator, which is the only channel
            // these steps use to reach the loaded module.
            IRegionWrapper oRegion = oBootstrapper.LoadCustomRegion(new Panel(), "MasterControlQuoteToolstrip", oParameters);

            var oCAD = (ToolStripSplitButton)oParameters.CustomToolstrip.Items["CAD"];
            // The drop-down must hold exactly these three items, in this order and under these
            // names.
            Assert.Equal(new[] { "CustomDXF", "ExportPDF", "ExportPDFWidhBorder" }, oCAD.DropDownItems.Cast<ToolStripItem>().Select(i => i.Name));
            // Index 2 is the third item, ExportPDFWidhBorder, and its displayed text is checked
            // separately from its name.
            Assert.Equal("Export PDF with Border", oCAD.DropDownItems[2].Text);

            // The disable event takes a null payload, and after it CAD is off.
            oRegion.RegionEventAggregator.GetEvent<DisableCustomToolstripEvent>().Publish(null);
            Assert.False(oCAD.Enabled);
            // No line selected: the buttons keep their state.
            var oUpdate = new UpdateCustomToolstripButtonsEventParameters { Quote = new clsQuotation(), SelectedLIMs = new List<clsLineItemMaster>(), AppObject = oParameters.AppObject };
            // The same parameters object is published twice: first with its empty selection, then
            // again after a line is added, so only the selection differs between the two
            // publishes.
            oRegion.RegionEventAggregator.GetEvent<UpdateCustomToolstripButtonsEvent>().Publish(oUpdate);
            Assert.False(oCAD.Enabled);
            // The added line carries drawing data, a PrimeContainerList holding one empty
            // PrimeContainer that is turned into a stream by PrimeConverter; with this one line
            // selected, CAD comes back on.
            oUpdate.SelectedLIMs.Add(new clsLineItemMaster(1) { SerializedDrawingPrimes = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertPrimeToStream(new ZALDETIA.Controls.RenderControl.Primes.PrimeContainerList { new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer() }) });
            oRegion.RegionEventAggregator.GetEvent<UpdateCustomToolstripButtonsEvent>().Publish(oUpdate);
            Assert.True(oCAD.Enabled);
        }

        /// <summary>
        /// A bare IModuleInitializationInfo that lets the module be initialized without the
        /// bootstrapper; each instance makes its own region and global EventAggregator, so the test
        /// publishes straight to the module it built.
        /// </summary>
        private class InitializationInfo : IModuleInitializationInfo
        {
            public object ModuleInitializationArgs { get; set; }
            public IEventAggregator RegionEventAggregator { get; } = new EventAggregator();
            public IEventAggregator GlobalEventAggregator { get; } = new EventAggregator();
        }

        [Fact]
        public void APDFExportStartedWhileAnotherRunsIsTakenToo()
        {
            var oModule = new TorraTo.MasterControlQuoteToolstrip.MasterControlQuoteToolstripModule();
            // The application object is given an AppConfig here, unlike in the region test above.
            var oParameters = new CustomToolStripParameters { AppObject = new clsApplicationObject { AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() } };
            var oInfo = new InitializationInfo { ModuleInitializationArgs = oParameters };
            oModule.Initialize(oInfo);
            // A button update and a toolstrip event are sent first, each with a new quote and no
            // selected lines, before the export item is looked up.
            oInfo.RegionEventAggregator.GetEvent<UpdateCustomToolstripButtonsEvent>().Publish(new UpdateCustomToolstripButtonsEventParameters { Quote = new clsQuotation(), SelectedLIMs = new List<clsLineItemMaster>(), AppObject = oParameters.AppObject });
            oInfo.RegionEventAggregator.GetEvent<CustomToolstripEvent>().Publish(new CustomToolstripEventParameters { Quote = new clsQuotation(), SelectedLIMs = new List<clsLineItemMaster>() });
            var oPDF = ((ToolStripSplitButton)oParameters.CustomToolstrip.Items["CAD"]).DropDownItems["ExportPDF"];
            // A new Guid names the output file, so repeated or parallel runs never pick the same
            // path.
            string sFile = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid() + ".pdf");
            // all starts as null so that the lambda on the next line can call itself; it yields
            // every descendant control, depth first, of the form it is given.
            Func<Control, IEnumerable<Control>> all = null;
            all = c => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(all(x)));

            // The event gates the first export: its DoWork waits on it until Set below, and the
            // using block disposes it afterwards.
            using (var oRelease = new System.Threading.ManualResetEventSlim())
            {
                // A first export, of no file, is held running.
                var oWorker = (System.ComponentModel.BackgroundWorker)oModule.View.GetType().GetField("m_oBackGroundWorker", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(oModule.View);
                oWorker.DoWork += (s, e) => oRelease.Wait();
                // The first run's argument array holds an empty string, an empty list, another
                // empty string and false.
                oWorker.RunWorkerAsync(new object[] { string.Empty, new List<clsLineItemMaster>(), string.Empty, false });

                // The file is named in the save dialog and saved.
                Exception oError = Record.Exception(() => MessageBoxCloser.Answer(() => oPDF.PerformClick(), f =>
                {
                    // The file name box is taken as the only control whose exact type is ComboBox
                    // and whose style is DropDown; Single throws if the dialog holds none or more
                    // than one.
                    all(f).OfType<ComboBox>().Single(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown).Text = sFile;
                    // Clicking Save in the same dialog ends it, and the delegate answers OK for
                    // it.
                    all(f).OfType<Button>().Single(b => b.Text == "Save").PerformClick();
                    return DialogResult.OK;
                }));

                // The first worker is released before the assertion, so it is not left blocked
                // when the assertion fails.
                oRelease.Set();
                // A null here means the second export, started while the first was still running,
                // raised nothing.
                Assert.Null(oError);
            }
        }

        [Fact]
        public void TheModuleRefusesMissingParametersAndAMissingApplicationObject()
        {
            var oBootstrapper = new CustomBootstrapper();
            oBootstrapper.Initialize();
            // Null parameters and parameters without an AppObject are refused with different
            // messages, and both come as a plain Exception, since Assert.Throws matches the exact
            // type.
            Assert.Equal("The custom toolstrip parameters cannot be null.",
                Assert.Throws<Exception>(() => oBootstrapper.LoadCustomRegion(new Panel(), "MasterControlQuoteToolstrip", null)).Message);
            Assert.Equal("The custom toolstrip parameter Application Object cannot be null.",
                Assert.Throws<Exception>(() => oBootstrapper.LoadCustomRegion(new Panel(), "MasterControlQuoteToolstrip", new CustomToolStripParameters())).Message);
        }
    }
}
