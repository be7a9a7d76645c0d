using System.Collections;
using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public static partial class ConfigurationSessionHelper
    {
        /// <summary>
        /// The session's full product tree (the brands' trees under the token node, of the brand
        /// given alone, 0 for all), made again
        /// only when there is none yet or the quote's product groups have changed since it was
        /// made; a subconfigurator keeps the tree its main configurator handed it.
        /// </summary>
        public static void MakeFullProductTree(ConfigurationSessionParameters configInfo, ItemBusinessLogic itemBusinessLogic, ConfigurationSessionContexts context,
            int brandID, bool inSubconfigurator, ref ProductTreeInfo fullProductTree, ref int previousQuoteAssociatedProductGroupCount)
        {
            var productGroupCount = configInfo.Quote == null ? 0 : configInfo.Quote.AssociatedProductGroups.Count;
            if (fullProductTree != null && (inSubconfigurator || productGroupCount == previousQuoteAssociatedProductGroupCount))
            {
                return;
            }

            var productTree = itemBusinessLogic.GetProductTree(configInfo.Token, false, false, false, null, false, false, brandID);
            fullProductTree = ProductTreeInfo.CreateForMainConfiguratorDecMode(productTree, null);
            previousQuoteAssociatedProductGroupCount = productGroupCount;
        }

        /// <summary>
        /// Product selection starts on the top question of the tree offered: the tree for
        /// stacking or mulling a subconfigurator was handed, else the brands' full tree. The
        /// assessment, the quick codes flag and the takeoff quantity flag are not read here.
        /// </summary>
        public static void InitializeProductSelection(ConfigurationSessionParameters configInfo, ItemBusinessLogic itemBusinessLogic, ConfigurationSessionContexts context,
            AWindowGroup assessmentWindowGroup, bool quickCodesAvailable, bool useExistingTakeoffQuantity, SubsessionContextInformation subconfiguratorContext,
            out ProductTreeInfo productTreeInfo, out QuestionSectionInformation productSelectionSection)
        {
            productTreeInfo = subconfiguratorContext == null ? null : subconfiguratorContext.ProductTreeForStackingOrMulling;
            if (productTreeInfo == null)
            {
                var previousCount = 0;
                MakeFullProductTree(configInfo, itemBusinessLogic, context, 0, false, ref productTreeInfo, ref previousCount);
            }

            productSelectionSection = BusinessLogicQandA.NewProductSelectionSection();
        }

        /// <summary>
        /// Takes out of the product selection section what the configurator should not offer. No
        /// part names anything to take out, so the section is left as it is.
        /// </summary>
        public static void FilterProductSelectionSection(ConfigurationSessionParameters configInfo, ConfigurationSessionContexts context,
            bool productSelectionIsForChangeWorkflow, CurrentConfiguratorState state, QuestionSectionInformation productSelectionSection,
            NumericDisplayParameters numericDisplayParameters, ProductTreeInfo currentProductTree, List<QuickCode> quickcodesThatSetProperties)
        {
        }

        /// <summary>
        /// The answers of a product selection question: the child nodes of the node it stands for
        /// (of the tree's top for the top question), then the window sets and quick codes offered under that node.
        /// </summary>
        private static void AddProductSelectionAnswerTags(List<AnswerTag> tags, QuestionInformation questionInfo, ConfigurationSessionParameters configInfo,
            ProductTreeInfo currentProductTree)
        {
            var nodes = questionInfo.TreeNode == null ? currentProductTree.ProductTree : questionInfo.TreeNode.Children;
            foreach (TreeNode node in nodes ?? new ArrayList())
            {
                tags.Add(new AnswerTag(null) { TreeNode = node });
            }

            if (questionInfo.TreeNode != null)
            {
                var addForm = new AddFormBusinessLogic(configInfo.AllDataAccess, configInfo.ConfiguratorAppObject, false);
                var nodeData = new TreeNodeData { BrandID = questionInfo.TreeNode.BrandID, ID = questionInfo.TreeNode.ID };
                foreach (var image in addForm.GetProductTreeImagesForTreeNode(nodeData, currentProductTree, currentProductTree.QuickCodes ?? new List<QuickCode>()))
                {
                    tags.Add(new AnswerTag(null) { ProductTreeImageKind = image.Type, ProductTreeImage = image });
                }
            }
        }
    }
}
