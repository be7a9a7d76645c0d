/*
 * Fixes the bindable control's DataContext type to DrawingOffsetGroup, giving
 * DrawingOffsetGroupControl a non-generic base class.
 */
namespace WeltaRiaEditor.DrawingDiscovery.UI
{
    public class GC_DrawingOffsetGroupControl : ABindableControl<DrawingOffsetGroup>
    {
        public GC_DrawingOffsetGroupControl()
        {
        }
    }
}
