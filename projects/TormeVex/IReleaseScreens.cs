/*
 * Describes a screen-release view's state: three filter or name texts, a quote list with its
 * loaded flag, an option number and a category function, plus an Initialize method returning bool.
 */
namespace TormeVex
{
    public interface IReleaseScreens
    {
        string RequireReleaseAllScreensSecurityFilterText { get; set; }
        string ShipDateFilterText { get; set; }
        string QuoteWithReleasableScreensCategoriesName { get; set; }
        bool QuoteListLoaded { get; set; }
        QuoteWithReleasableScreensList QuoteList { get; set; }
        int ReleaseScreensOption { get; set; }
        QuoteWithReleasableScreensCategoryFunction QuoteWithReleasableScreensCategoryFunction { get; set; }

        bool Initialize();
    }
}
