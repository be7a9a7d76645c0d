/*
 * Every method here forwards its arguments unchanged and in the same order, then appends fixed
 * trailing values, so all behavior lives in the fuller overloads.
 */
using System;
using TormeVex;
using TormeVex.Preferences;
using TormeVex.Quotation;
using WeltaRia;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// The shorter forms in which the CallConfigurator pieces call CallConfigurator's own steps: what a call leaves out is
    /// false (no prices kept, no copy, no forced special order approval) or no preferences.
    /// </summary>
    public partial class CallConfigurator
    {
        public bool UpdatePrice(ref clsLineItemMaster oIM, bool KeepPrices, bool KeepCustomerPrices, bool UseLastestPK, ref string ErrorMessage)
        {
            // ErrorMessage and oIM go through by ref, so a message or replacement instance set by
            // the fuller overload reaches the caller.
            return UpdatePrice(ref oIM, KeepPrices, KeepCustomerPrices, UseLastestPK, ref ErrorMessage, false);
        }

        private void UpdateLIs(clsLineItemMaster oIM, Guid gClientID)
        {
            // Both flags are false, matching what the quick-code and window-set paths pass
            // explicitly.
            UpdateLIs(oIM, gClientID, false, false);
        }

        private void UpdateStateAfterConfigurator(IConfiguratorNoDomain configuratorNoDomain, IConfigurator configurator)
        {
            UpdateStateAfterConfigurator(configuratorNoDomain, configurator, false);
        }

        private void SetLineItemMasterParams(ConfiguratorLineItemMasterParams Params, clsLineItemMaster LineItemMaster, bool UpdatePreferences)
        {
            SetLineItemMasterParams(Params, LineItemMaster, UpdatePreferences, null);
        }

        private void SetLineItemMasterParams(ConfiguratorLineItemMasterParams Params, LineItemMasterList LineItemMasterList, clsLineItemMaster LineItemMaster, bool UpdatePreferences)
        {
            SetLineItemMasterParams(Params, LineItemMasterList, LineItemMaster, UpdatePreferences, null);
        }

        private void SetLineItemMasterParams(ConfiguratorLineItemMasterParams Params, LineItemMasterList LineItemMasterList, clsLineItemMaster LineItemMaster, string QuickCode, string ErrorMessage, bool UpdatePreferences)
        {
            // ErrorMessage is a plain string parameter here, so any message the fuller overload
            // produces cannot reach this method's caller.
            SetLineItemMasterParams(Params, LineItemMasterList, LineItemMaster, QuickCode, ErrorMessage, UpdatePreferences, null);
        }
    }
}
