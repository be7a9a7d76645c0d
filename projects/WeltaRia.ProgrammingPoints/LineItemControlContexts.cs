// Written from 078's line item container bottom module (in no part): the context the line item
// control's custom region is shown in. 078 only hands it on; no part names a context.
namespace WeltaRia.ProgrammingPoints.LineItemControlSettings
{
    public enum LineItemControlContexts
    {
    }
}
