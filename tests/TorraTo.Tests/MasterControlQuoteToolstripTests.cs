using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GarvaFen;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.BraberenQuoteControls.CustomUI;
using ZALDETIA.CustomUIFramework.Regions;

namespace TorraTo.Tests
{
    /// <summary>The quote toolstrip, as a quote's master control loads its toolstrip region from GarvaFen's custom UI.</summary>
    public class MasterControlQuoteToolstripTests
    {
        [Fact]
        public void TheToolstripRegionHandsBackTheCADButtonWhichTheSelectedLinesEnableAndTheHostDisables()
        {
            var oBootstrapper = new CustomBootstrapper();
            oBootstrapper.Initialize();
            var oParameters = new CustomToolStripParameters { AppObject = new clsApplicationObject() };
            IRegionWrapper oRegion = oBootstrapper.LoadCustomRegion(new Panel(), "MasterControlQuoteToolstrip", oParameters);

            var oCAD = (ToolStripSplitButton)oParameters.CustomToolstrip.Items["CAD"];
            Assert.Equal(new[] { "CustomDXF", "ExportPDF", "ExportPDFWidhBorder" }, oCAD.DropDownItems.Cast<ToolStripItem>().Select(i => i.Name));
            Assert.Equal("Export PDF with Border", oCAD.DropDownItems[2].Text);

            oRegion.RegionEventAggregator.GetEvent<DisableCustomToolstripEvent>().Publish(null);
            Assert.False(oCAD.Enabled);
            // No line selected: the buttons keep their state.
            var oUpdate = new UpdateCustomToolstripButtonsEventParameters { Quote = new clsQuotation(), SelectedLIMs = new List<clsLineItemMaster>(), AppObject = oParameters.AppObject };
            oRegion.RegionEventAggregator.GetEvent<UpdateCustomToolstripButtonsEvent>().Publish(oUpdate);
            Assert.False(oCAD.Enabled);
            oUpdate.SelectedLIMs.Add(new clsLineItemMaster(1) { SerializedDrawingPrimes = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertPrimeToStream(new ZALDETIA.Controls.RenderControl.Primes.PrimeContainerList { new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer() }) });
            oRegion.RegionEventAggregator.GetEvent<UpdateCustomToolstripButtonsEvent>().Publish(oUpdate);
            Assert.True(oCAD.Enabled);
        }

        [Fact]
        public void TheModuleRefusesMissingParametersAndAMissingApplicationObject()
        {
            var oBootstrapper = new CustomBootstrapper();
            oBootstrapper.Initialize();
            Assert.Equal("The custom toolstrip parameters cannot be null.",
                Assert.Throws<Exception>(() => oBootstrapper.LoadCustomRegion(new Panel(), "MasterControlQuoteToolstrip", null)).Message);
            Assert.Equal("The custom toolstrip parameter Application Object cannot be null.",
                Assert.Throws<Exception>(() => oBootstrapper.LoadCustomRegion(new Panel(), "MasterControlQuoteToolstrip", new CustomToolStripParameters())).Message);
        }
    }
}
