/*
 * Seven drawing rule kinds numbered 0 to 6; a default value reads DetailDrawing.
 */
namespace WeltaRiaEditor
{
    public enum DrawingRuleTypes
    {
        DetailDrawing,
        GetCalculateDrawingRules,
        GetDetailDrawingRules,
        GetParameterRules,
        SetParameterValue,
        SetParametric,
        ShowDetailDrawing
    }
}
