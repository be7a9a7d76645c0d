/*
 * Names the kinds a limitation or limitation value can be; with no explicit numbers, each member's
 * value follows its order, accessory being 0.
 */
namespace WeltaRia
{
    /// <summary>The kinds of limitation value.</summary>
    public enum LimitationTypes
    {
        accessory,
        Information,
        NumericMinMax,
        Window,
        ManualDrawing,
        NeutralPost,
        None,
        WindowSet,
        Configurator,
        Unit,
        Configuration,
        InformationalMessage,
        UserRestriction,
    }
}
