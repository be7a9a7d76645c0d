/*
 * A fixed dialog that lists every discount from the data-access object and opens editors for them.
 * Add, Edit (button or double-click) and Delete each reload the list once their action succeeds.
 * Buckets opens a separate dialog for the selected discount and never reloads. The list holds
 * Discount objects directly, so the selection is cast back to Discount for each action.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Linq;

using TormeVex;
using CompilePKDll;

namespace WeltaRiaEditor.ClientDiscounts
{
	/// <summary>
	/// Summary description for DiscountsForm.
	/// </summary>
	public class Discounts : Form
    {
        /// <summary>
        /// The shared application object; it gives the icon, the data access and the config used by
        /// the delete.
        /// </summary>
        private EditorAppObject m_AO;
        
        
        private System.Windows.Forms.ListBox lstDiscounts;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butEdit;
		private System.Windows.Forms.Button butDelete;
		private System.Windows.Forms.Button butClose;
		private System.Windows.Forms.Button butBuckets;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Initialize runs here and reads m_AO.DataAccess, so AO must be set even though the icon
		/// step checks it for null.
		/// </summary>
		public Discounts(EditorAppObject AO)
        {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            m_AO = AO;
            if (m_AO != null && m_AO.AppIcon != null)
            {
                this.Icon = m_AO.AppIcon;
            }
            
            Initialize();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Discounts));
            this.lstDiscounts = new System.Windows.Forms.ListBox();
            this.label1 = new System.Windows.Forms.Label();
            this.butAdd = new System.Windows.Forms.Button();
            this.butEdit = new System.Windows.Forms.Button();
            this.butDelete = new System.Windows.Forms.Button();
            this.butClose = new System.Windows.Forms.Button();
            this.butBuckets = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lstDiscounts
            // 
            resources.ApplyResources(this.lstDiscounts, "lstDiscounts");
            this.lstDiscounts.Name = "lstDiscounts";
            this.lstDiscounts.DoubleClick += new System.EventHandler(this.butEdit_Click);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // butEdit
            // 
            resources.ApplyResources(this.butEdit, "butEdit");
            this.butEdit.Name = "butEdit";
            this.butEdit.Click += new System.EventHandler(this.butEdit_Click);
            // 
            // butDelete
            // 
            resources.ApplyResources(this.butDelete, "butDelete");
            this.butDelete.Name = "butDelete";
            this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // butBuckets
            // 
            resources.ApplyResources(this.butBuckets, "butBuckets");
            this.butBuckets.Name = "butBuckets";
            this.butBuckets.Click += new System.EventHandler(this.butBuckets_Click);
            // 
            // Discounts
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butBuckets);
            this.Controls.Add(this.butClose);
            this.Controls.Add(this.butDelete);
            this.Controls.Add(this.butEdit);
            this.Controls.Add(this.butAdd);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstDiscounts);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Discounts";
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);

		}
		#endregion

        #region Initialization functions
        /// <summary>
        /// Replaces the whole list with a fresh fetch, so edits made in the child dialogs show up.
        /// </summary>
        private void Initialize()
        {
            lstDiscounts.BeginUpdate();
            lstDiscounts.Items.Clear();
            lstDiscounts.Items.AddRange(new List<Discount>(m_AO.DataAccess.GetAllDiscounts()).ToArray() );
            lstDiscounts.EndUpdate();
        }
        #endregion


		private void butAdd_Click(object sender, System.EventArgs e)
		{
			// Passes a blank Discount whose ID is Guid.Empty. The list reloads only when the
			// dialog returns OK.
			using (EditDiscount Ed = new EditDiscount(new Discount() { DiscountID = Guid.Empty }, m_AO))
            if (Ed.ShowDialog(this) == DialogResult.OK)
			{
                Initialize();	
			}
		}

		private void butEdit_Click(object sender, System.EventArgs e)
		{
            if (lstDiscounts.SelectedItem != null)
            {
                using (EditDiscount ED = new EditDiscount((Discount)lstDiscounts.SelectedItem, m_AO))
                if (ED.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
                {
                    Initialize();
                }
            }
		}

        private void butBuckets_Click(object sender, EventArgs e)
        {
            if (lstDiscounts.SelectedItem != null)
            {
                using (FormDiscountBuckets Dialog = new FormDiscountBuckets((Discount)lstDiscounts.SelectedItem, m_AO))
                Dialog.ShowDialog(this);
            }
        }

		private void butDelete_Click(object sender, System.EventArgs e)
		{
			if (lstDiscounts.SelectedItem != null)
			{
				Discount Disc = (Discount)lstDiscounts.SelectedItem;
                if (MessageBox.Show("Are you sure you want to delete this discount?  All client discounts using this discount will be deleted as well!", 
                        "Confirm delete", 
                        MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
				{
					// The config flag passed here decides whether the delete is also synced to the
					// ERP system.
					m_AO.DataAccess.DeleteDiscount(Disc.DiscountID, m_AO.Config.SyncDiscountsAndChargesDataToERP);
					Initialize();
				}
			}
		}

		private void butClose_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult on a modal form closes it.
			this.DialogResult = DialogResult.OK;
		}
	}
}
