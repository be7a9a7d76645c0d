/*
 * Eight offset categories; UNDEFINED is 7, so a default value reads DLO.
 */
namespace WeltaRiaEditor
{
    public enum DrawingOffsetTypeCatagories
    {
        DLO,
        DLOOffset,
        Detail,
        FrameToSlab,
        Glass,
        GlassOffset,
        Prefit,
        UNDEFINED
    }
}
