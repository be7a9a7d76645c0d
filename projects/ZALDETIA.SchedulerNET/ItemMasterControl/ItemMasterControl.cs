/*
 * A Windows Forms control built on BaseControl that hides the inherited left tree view and enables
 * the save, delete and copy menus according to the current user's inventory item rights. The
 * constructor builds the layout, stores the application object and then reads the rights, so the
 * object must be set before the lookup. The rights are cached in three flags and pushed to the
 * base menu properties.
 */
using System.ComponentModel;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET;
using ZALDETIA.BaseControls;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.ItemMasterControl
{
    public class ItemMasterControl : BaseControl
    {
        #region Member Variables
        private const string ROOT_NODE_TEXT = "All";

        /// <summary>
        /// May be null, in which case no rights are looked up and all three flags keep their
        /// default false.
        /// </summary>
        private clsApplicationObject m_oAppObject = null;
        private bool m_bSave;
        private bool m_bDelete;
        private bool m_bCopy;

        private System.ComponentModel.Container components;

        #endregion

        #region constructor
        public ItemMasterControl(clsApplicationObject clsAppObject)
        {
            // Runs before the security step, so its layout is complete before the menu flags are
            // applied.
            this.InitializeComponent();
            
            this.m_oAppObject = clsAppObject;

            this.SetUserSecurity();
            this.TurnOnOffFunctionality();
        }

        private void SetUserSecurity()
        {
            // Applies the flags as they stand (false on construction) before the lookup, so the
            // menus stay disabled if the application object is null.
            this.SetSecurityToControl();

            if (m_oAppObject != null)
            {
                m_bSave = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPInventoryItemEdit");
                m_bDelete = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPInventoryItemDelete");
                // Copy is granted only when the user holds both the copy right and the add right.
                m_bCopy = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPInventoryItemCopy")
                    && BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPInventoryItemAdd");

            }

            // Pushes the looked-up results to the menus.
            this.SetSecurityToControl();
        }

        private void SetSecurityToControl()
        {
            this.menuSaveEnabled = m_bSave;
            this.menuDeleteEnabled = m_bDelete;
            this.menuCopyEnabled = m_bCopy;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void TurnOnOffFunctionality()
        {
        }

        #endregion

        #region Member Events

        public delegate void OnAddInventoryItemGroupHandler(InventoryItemGroup Group);
        
        public delegate void OnRefreshItemMasterHandler(InventoryItemGroupLimitedInfo Group);

        #endregion

        #region Implementation

        public void Initialize()
        {
            base.Initialize(false);
        }
        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // tvLeft
            // 
            this.tvLeft.Visible = false;
            // 
            // ItemMasterControl
            // 
            this.Name = "ItemMasterControl";
            this.ResumeLayout(false);
        }

        #endregion
    }
}
