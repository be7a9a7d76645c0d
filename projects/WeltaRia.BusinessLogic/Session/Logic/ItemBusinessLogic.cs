using System;
using System.Collections;
using System.Collections.Generic;
using TormeVex;
using WeltaRia.Data;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The business logic of a configuration's product tree and product selection questions.</summary>
    public partial class ItemBusinessLogic
    {
        public ItemBusinessLogic(MultiBrandDataAccess allDataAccess, ParadigmPlusAppConfig appConfig, clsApplicationObject applicationObject = null)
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

        /// <summary>
        /// The product tree under the token node of that name: each product selection brand's tree
        /// (the brand given alone, 0 for all), its window sets loaded and its empty nodes pruned as
        /// asked, limited to the window sets listed (null: all). Nothing in the tree shows what the
        /// two flags beside the list and the trim flag change; they are not read.
        /// </summary>
        public TreeNodeList GetProductTree(string token, bool loadWindowsetsIntoTree, bool pruneTreeNodesWithoutWindowsets, bool flag,
            List<int> restrictToWindowsets, bool otherFlag, bool trim, int brandID)
        {
            var tree = new TreeNodeList();
            foreach (var dataAccess in AllDataAccess.ProductSelectionBrands)
            {
                if (brandID != 0 && dataAccess.CurrentBrandID != brandID)
                {
                    continue;
                }
                tree.AddRange(dataAccess.BuildProductTreeList(loadWindowsetsIntoTree, dataAccess.GetTokenNodeID(token),
                    pruneTreeNodesWithoutWindowsets, restrictToWindowsets));
            }
            return tree;
        }

        /// <summary>
        /// The brand's product tree under the token node with the window sets the stacking
        /// inclusion filters allow (the data access prunes the nodes left without one). The state,
        /// null at every call, is not read.
        /// </summary>
        public static TreeNodeList GetProductTreeFromInclusionFilters(IDataAccess dataAccess, StackingInclusionFilterList filters,
            bool loadWindowsetsIntoTree, int tokenID, object state)
        {
            return ((IAppDataAccess)dataAccess).BuildProductTreeList(loadWindowsetsIntoTree, tokenID, filters);
        }

        /// <summary>
        /// The product selection section of a chosen window set: its visible layout questions, each
        /// for the window set, in its brand.
        /// </summary>
        public QuestionSectionInformation ConstructProductSelectionSectionForWindowSet(ProductTreeInfo productTree, AWindowset windowset,
            AWindowGroup windowGroup, MultiBrandDataAccess allDataAccess, AddFormBusinessLogic addFormBusinessLogic,
            CurrentConfiguratorState currentConfiguratorState, BusinessLogicLayoutQuestions businessLogicLayoutQuestions,
            NumericDisplayParameters numericDisplayParameters)
        {
            var section = new QuestionSectionInformation { SubQuestions = new List<QuestionInformation>() };
            AddLayoutQuestions(section, windowset);
            return section;
        }

        /// <summary>A window set's visible layout questions, each for the window set, in its brand.</summary>
        private static void AddLayoutQuestions(QuestionSectionInformation section, AWindowset windowset)
        {
            var brandID = windowset.DataAccess == null ? 0 : windowset.DataAccess.CurrentBrandID;
            foreach (Question question in windowset.LayoutQuestions)
            {
                if (!question.Visible)
                {
                    continue;
                }
                section.SubQuestions.Add(new QuestionInformation
                {
                    QuestionClass = QuestionClass.LayoutQuestion,
                    Question = question,
                    UniqueIdentifier = question.QuestionID,
                    QuestionText = question.DisplayName,
                    QuestionType = question.QuestionType,
                    BrandID = brandID,
                    UnitIDs = new List<Guid> { windowset.ID },
                });
            }
        }
    }
}
