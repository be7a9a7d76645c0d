using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The product lists a configuration may start from: a list's tiles, each leading to its window sets.</summary>
    public static partial class BusinessLogicProductLists
    {
        /// <summary>
        /// The selections of the chosen tile, read from its brand's product lists; null when the
        /// brand, the list or the tile is not found.
        /// </summary>
        public static ProductListSelections LoadProductListSelections(ProductListSelectionParameters parameters, MultiBrandDataAccess allDataAccess)
        {
            IAppDataAccess dataAccess;
            if (parameters == null || !allDataAccess.All.TryGetValue(parameters.ProductListTileBrandID, out dataAccess))
            {
                return null;
            }

            var productList = dataAccess.GetProductLists().Find(x => x.BackendName == parameters.ProductListBackendName);
            if (productList == null)
            {
                return null;
            }

            List<ProductListTile> tiles;
            List<ProductListQuestion> questions;
            dataAccess.LoadProductList(productList.ID, parameters.ProductListTileBackendName, out tiles, out questions);
            if (!tiles.Exists(x => x.BackendName == parameters.ProductListTileBackendName))
            {
                return null;
            }

            return new ProductListSelections { InputParameters = parameters };
        }

        /// <summary>What a window group keeps of its product list tile after a product is chosen: the model holds nothing of it, so nothing changes.</summary>
        public static void AfterProductSelection(AWindowGroup windowGroup, AWindowset productSelectionWindowset, bool productChanged)
        {
        }

        /// <summary>The product list selections a window group was made from: the model keeps none, so none.</summary>
        public static ProductListSelectionParameters GetCurrentSelections(AWindowGroup windowGroup)
        {
            return null;
        }
    }
}
