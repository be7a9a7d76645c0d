namespace WeltaRia.Data
{
    /// <summary>What the session's add form logic loads; LocalDataAccess and RemoteDataAccess hold them.</summary>
    public partial interface IAppDataAccess
    {
        /// <summary>The brand's window set of that ID, ready to configure (an AWindowset).</summary>
        object GetWindowSet(int WSID, bool checkProductFilters);

        /// <summary>The window sets a product tree node offers, with their images.</summary>
        WindowSetImagesList GetWindowSetImages(int TreeID);

        /// <summary>The window sets a product tree node offers that the stacking inclusion filters allow.</summary>
        WindowSetImagesList GetWindowSetImages(int treeID, StackingInclusionFilterList filters);

        /// <summary>The saved text of a quick code (a fully configured window group for such codes).</summary>
        string GetQuickCodeXML(QuickCode code);
    }
}
