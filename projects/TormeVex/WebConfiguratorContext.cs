/*
 * Enumerates configurator contexts, numbered from 0 in declaration order, with Unknown as the
 * default value. NotSet, eNone and None are three distinct values. Inserting or reordering members
 * changes the number of every later member, which matters wherever these values are stored or
 * compared as integers.
 */
namespace TormeVex
{
    /// <summary>The web page a configurator runs in; Unknown for the desktop program.</summary>
    public enum WebConfiguratorContext
    {
        Unknown,
        NotSet,
        e5SeriesPartConfigurator,
        eAutomationPartConfigurator,
        eModelConstruction,
        eNone,
        Inspire,
        Vendo,
        WebDealerEntry,
        None,
        WebQuoting,
        ProductSelection,
        Touch,
        TouchBraberenNomenclatureWebInterface,
        WebConfigurator,
        CCW,
        DesignPointEngineBasedConfigurator,
        ImportUnit,
        SecondMeasure,
        TabletBrabeRen,
        TouchQuoteForWindows,
        View,
        WebApi,
        WebBrabeRen,
        ViewerPKIQ,
        ParadigmKnowledgebook,
        WindowView,
    }
}
