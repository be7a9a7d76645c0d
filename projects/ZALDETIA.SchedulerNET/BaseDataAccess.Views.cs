using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.SchedulerNET.ToUser;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The view setup's calls (ZALDETIA.SchedulerNET's FormSetupView): the field lists the server holds, the users a view is shared with, and saving a view.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The application object's configuration (its quote and line item notes are view fields).</summary>
        public clsApplicationConfiguration ApplicationConfig { get; set; }

        public virtual List<ViewField> GetWorkOrderImageFields()
        {
            return FillList<ViewField>(Query("GetWorkOrderImageFields"));
        }

        public virtual List<ViewField> GetSchedulerViewFields()
        {
            return FillList<ViewField>(Query("GetSchedulerViewFields"));
        }

        public virtual List<ViewField> GetAssemblyInstructionViewFields()
        {
            return FillList<ViewField>(Query("GetAssemblyInstructionViewFields"));
        }

        public virtual List<ViewField> GetPartInstructionViewFields()
        {
            return FillList<ViewField>(Query("GetPartInstructionViewFields"));
        }

        /// <summary>The quote header's custom fields: FieldID, Name and XPath.</summary>
        public virtual DataTable GetCustomQuoteHeaderViewFields()
        {
            return Query("GetCustomQuoteHeaderViewFields");
        }

        /// <summary>The line items' extra data fields: FieldID, Name and XPath.</summary>
        public virtual DataTable GetCustomLineItemExtraDataViewFields()
        {
            return Query("GetCustomLineItemExtraDataViewFields");
        }

        public virtual List<PurchasedPartViewField> LoadPurchasedPartViewFields()
        {
            return FillList<PurchasedPartViewField>(Query("LoadPurchasedPartViewFields"));
        }

        /// <summary>The users the items of the type are shared with.</summary>
        public virtual ItemsToUserList GetAllUsersByItemID(List<int> ItemIDs, ItemType Type)
        {
            ItemsToUserList users = new ItemsToUserList();
            users.AddRange(FillList<ItemsToUser>(Query("GetAllUsersByItemID", "@ItemIDs", string.Join(",", ItemIDs), "@ItemType", (int)Type)));
            return users;
        }

        /// <summary>The item's users become the ones given (none when null).</summary>
        private void SaveItemsToUsers(int ItemID, ItemType Type, ItemsToUserList Users)
        {
            Execute("DeleteItemsToUsers", "@ItemID", ItemID, "@ItemType", (int)Type);
            foreach (ItemsToUser user in Users ?? new ItemsToUserList())
                Execute("SaveItemToUser", "@ItemID", ItemID, "@ItemType", (int)Type, "@UserID", user.UserId);
        }

        /// <summary>Saves the view (a new one gets its ID) and the users it is shared with; false when the server refuses it.</summary>
        public virtual bool SaveView(IView View, ItemsToUserList Users)
        {
            try
            {
                // A new view is saved again once it has its ID, so that the definition it is read back from holds it.
                for (int pass = View.ID == 0 ? 2 : 1; pass > 0; pass--)
                    View.ID = Convert.ToInt32(Scalar("SaveView", "@ViewID", View.ID, "@Name", View.Name, "@Description", View.Description, "@ViewType", (int)View.ViewType,
                        "@DataType", (int)View.DataType, "@SecurityPermission", View.SecurityPermission, "@Definition", ((BaseView)View).GetDefinition()));
                SaveItemsToUsers(View.ID, ItemType.View, Users);
                return true;
            }
            catch (SqlException ex)
            {
                TormeVex.ZALDETIABox.Show("The view could not be saved: " + ex.Message, "Setup View", System.Windows.Forms.MessageBoxButtons.OK);
                return false;
            }
        }

        /// <summary>Adds the field's filters on the column (ViewHelper's clause) to the clause, after " AND " when it holds one already.</summary>
        public virtual void GenerateFilterClause(ViewField Field, string Column, ref string Clause)
        {
            string filter = ViewHelper.GenerateFilterClause(Field, Column);
            Clause = string.IsNullOrWhiteSpace(Clause) ? filter : Clause + " AND " + filter;
        }

        public virtual bool DoesSecuritySettingExist(string SecuritySetting)
        {
            return Convert.ToBoolean(Scalar("DoesSecuritySettingExist", "@SecuritySetting", SecuritySetting));
        }
    }
}
