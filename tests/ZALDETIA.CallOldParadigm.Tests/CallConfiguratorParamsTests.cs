using System;

using TormeVex;
using TormeVex.Quotation;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class CallConfiguratorParamsTests
    {
        [Fact]
        public void NewLineRequestReachesTheConfiguratorAndTakesItsLinesBack()
        {
            CallConfiguratorNewParams request = new CallConfiguratorNewParams { QuickCode = "DH3050", WindowSetID = 12 };
            ConfiguratorLineItemMasterParams configurator = new ConfiguratorLineItemMasterParams();

            request.SyncToLineItemMasterParams(configurator);

            Assert.Equal("DH3050", configurator.QuickCode);
            Assert.Equal(12, configurator.WindowSetID);
            Assert.Equal(-1, configurator.AssessmentNomenclatureID);

            LineItemMasterList built = new LineItemMasterList { new clsLineItemMaster(), new clsLineItemMaster() };
            configurator.LineItemMasterList = built;
            configurator.LineItemMaster = built[0];
            request.SyncFromLineItemMasterParams(configurator);

            Assert.Same(built, request.LineItemMasterList);
            Assert.Same(built[0], request.LineItemMaster);
        }

        [Fact]
        public void EditRequestSendsTheSelectedSectionAndTakesExtraLinesAsAdditionalLines()
        {
            Guid section = Guid.NewGuid();
            CallConfiguratorEditParams request = new CallConfiguratorEditParams { ReadOnly = true, SelectedSectionID = section, SelectedSectionName = "Left" };
            ConfiguratorLineItemMasterParams configurator = new ConfiguratorLineItemMasterParams();

            request.SyncToLineItemMasterParams(configurator);

            Assert.True(configurator.ReadOnly);
            Assert.Equal(section, configurator.SelectedSectionID);
            Assert.Equal("Left", configurator.SelectedSectionName);

            LineItemMasterList extra = new LineItemMasterList { new clsLineItemMaster() };
            configurator.LineItemMasterList = extra;
            request.SyncFromLineItemMasterParams(configurator);

            Assert.Same(extra, request.AdditionalLines);
        }
    }
}
