// Written from TorraTo's line item container bottom module: the context the line item
// control's custom region is shown in. TorraTo only hands it on; nothing names a context.
namespace WeltaRia.ProgrammingPoints.LineItemControlSettings
{
    public enum LineItemControlContexts
    {
    }
}
