/*
 * Helpers on the static data-access class. One reads the whole Tree table into memory and walks a
 * windowset's parent chain to fill its parent IDs and token ID. Several send PK cache diagnostics
 * to TraceTool, but only when the matching config flags are set. One prunes a node tree
 * recursively down to wanted IDs, and one prepares a command with WSID and orientation parameters.
 * The methods share no state, and SetWindowsetParentTreeInfo needs an open connection.
 */
namespace WeltaRia.Data
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Data;
    using System.Text;
    using System.Linq;
    using System.Data.Common;

    using WeltaRia;
    using TormeVex;
    using System.Collections.Concurrent;

    internal partial class DataAccessStatic
    {
        internal static void SetWindowsetParentTreeInfo(AWindowset windowset, DataProviderType? providerType, DBSchemaVersions schemaVersion, IDbConnection connection)
        {
            // The TokenNodeID column is selected only from schema Version4 on; before that every
            // token ID reads as 0.
            var isV4SchemaOrGreater = schemaVersion >= DBSchemaVersions.Version4;
            var tokenNodeIDColumn = isV4SchemaOrGreater ? ", TokenNodeID" : "";

            //get treeparents
            var sql = new StringBuilder();
            sql.Append($"select ID, Parent{tokenNodeIDColumn}")
                .Append(" from Tree")
                .AppendWithNoLock(providerType);

            // Each entry holds the node's Parent in Item1 and its TokenNodeID in Item2, with a
            // null token read as 0.
            var tree = new Dictionary<int, Tuple<int, int>>(); //ID, tree item
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = sql.ToString();
                using (var dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        var tokenNodeID = isV4SchemaOrGreater && !dr.IsDBNull(2) ? dr.GetInt32(2) : 0;
                        // Add throws if the Tree table returns the same ID twice.
                        tree.Add(dr.GetInt32(0), new Tuple<int, int>(dr.GetInt32(1), tokenNodeID));
                    }
                }
            }

            //from the windowset's treeID, get parents until the root node (ie 0)
            var treeID = windowset.TreeID;
            var tokenID = 0;
            var parents = new List<int>(8);

            // The walk ends at the root (an ID of 0 or less) or at an ID already visited, so a
            // parent cycle cannot loop forever. For example, node 5 with parent 3 and root parent
            // 0 gives [5, 3], and a cycle 5→3→5 also stops with [5, 3].
            while (treeID > 0 && !parents.Contains(treeID))
            {
                parents.Add(treeID);

                Tuple<int, int> treeItem;
                // An ID that is not in Tree is still recorded as a parent but ends the walk.
                if (!tree.TryGetValue(treeID, out treeItem))
                    break;

                // Only the first nonzero TokenNodeID is kept, so the token of the nearest node
                // wins, starting at the windowset's own node.
                if (tokenID == 0)
                    tokenID = treeItem.Item2;

                treeID = treeItem.Item1;
            }

            windowset.TreeParentIDs = parents.ToArray();
            windowset.TokenID = tokenID;
        }

        internal static void WritePKCacheError(PKDLLInfoByVersion pkData, Exception error, ParadigmPlusAppConfig configs)
        {
            // A null config turns this logging off.
            if (configs != null && configs.LogPKCacheLoadingErrors)
            {
                TraceTool.TTrace.Error.Send(pkData.BaseDLLName, error.Message + Environment.NewLine + error.Source + Environment.NewLine + error.StackTrace);
            }
        }

        internal static void LogPKCacheHitOrMiss(PKDLLTypes dllType, string dllID, bool cacheHit, object cachedObj, ParadigmPlusAppConfig config, bool creatingPKCache, int brandID, List<PKDLLTypes> pkCacheExclusions)
        {
            // -1 means no MRU number, and that part is then left out of the logged text.
            LogPKCacheHitOrMiss(dllType, dllID, cacheHit, cachedObj, config, creatingPKCache, brandID, pkCacheExclusions, -1);
        }

        internal static void LogPKCacheHitOrMiss(PKDLLTypes dllType, string dllID, bool cacheHit, object cachedObj, ParadigmPlusAppConfig config, bool creatingPKCache, int brandID, List<PKDLLTypes> pkCacheExclusions, int mruNumber)
        {
            // Nothing is logged while the cache is being created.
            if (!creatingPKCache)
            {
                // LogPKCacheUsage is tested as bit flags, so hits and misses can be turned on
                // separately.
                if (cacheHit && (config.LogPKCacheUsage & LogDLLCacheUsage.LogHits) == LogDLLCacheUsage.LogHits)
                {
                    string text;
                    // The label is the cached object's assembly file name, or "Brand" plus the
                    // brand ID when there is no object.
                    if (cachedObj != null)
                        text = Path.GetFileName(cachedObj.GetType().Assembly.Location);
                    else
                        text = "Brand" + brandID;

                    text = text + "; ID/Class=" + dllID;

                    if (mruNumber != -1)
                        text = text + "; New MRUNumber=" + mruNumber;

                    TraceTool.TTrace.Debug.Send("PKCacheHit: " + dllType, text);
                }
                else if (!cacheHit && (config.LogPKCacheUsage & LogDLLCacheUsage.LogMisses) == LogDLLCacheUsage.LogMisses && !pkCacheExclusions.Contains(dllType))
                {
                    // Misses are logged as warnings, except for DLL types in the exclusion list,
                    // which must not be null when a miss is logged.
                    string text;
                    if (cachedObj != null)
                        text = Path.GetFileName(cachedObj.GetType().Assembly.Location);
                    else
                        text = "Brand" + brandID;

                    text = text + "; ID/Class=" + dllID;

                    TraceTool.TTrace.Warning.Send("PKCacheMiss: " + dllType, text);
                }
            }
        }

        internal static void LogPKCacheClassAdd(PKDLLTypes dllType, string dllID, object cachedObj, ParadigmPlusAppConfig config, int brandID, int mruNumber)
        {
            if ((config.LogPKCacheUsage & LogDLLCacheUsage.LogClassAdds) == LogDLLCacheUsage.LogClassAdds)
            {
                string text;
                if (cachedObj != null)
                    text = Path.GetFileName(cachedObj.GetType().Assembly.Location);
                else
                    text = "Brand" + brandID;

                text = text + "; ID/Class=" + dllID;

                if (mruNumber != -1)
                    text = text + "; MRUNumber=" + mruNumber;

                TraceTool.TTrace.Debug.Send("ClassAddedToCache: " + dllType, text);
            }
        }

        internal static void TrimTree(IList tree, HashSet<int> includedTreeIDs)
        {
            TrimTree(tree, includedTreeIDs, null);
        }

        internal static void TrimTree(IList tree, HashSet<int> includedTreeIDs, HashSet<int> skipTreeIDs)
        {
            // The loop runs backwards so that RemoveAt does not shift items that are still to be
            // visited.
            for (int i = tree.Count - 1; i >= 0; i--)
            {

                NormalTreeNode treeNode = ((NormalTreeNode)(tree[i]));
                // A skipped ID keeps its node and its whole subtree untouched.
                if (skipTreeIDs != null && skipTreeIDs.Contains(((TreeNode)(treeNode)).ID))
                    continue;

                // Children are trimmed first, so a node whose children were all removed can itself
                // be removed in the same pass.
                if (treeNode.Children != null)
                    TrimTree(treeNode.Children, includedTreeIDs, skipTreeIDs);

                if (!includedTreeIDs.Contains(((TreeNode)(treeNode)).ID))
                {
                    // A node outside the included set stays while it still has children, because
                    // it is an ancestor of a kept node. For example, an excluded folder that holds
                    // included node 7 is kept.
                    if (treeNode.Children == null || treeNode.Children.Count == 0)
                        tree.RemoveAt(i);
                }
            }
        }

        internal static void SetupCommandForExtensibleMullOptions(IDbCommand mySqlCommand, IDbConnection PPlusConnection
            , int WSID, MullOrientations type)
        {
            // CommandText is not set here. The caller supplies SQL that uses @WSID and
            // @Orientation.
            mySqlCommand.Connection = PPlusConnection;
            mySqlCommand.CommandType = CommandType.Text;
            // The timeout is 900 seconds, which is 15 minutes.
            mySqlCommand.CommandTimeout = 900;

            IDbDataParameter parameter = mySqlCommand.CreateParameter();
            parameter.ParameterName = "@WSID";
            parameter.DbType = System.Data.DbType.Int32;
            parameter.Value = WSID;
            mySqlCommand.Parameters.Add(parameter);

            parameter = mySqlCommand.CreateParameter();
            parameter.ParameterName = "@Orientation";
            parameter.DbType = System.Data.DbType.Int32;
            // The enum is converted to int to match the Int32 parameter type.
            parameter.Value = Convert.ToInt32(type);
            mySqlCommand.Parameters.Add(parameter);
        }
    }
}
