namespace WeltaRia.Data
{
    public partial interface IAppDataAccess
    {
        /// <summary>The ID of the product tree's token node of that name.</summary>
        int GetTokenNodeID(string tokenNodeName);

        /// <summary>A new, empty window group of the current brand, set up on this data access.</summary>
        object GetWindowGroupStandardObject();
    }
}
