using System.ComponentModel;

namespace ZALDETIA.ZalnoTix.DrawingDiscovery.UI
{
    /// <summary>
    /// This control facilitates the viewing and editing of drawing offsets.
    /// </summary>
    public class GC_DrawingOffsetListingControl : ABindableControl<BindingList<ADrawingOffset>>
    {
    }
}
