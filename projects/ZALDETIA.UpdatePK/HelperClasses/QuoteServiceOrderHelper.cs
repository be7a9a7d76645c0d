using System.Collections.Generic;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.HelperClasses
{
    /// <summary>What the client does to a quote before its service orders or copies are made from it (BrataTec, ParadigmPlus).</summary>
    public static class QuoteServiceOrderHelper
    {
        /// <summary>Limits the quote's lines to the brands the user may use (none, null, when the user has access to every brand: the configurator then loads them all).</summary>
        public static void ApplyBrandFiltering(clsApplicationObject appObject, clsQuotation quote)
        {
            appObject.LocalDataAccess.GetUserBrandAccess(appObject.User.UserID, out bool hasAllBrandAccess, out List<int> brandsAllowed);
            quote.BrandsAllowed = hasAllBrandAccess ? null : brandsAllowed;
        }

        /// <summary>The copied template is saved as a template child quote.</summary>
        public static void BeforeTemplateOptionSave(clsQuotation template, WeltaRia.ProgrammingPoints.AProgrammingPoints programmingPoints)
        {
            template.ChildType = ChildQuoteTypes.Template;
        }
    }
}
