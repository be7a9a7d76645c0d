using System;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using WeltaRia.ProgrammingPoints.LineItemControlSettings;
using ZALDETIA.CustomUIFramework.Events;

// Written from TorraTo's line item container bottom module (no project holds it): the line item control's
// custom region, LineItemContainerBottom in GarvaFen's bootstrapper. No project loads that region.
namespace ZALDETIA.Controls.LineItemControl.CustomUI
{
    /// <summary>What the line item control hands its custom region's modules; AppObject is the client's clsApplicationObject.</summary>
    public class LIMCCustomRegionInitParameters
    {
        public object AppObject { get; set; }
        public AProgrammingPoints ProgrammingPoints { get; set; }
        public clsQuotation Quote { get; set; }
        public LineItemControlContexts Context { get; set; }
    }

    /// <summary>A line item master was added to the control (its ID).</summary>
    public class AddLIMCustomRegionEvent : CustomUIEvent<Guid> { }

    /// <summary>A line item master was shown again (its ID).</summary>
    public class RefreshLIMCustomRegionEvent : CustomUIEvent<Guid> { }

    /// <summary>A line item master was deleted from the control (its ID).</summary>
    public class DeleteLIMCustomRegionEvent : CustomUIEvent<Guid> { }

    /// <summary>All the control's lines were shown again.</summary>
    public class RefreshAllLinesCustomRegionEvent : CustomUIEvent<object> { }

    /// <summary>The control's lines were all cleared.</summary>
    public class ClearAllItemsCustomRegionEvent : CustomUIEvent<object> { }
}
