/*
 * Static data-access helpers that read the Tree table to fill a windowset's ancestor chain and
 * token node, write trace messages for cache errors, hits, misses and additions, prune a node list
 * in place, and bind two integer parameters onto a command. The tree helper runs one query over
 * the whole Tree table, builds an in-memory ID map, then walks parents upward from the windowset's
 * TreeID. The cache-usage loggers write only when the matching flag is set in the config's
 * LogPKCacheUsage, and all three build their message the same way. The methods share no state and
 * each works only on its arguments.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Collections;
using System.Collections.Generic;
using System.Resources;
using TormeVex;
using WeltaRia;
using System.Text;
using Microsoft.SqlServer.Server;
using System.IO;
using LogPKCacheOptions = WeltaRia.PKCacheLogLevels;


namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        #region Set Tree Info
        /// <summary>
        /// Runs the query on the given connection, which must already be open for ExecuteReader to
        /// succeed. The command and reader are disposed before the windowset is changed.
        /// </summary>
        internal static void SetWindowsetParentTreeInfo(WeltaRia.AWindowset windowset, Nullable<DataProviderType> providerType, DBSchemaVersions schemaVersion, IDbConnection connection)
        {
            // Only schemas from V4 on have a TokenNodeID column, so column 2 is selected and read
            // only when this is true.
            bool v4 = schemaVersion >= DBSchemaVersions.V4;


            #region "Build Query"
            var sb = new StringBuilder();
            sb.Append("select ID, " + "Parent");
            if (v4)
            {
                sb.Append(", TokenNodeID");

            }
            sb.Append(" from Tree").AppendWithNoLock(providerType);
            #endregion

            #region "Execute Query"
            // Maps each tree ID to (parent ID, token node ID). Add throws if the query returns the
            // same ID twice.
            Dictionary<int, Tuple<int, int>> treeIDAndParents = new Dictionary<int, Tuple<int, int>>();
            using (System.Data.IDbCommand parentsCommand = connection.CreateCommand())
            {
                parentsCommand.CommandText = sb.ToString();

                using (IDataReader reader = parentsCommand.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // A null or absent TokenNodeID becomes 0, which the walk below reads as
                        // "no token yet". Parent (column 1) is read with GetInt32, so it must not
                        // be null.
                        int rowTokenNodeID = v4 && !reader.IsDBNull(2) ? reader.GetInt32(2) : 0;
                        treeIDAndParents.Add(reader.GetInt32(0), new Tuple<int, int>(reader.GetInt32(1), rowTokenNodeID));
                    }
                }
            }
            #endregion

            #region Set Parents and Token ID
            int treeID = windowset.TreeID;
            int tokenNodeID = 0;
            // Collects the chain upward, starting with the windowset's own node.
            List<int> parentIDs = new List<int>(8);

            // Stops at a non-positive ID, on a cycle (an ID already visited), or at an ID missing
            // from the map; a missing ID is still added before the break. Example: TreeID 7 with
            // 7→(3,0), 3→(1,12), 1→(0,5) gives TreeParentIDs [7,3,1] and TokenID 12.
            while (treeID > 0 && !parentIDs.Contains(treeID))
            {
                parentIDs.Add(treeID);

                Tuple<int, int> parentAndTokenNode;
                if (!treeIDAndParents.TryGetValue(treeID, out parentAndTokenNode))
                    break;

                //Get the first not null token, because that will be the token for the navagation
                if (tokenNodeID == 0)
                    tokenNodeID = parentAndTokenNode.Item2;

                treeID = parentAndTokenNode.Item1;
            }

            windowset.TreeParentIDs = parentIDs.ToArray();
            windowset.TokenID = tokenNodeID;
            #endregion
        }
        #endregion

        #region PKCache
        /// <summary>
        /// Sends the message, source and stack trace under the DLL base name only when configs is
        /// non-null and LogPKCacheLoadingErrors is set; otherwise the error is dropped.
        /// </summary>
        internal static void WritePKCacheError(PKDLLInfoByVersion pkData, Exception error, ParadigmPlusAppConfig configs)
        {
            if (configs != null && configs.LogPKCacheLoadingErrors)
            {
                TraceTool.TTrace.Error.Send(pkData.BaseDLLName, error.Message + Environment.NewLine + error.Source + Environment.NewLine + error.StackTrace);
            }
        }

        /// <summary>
        /// Passes -1 as the MRU number, which the full overload treats as "not given" and leaves
        /// out of the message.
        /// </summary>
        internal static void LogPKCacheHitOrMiss(PKDLLTypes dllType, string dllID, bool cacheHit, object cachedObj, ParadigmPlusAppConfig config, bool creatingPKCache, int brandID, List<PKDLLTypes> pkCacheExclusions)
        {
            LogPKCacheHitOrMiss(dllType, dllID, cacheHit, cachedObj, config, creatingPKCache, brandID, pkCacheExclusions, -1);
        }

        /// <summary>
        /// Does nothing while the cache is being created. A hit is sent as debug and a miss as
        /// warning. Misses for types in pkCacheExclusions are skipped, so that list must be
        /// non-null whenever a miss is logged, and config must always be non-null.
        /// </summary>
        internal static void LogPKCacheHitOrMiss(PKDLLTypes dllType, string dllID, bool cacheHit, object cachedObj, ParadigmPlusAppConfig config, bool creatingPKCache, int brandID, List<PKDLLTypes> pkCacheExclusions, Int32 mruNumber)
        {
            if (!creatingPKCache)
            {
                if (cacheHit)
                {
                    if ((config.LogPKCacheUsage & LogPKCacheOptions.PKCacheHit) == LogPKCacheOptions.PKCacheHit)
                    {
                        string assemblyString;

                        // Names the source by the file name of the cached object's assembly, or by
                        // "Brand" plus brandID when there is no object. For example, brandID 4 and
                        // dllID "X" give "Brand4; ID/Class=X".
                        if (cachedObj != null)
                            assemblyString = Path.GetFileName(cachedObj.GetType().Assembly.Location);
                        else
                            assemblyString = "Brand" + brandID;

                        assemblyString = assemblyString + "; ID/Class=" + dllID;

                        if (mruNumber != -1)
                        {
                            assemblyString = assemblyString + "; New MRUNumber=" + mruNumber;

                        }

                        TraceTool.TTrace.Debug.Send("PKCacheHit: " + dllType.ToString(), assemblyString);
                    }
                }
                else
                {
                    if ((config.LogPKCacheUsage & LogPKCacheOptions.PKCacheMiss) == LogPKCacheOptions.PKCacheMiss)
                    {
                        if (!pkCacheExclusions.Contains(dllType))
                        {
                            string assemblyString;

                            if (cachedObj != null)
                                assemblyString = Path.GetFileName(cachedObj.GetType().Assembly.Location);
                            else
                                assemblyString = "Brand" + brandID;

                            assemblyString = assemblyString + "; ID/Class=" + dllID;

                            TraceTool.TTrace.Warning.Send("PKCacheMiss: " + dllType.ToString(), assemblyString);

                        }
                    }

                }
            }
        }

        /// <summary>
        /// Builds the same message as a cache hit, but labels the number "MRUNumber". It is sent as
        /// debug only when the ClassesAddedToTheCache flag is set, and config must be non-null.
        /// </summary>
        internal static void LogPKCacheClassAdd(PKDLLTypes dllType, string dllID, object cachedObj, ParadigmPlusAppConfig config, int brandID, Int32 mruNumber = -1)
        {
            if ((config.LogPKCacheUsage & LogPKCacheOptions.ClassesAddedToTheCache) == LogPKCacheOptions.ClassesAddedToTheCache)
            {
                string assemblyString;

                if (cachedObj != null)
                    assemblyString = Path.GetFileName(cachedObj.GetType().Assembly.Location);
                else
                    assemblyString = "Brand" + brandID;

                assemblyString = assemblyString + "; ID/Class=" + dllID;

                if (mruNumber != -1)
                {
                    assemblyString = assemblyString + "; MRUNumber=" + mruNumber;

                }

                TraceTool.TTrace.Debug.Send("ClassAddedToCache: " + dllType.ToString(), assemblyString);
            }
        }
        #endregion

        /// <summary>
        /// Uses no skip set, so every node is checked.
        /// </summary>
        internal static void TrimTree(System.Collections.IList tree, HashSet<Int32> includedTreeIDs)
        {
            TrimTree(tree, includedTreeIDs, null);
        }

        /// <summary>
        /// Prunes in place, bottom-up. Children are trimmed first, so a node outside
        /// includedTreeIDs is removed only if it had no children or all of them were removed. A
        /// node whose ID is in skipTreeIDs is kept with its subtree untouched. Looping from the end
        /// keeps indices valid after RemoveAt. Every element must be a NormalTreeNode, or the cast
        /// throws. Example: node 2 (not included) whose only child, leaf 5, is also not included: 5
        /// is removed, then 2 has zero children and is removed.
        /// </summary>
        internal static void TrimTree(System.Collections.IList tree, HashSet<Int32> includedTreeIDs, HashSet<Int32> skipTreeIDs)
        {

            for (int i = tree.Count - 1; i >= 0; i--)
            {
                NormalTreeNode node = (NormalTreeNode)tree[i];
                if (skipTreeIDs == null || !skipTreeIDs.Contains(node.ID))
                {
                    if (node.Children != null)
                    {
                        TrimTree(node.Children, includedTreeIDs, skipTreeIDs);
                    }

                    if (!includedTreeIDs.Contains(node.ID))
                    {
                        if (node.Children == null || node.Children.Count == 0)
                        {
                            tree.RemoveAt(i);
                        }
                    }
                }
            }
        }

        internal static void SetupCommandForExtensibleMullOptions(IDbCommand mySqlCommand, IDbConnection PPlusConnection, Int32 WSID, MullOrientations type)
        {
            mySqlCommand.Connection = PPlusConnection;
            mySqlCommand.CommandType = System.Data.CommandType.Text;
            mySqlCommand.CommandTimeout = 900;
            IDbDataParameter mySqlParam = mySqlCommand.CreateParameter();
            mySqlParam.ParameterName = "@WSID";
            mySqlParam.DbType = DbType.Int32;
            mySqlParam.Value = WSID;
            mySqlCommand.Parameters.Add(mySqlParam);
            mySqlParam = mySqlCommand.CreateParameter();
            mySqlParam.ParameterName = "@Orientation";
            mySqlParam.DbType = DbType.Int32;
            mySqlParam.Value = Convert.ToInt32(type);
            mySqlCommand.Parameters.Add(mySqlParam);
        }
    }
}
