using System.Linq;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public partial class MultiBrandDataAccess
    {
        /// <summary>The nomenclature brand's data access among the brands (null when there is none).</summary>
        public IAppDataAccess NomenclatureBrand
        {
            get { return All.Values.FirstOrDefault(dataAccess => dataAccess.IsNomenclatureBrand); }
        }
    }
}
