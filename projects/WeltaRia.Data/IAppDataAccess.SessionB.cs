using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>The product tree and stacking inclusions the session's item and stacking logic read; LocalDataAccess and RemoteDataAccess hold them.</summary>
    public partial interface IAppDataAccess
    {
        /// <summary>The brand's product tree under a token node, limited to the window sets listed (null: all).</summary>
        TreeNodeList BuildProductTreeList(bool loadWindowsetsIntoTree, int tokenID, bool pruneTreeNodesWithoutWindowsets, List<int> restrictToWindowSetIDs);

        /// <summary>The brand's product tree with the window sets the stacking inclusion filters allow.</summary>
        TreeNodeList BuildProductTreeList(bool loadWindowsetsIntoTree, int tokenID, StackingInclusionFilterList filters);

        /// <summary>The IDs of the window sets the stacking inclusion filters allow.</summary>
        List<int> GetIncludes(StackingInclusionFilterList filters);
    }
}
