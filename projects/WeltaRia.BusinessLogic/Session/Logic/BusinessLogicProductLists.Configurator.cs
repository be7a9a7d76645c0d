using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public static partial class BusinessLogicProductLists
    {
        /// <summary>The product lists of every brand.</summary>
        public static List<ProductListInfo> GetProductLists(MultiBrandDataAccess allDataAccess)
        {
            var lists = new List<ProductListInfo>();
            foreach (IAppDataAccess dataAccess in allDataAccess.All.Values)
            {
                lists.AddRange(dataAccess.GetProductLists());
            }
            return lists;
        }

        /// <summary>
        /// A product list's questions and tiles across brands, filtered by the answers chosen and the search text: plainest
        /// body, as no part shows what a multi-brand question or tile holds (their types have no members): none, and no
        /// chosen answer is invalid.
        /// </summary>
        public static void LoadAndFilterProductList(MultiBrandDataAccess allDataAccess, string productListBackendName, out MultiBrandProductListQuestionList questions,
            out IReadOnlyList<MultiBrandProductListTile> tiles, IReadOnlyList<ProductListSelectedAnswer> selectedAnswers, string searchString, out List<ProductListSelectedAnswer> invalidAnswers)
        {
            questions = new MultiBrandProductListQuestionList();
            tiles = new List<MultiBrandProductListTile>();
            invalidAnswers = new List<ProductListSelectedAnswer>();
        }
    }
}

namespace WeltaRia.BusinessLogic
{
    /// <summary>The questions of a product list across brands (LoadAndFilterProductList).</summary>
    public class MultiBrandProductListQuestionList
    {
    }

    /// <summary>A tile of a product list across brands.</summary>
    public class MultiBrandProductListTile
    {
    }

    /// <summary>An answer chosen on a product list.</summary>
    public class ProductListSelectedAnswer
    {
    }
}
