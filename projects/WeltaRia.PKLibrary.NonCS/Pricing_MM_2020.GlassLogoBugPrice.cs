/*
 * Prices the glass logo or bug option. The current back-end answer to the Glass "Logo / Bug"
 * question decides whether the glass window's pricing attributes are looked up; otherwise the
 * price is zero.
 */
using WeltaRia.AdminInterface;
using WeltaRia.DataAccessInterface;
using WeltaRia.ReportProcess;
using WeltaRia.UserInformation;
using WeltaRia.ObjectManager;
using WeltaRia.Library;
using WeltaRia.VSAInformation;
using CxSOAPImport;
using CxSOAPImportServer;
using OleDbAdapter;
namespace WeltaRia.PKLibrary
{
	public partial class Pricing_MM_2020 : VSAPKLibrary
    {
        #region GlassLogoBugPriceType
        private float GlassLogoBugPrice(VSACommon oCommon, Window oGlassSU)
        {
            int iIndex;
            Window oWindow;
            float GLogoBugPrice = 0;
            iIndex = 7;
            Window oUninstallPanel = oGlassSU;
            while (oUninstallPanel.ParentWindow != null)
            {
                oUninstallPanel = (Window)oUninstallPanel.ParentWindow;
            }
            string sMessage = "";
            string sGlassBugLogo = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Logo / Bug", false, ref sMessage);

            // A null, empty or "Standard" answer leaves the price at 0, and any other answer
            // triggers the lookup.
            if (sGlassBugLogo != "Standard" && !string.IsNullOrEmpty(sGlassBugLogo))
            {
                // The lookup uses the fixed keys "Yes", "49", "-", "-" with the index 7 set above.
                GLogoBugPrice = oGlassSU.LookupPricingAttr("Yes", "49", "-", "-", iIndex);
            }
            return GLogoBugPrice;
        }
        #endregion
    }
}
