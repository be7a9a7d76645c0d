using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary> 
    /// Parameters that are passed to the programming points.
    /// </summary>
    public class AfterSetupChargesCalculatedInfo : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// Construct a parameter object that carries all the settings 
        /// that have been defined so far.
        /// </summary>
        /// <param name="appObject">The application object.</param>
        /// <param name="quote">The quote that has been created.</param>
        public AfterSetupChargesCalculatedInfo(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }
}
