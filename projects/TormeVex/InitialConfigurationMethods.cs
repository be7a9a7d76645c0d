/*
 * Explicit values mostly step by five, with FeatureSearch = 11 placed beside ProductSearch = 10.
 * The unnumbered members after BuildMore = 40 take 41 (None) through 49 (DO_NOT_REBUILD_SCREENS).
 */
namespace TormeVex
{
    // Public Enumerations (1) 
    #region Public Enumerations
    public enum InitialConfigurationMethods
    {
        NotSet = 0

        , ProductSelection = 5
        , ProductSearch = 10
        , FeatureSearch = 11
        , QuickCode = 15
        , StockUnit = 20
        , Part = 25
        , GuidedProductSelection = 30
        , Favorite = 35
        , BuildMore = 40,
        None,
        Unknown,
        ChosenComponentsProduct,
        Default,
        Direct,
        ChangedProduct,
        PreviousRestore,
        Use1to1Ratio,
        DO_NOT_REBUILD_SCREENS,
    };
    #endregion
}
