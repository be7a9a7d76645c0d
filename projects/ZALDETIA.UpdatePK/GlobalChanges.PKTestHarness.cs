using System;
using TormeVex.Quotation;

namespace ZALDETIA.GlobalChanges
{
    /// <summary>Where a global change runs from: on its own (the global change windows) or on the new items of an edit.</summary>
    public enum GlobalChangesContext
    {
        StandAlone,
        NewItems
    }

    public partial class GCNewWorkFlow
    {
        /// <summary>Where the workflow runs from; the test harness sets it for an edit's new items.</summary>
        public GlobalChangesContext GlobalChangesContext { get; set; }

        /// <summary>How the test harness makes a configurator for a line (line, product change): the global changes after an edit run through it.</summary>
        public Func<clsLineItemMaster, bool, WeltaRia.IConfigurator> CreateConfiguratorFromTestHarness { get; set; }
    }
}
