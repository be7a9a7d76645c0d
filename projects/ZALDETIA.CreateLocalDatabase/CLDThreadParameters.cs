/*
 * Bundles the values handed to one worker run, namely a progress callback, input and output
 * restart table names, a brand index and per-brand publish info, all public fields set through a
 * single constructor.
 */
using ZALDETIA.WebServicesCommon;
using ZALDETIA.WebServices.PKFromConfig;
using ZALDETIA.Configurator;
using ZALDETIA.Toolkits;

namespace ZALDETIA.CreateLocalDatabase
{
    public class CLDThreadParameters
    {
        #region Public Member Variables
        public IASIProgressCallback3 Callback;
        public string InputRestartTableName;
        public string OutputRestartTableName;
        public int BrandIndex;
        public PublishPKInfoByBrand PKInfoByBrand;
        #endregion

        #region Constructors - Destructors
        public CLDThreadParameters(IASIProgressCallback3 Callback, string InputRestartTableName, int BrandIndex,
                                   PublishPKInfoByBrand PKInfoByBrand)
        {
            this.Callback = Callback;
            this.InputRestartTableName = InputRestartTableName;
            // The constructor takes no output table name, so this field stays null until some
            // caller assigns it after construction.
            this.OutputRestartTableName = null;
            this.BrandIndex = BrandIndex;
            this.PKInfoByBrand = PKInfoByBrand;
        }
        #endregion
    }
}
