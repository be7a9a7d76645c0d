using System;
using System.Collections;
using System.Collections.Generic;
using TormeVex;
using WeltaRia.Data;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The business logic of a configuration's product tree and product selection questions.</summary>
    public class ItemBusinessLogic
    {
        public ItemBusinessLogic(MultiBrandDataAccess allDataAccess, ParadigmPlusAppConfig appConfig, clsApplicationObject applicationObject)
        {
            AllDataAccess = allDataAccess;
            AppConfig = appConfig;
            ApplicationObject = applicationObject;
        }

        public MultiBrandDataAccess AllDataAccess { get; private set; }
        public ParadigmPlusAppConfig AppConfig { get; private set; }
        public clsApplicationObject ApplicationObject { get; private set; }

        /// <summary>A web client (the web configurator, touch and its nomenclature interface) reads every conditional question, as the web API hands them all on.</summary>
        public static bool ContextUsesWebCpApi(WebConfiguratorContext context)
        {
            return context == WebConfiguratorContext.WebConfigurator || context == WebConfiguratorContext.Touch
                   || context == WebConfiguratorContext.TouchBraberenNomenclatureWebInterface;
        }

        /// <summary>The unique IDs of a product tree's nodes, each node before its children, as a session saves them.</summary>
        public static List<Guid> GetUniqueIdentifiers(ArrayList productTree)
        {
            var ids = new List<Guid>();
            foreach (var node in EnumerateNodes(productTree))
            {
                ids.Add(node.UniqueID);
            }
            return ids;
        }

        /// <summary>Gives a product tree's nodes the unique IDs saved from the same tree, in the same order; nodes past the list keep theirs.</summary>
        public static void SetUniqueIdentifiers(ArrayList productTree, List<Guid> ids)
        {
            var i = 0;
            foreach (var node in EnumerateNodes(productTree))
            {
                if (i >= ids.Count)
                {
                    return;
                }
                node.UniqueID = ids[i++];
            }
        }

        private static IEnumerable<TreeNode> EnumerateNodes(IEnumerable nodes)
        {
            if (nodes == null)
            {
                yield break;
            }

            foreach (TreeNode node in nodes)
            {
                yield return node;
                foreach (var child in EnumerateNodes(node.Children))
                {
                    yield return child;
                }
            }
        }
    }
}
