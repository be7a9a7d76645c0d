/*
 * A Windows Forms dialog that lists every TouchQuote product with the display name of its step set
 * and its enabled flag, and lets the user add, edit or delete products. LoadProducts rebuilds the
 * list from the app object's data access, and each row's Tag keeps the product so the button
 * handlers can read its Id. Add and edit open a FormTouchquoteProduct dialog and reload the list
 * only when it returns OK, while delete reloads after its data call. The constructor must run
 * InitializeComponent before LoadProducts, since the list view is created there.
 */
namespace WeltaRiaEditor
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class FormTouchquoteProducts : System.Windows.Forms.Form
    {
        /// <summary>
        /// Supplies DataAccess to every handler and is passed on to the child product dialogs.
        /// </summary>
        private EditorAppObject _appObject;
        private IContainer components;
        private System.Windows.Forms.ListView listViewItems;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Button butDelete;
        private System.Windows.Forms.Button butEdit;
        private System.Windows.Forms.Button butAdd;
        private System.Windows.Forms.ColumnHeader columnHeader3;

        public FormTouchquoteProducts(Icon icon, EditorAppObject appObject)
        {
            InitializeComponent();
            this.Icon = icon;
            _appObject = appObject;

            // Needs both the controls and _appObject set above, or the list view or data access
            // would be null.
            LoadProducts();
        }

        private void LoadProducts()
        {
            // Suspending repaint avoids flicker while rows are rebuilt, and clearing first means
            // repeated reloads don't duplicate rows.
            listViewItems.BeginUpdate();
            listViewItems.Items.Clear();

            List<TouchQuoteProduct> products = _appObject.DataAccess.GetAllTouchQuoteProducts();
            List<AvailableStepSetInformation> stepSets = _appObject.DataAccess.GetAvailableStepSets();
            foreach (TouchQuoteProduct product in products)
            {
                ListViewItem lvItem = new ListViewItem(product.DisplayName);
                string displayName = "Not found";

                // Linear search where the first step set with a matching ID wins; a product whose
                // StepSetID matches none, say 5 when no step set has ID 5, keeps "Not found".
                foreach (AvailableStepSetInformation stepSetInformation in stepSets)
                {
                    if (stepSetInformation.ID == product.StepSetID)
                    {
                        displayName = stepSetInformation.DisplayName;
                        break;
                    }
                }

                // Storing the product lets delete and edit recover its Id from the selected row.
                lvItem.Tag = product;
                // Subitems must be added in column order: step set name, then the enabled flag as
                // "True" or "False".
                lvItem.SubItems.Add(displayName);
                lvItem.SubItems.Add(product.Enabled.ToString());

                listViewItems.Items.Add(lvItem);
            }

            listViewItems.EndUpdate();
        }

        private void butDelete_Click(object sender, EventArgs e)
        {
            // Delete selected row(s)
            if (listViewItems.SelectedItems.Count > 0)
            {
                DialogResult result = MessageBox.Show(
                    this,
                    "Delete all selected products?",
                    "Delete",
                    MessageBoxButtons.YesNo);

                if (result == DialogResult.Yes)
                {
                    // Ids of all selected rows are gathered so the data layer deletes them in one
                    // call.
                    List<int> productIds = new List<int>();
                    // Delete selected products
                    foreach (ListViewItem lvItem in listViewItems.SelectedItems)
                    {
                        productIds.Add(((TouchQuoteProduct)lvItem.Tag).Id);
                    }

                    _appObject.DataAccess.DeleteTouchQuoteProducts(productIds);

                    // Re-load products
                    LoadProducts();
                }
            }
        }

        private void butAdd_Click(object sender, EventArgs e)
        {
            // Add new product
            FormTouchquoteProduct frm = new FormTouchquoteProduct(this.Icon, _appObject);

            // Cancelling the dialog leaves the list as it is.
            if (frm.ShowDialog(this) == DialogResult.OK)
            {
                // Re-load products
                LoadProducts();
            }
        }

        private void butEdit_Click(object sender, EventArgs e)
        {
            // Editing needs exactly one selected row, so zero or several do nothing; the product
            // is then fetched again by Id rather than taken from the Tag.
            if (listViewItems.SelectedItems.Count == 1)
            {
                // Try to find matching product
                TouchQuoteProduct product = _appObject.DataAccess.GetTouchQuoteProduct(
                    ((TouchQuoteProduct)listViewItems.SelectedItems[0].Tag).Id);

                // Edit selected product
                FormTouchquoteProduct frm = new FormTouchquoteProduct(this.Icon, _appObject, product);

                if (frm.ShowDialog(this) == DialogResult.OK)
                {
                    // Re-load products
                    LoadProducts();
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit dispose, not from the finalizer
            // path.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormTouchquoteProducts));
            listViewItems = new System.Windows.Forms.ListView();
            columnHeader1 = new System.Windows.Forms.ColumnHeader();
            columnHeader2 = new System.Windows.Forms.ColumnHeader();
            columnHeader3 = new System.Windows.Forms.ColumnHeader();
            panel2 = new System.Windows.Forms.Panel();
            panel4 = new System.Windows.Forms.Panel();
            panel3 = new System.Windows.Forms.Panel();
            butDelete = new System.Windows.Forms.Button();
            butEdit = new System.Windows.Forms.Button();
            butAdd = new System.Windows.Forms.Button();
            panel2.SuspendLayout();
            panel4.SuspendLayout();
            panel3.SuspendLayout();
            SuspendLayout();
            // 
            // listViewItems
            // 
            listViewItems.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            columnHeader1,
            columnHeader2,
            columnHeader3});
            resources.ApplyResources(listViewItems, "listViewItems");
            listViewItems.FullRowSelect = true;
            listViewItems.Name = "listViewItems";
            listViewItems.UseCompatibleStateImageBehavior = false;
            listViewItems.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            resources.ApplyResources(columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(columnHeader2, "columnHeader2");
            // 
            // columnHeader3
            // 
            resources.ApplyResources(columnHeader3, "columnHeader3");
            // 
            // panel2
            // 
            panel2.Controls.Add(panel4);
            panel2.Controls.Add(panel3);
            resources.ApplyResources(panel2, "panel2");
            panel2.Name = "panel2";
            // 
            // panel4
            // 
            panel4.Controls.Add(listViewItems);
            resources.ApplyResources(panel4, "panel4");
            panel4.Name = "panel4";
            // 
            // panel3
            // 
            panel3.Controls.Add(butDelete);
            panel3.Controls.Add(butEdit);
            panel3.Controls.Add(butAdd);
            resources.ApplyResources(panel3, "panel3");
            panel3.Name = "panel3";
            // 
            // butDelete
            // 
            resources.ApplyResources(butDelete, "butDelete");
            butDelete.Name = "butDelete";
            butDelete.Click += butDelete_Click;
            // 
            // butEdit
            // 
            resources.ApplyResources(butEdit, "butEdit");
            butEdit.Name = "butEdit";
            butEdit.Click += butEdit_Click;
            // 
            // butAdd
            // 
            resources.ApplyResources(butAdd, "butAdd");
            butAdd.Name = "butAdd";
            butAdd.Click += butAdd_Click;
            // 
            // FormTouchquoteProducts
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(panel2);
            Name = "FormTouchquoteProducts";
            panel2.ResumeLayout(false);
            panel4.ResumeLayout(false);
            panel3.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
