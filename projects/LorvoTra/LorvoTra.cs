/*
 * Adds up to two discount entries to the host editor's custom tools menu, chosen by the security
 * rights the current user holds, and opens the matching dialog when an entry is clicked. The menu
 * builder stores the host application object the first time it receives one. Both click handlers
 * read the connection string, user and settings from that stored object, so they rely on the menu
 * having been built first. Each handler opens its dialog modally only when a Braberen connection
 * string is set, and otherwise shows an error box.
 */
using WeltaRiaEditor;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Controls;
using System.Data.SqlClient;
using ObbeLor;
using ObbeLor.Views;

namespace LorvoTra
{
    public class LorvoTra : PKToolsCustomLogic
    {
        /// <summary>
        /// Set from the first non-null AppObject passed to the menu builder and never replaced
        /// after that; the click handlers use it without a null check.
        /// </summary>
        private EditorAppObject m_oAppObject;

        public override List<CustomPKToolMenuOption> GetPKToolCustomMenuOptions(GetCustomPKToolMenuOptionsParameters parameters)
        {
            List<CustomPKToolMenuOption> lstPKToolMenuOptions = new List<CustomPKToolMenuOption>();
            // With no app object supplied, the returned list stays empty, so no entries are added
            // to the menu.
            if (parameters.AppObject != null)
            {
                // Set the application object
                if (this.m_oAppObject == null)
                    m_oAppObject = parameters.AppObject;

                //determine if the current user has been assigned rights for discounts
                if (parameters.AppObject.ValidateUserSecurity(
                    "CNR_ReadOnlyDiscountEditor")==WeltaRiaEditor.UserSecurityAction.Validated ||
                    parameters.AppObject.ValidateUserSecurity(
                    "CNR_AccessToDiscountEditor")==WeltaRiaEditor.UserSecurityAction.Validated)
                    {
                         // Holding either the read-only right or the full editor right is enough
                         // to show this entry; the handler then decides from these same rights
                         // whether the editor opens view-only.
                         lstPKToolMenuOptions.Add(new CustomPKToolMenuOption()
                         {
                             Name = "Client/Company Discounts",
                             ClickEvent = LaunchClientCompanyDiscounts_Click
                        });
                    }

                //determine if the current user has been assigned rights to the discount window
                    if (parameters.AppObject.ValidateUserSecurity(
                    "CNR_AccessToDiscountWindow")==WeltaRiaEditor.UserSecurityAction.Validated)
                    {
                        // This right is checked on its own, so a user may see both entries, only
                        // one, or neither.
                        lstPKToolMenuOptions.Add(new CustomPKToolMenuOption()
                        {
                            Name = "Edit Discounts...",
                            ClickEvent = LaunchEditDiscounts_Click
                        });

                    }
            }
                   
            return lstPKToolMenuOptions;
        }


        private void LaunchClientCompanyDiscounts_Click(object sender, EventArgs e)
        {
            string connString = m_oAppObject.Config.BraberenConnectionString;
            if (!String.IsNullOrWhiteSpace(connString))
            {
                // For example, read-only Validated with full access not Validated gives true;
                // holding both rights leaves it false, because full access takes precedence.
                bool isViewOnly = false;

                //determine if the current user has been assigned rights to edit discounts
                if (m_oAppObject.ValidateUserSecurity(
                    "CNR_ReadOnlyDiscountEditor")==WeltaRiaEditor.UserSecurityAction.Validated
                    && m_oAppObject.ValidateUserSecurity(
                    "CNR_AccessToDiscountEditor")!=WeltaRiaEditor.UserSecurityAction.Validated)
                    {
                        isViewOnly = true;
                    }

                // determine if the current user can delete a discount
                bool allowDelete = (m_oAppObject.ValidateUserSecurity(
                    "CNR_DiscountEditorAllowDelete")==WeltaRiaEditor.UserSecurityAction.Validated);

                //determine if the current user can clear the log
                bool clearLog = (m_oAppObject.ValidateUserSecurity(
                    "CNR_DiscountEditorClearLog")==WeltaRiaEditor.UserSecurityAction.Validated);
                
                // The delete and clear-log rights are passed separately from view-only mode, so
                // the dialog receives them as computed even when it opens view-only.
                ClientDiscountDialogView dlgDiscountEditor = new ClientDiscountDialogView(connString, m_oAppObject.User.UserID, isViewOnly, allowDelete, clearLog);
                dlgDiscountEditor.ShowDialog();
            }
            else
            {
                MessageBox.Show("Can't find Braberen database.", "Error");
            }
        }

        private void LaunchEditDiscounts_Click(object sender, EventArgs e)
        {
            string connString = m_oAppObject.Config.BraberenConnectionString;
            if (!String.IsNullOrWhiteSpace(connString))
            {
                // Besides the connection string, this dialog gets the host's icon and the
                // configured flag for syncing discount and charge data to the ERP.
                Discounts dlgDiscounts = new Discounts(connString, m_oAppObject.AppIcon,m_oAppObject.Config.SyncDiscountsAndChargesDataToERP);
                dlgDiscounts.ShowDialog();
            }
            else
            {
                MessageBox.Show("Can't find Braberen database.", "Error");
            }
        }
    }
}
