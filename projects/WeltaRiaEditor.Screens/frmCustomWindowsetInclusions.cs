/*
 * Edits the custom stacking inclusions of one window set, given by iWindowSetID: which other
 * window sets it includes and at what CustomLocation. Initialize loads every window set into
 * NotInc and loads the included ones, with their stored location, from CustomInclusions into Inc.
 * It then drops from NotInc any set whose ID also appears in Inc. The add and remove buttons move
 * WindowSet objects between the two ArrayLists, mark the form dirty and redraw both list boxes
 * through DisplayLists. The combo box sets the location of the selected included items, and saving
 * replaces the stored rows with the contents of lstStack.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using WeltaRiaEditor.BusinessObjects;
using System.Windows.Forms;
using Paradigm.APUtilities;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;

namespace WeltaRiaEditor
{
    public class frmCustomWindowsetInclusions : System.Windows.Forms.Form
    {
        int iWindowSetID;
        /// <summary>
        /// Window sets that are not included, shown in lstNotStack. Its objects move to Inc and
        /// back as the buttons are used.
        /// </summary>
        ArrayList NotInc;
        /// <summary>
        /// Included window sets, shown in lstStack. Each one carries the location chosen for it.
        /// </summary>
        ArrayList Inc;
        ArrayList IncOrig;
        bool bDirty;
        /// <summary>
        /// True while lstStack_SelectedIndexChanged sets the combo box, so that
        /// comboLocation_SelectedIndexChanged does not write that value back onto the selected
        /// items.
        /// </summary>
        bool bLoading;
        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.Button butSave;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button butRemoveAll;
        private System.Windows.Forms.Button butRemove;
        private System.Windows.Forms.Button butAdd;
        private System.Windows.Forms.Button butAddAll;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ListBox lstStack;
        private System.Windows.Forms.ListBox lstNotStack;
        private ComboBox comboLocation;
        private System.ComponentModel.Container components = null;
        EditorAppObject m_oEAO;


        public frmCustomWindowsetInclusions(int WindowSetID, EditorAppObject AO)
        {
            InitializeComponent();
            // The icon is taken only when both AO and its AppIcon exist. A null AO leaves m_oEAO
            // unset, and Initialize then throws when it opens a connection through it.
            if (AO != null && AO.AppIcon != null) this.Icon = AO.AppIcon;
            if (AO != null) this.m_oEAO = AO;
            this.iWindowSetID = WindowSetID;
            // The combo lists every CustomLocation value as a boxed enum, so SelectedItem can
            // later be set directly to a WindowSet's location.
            foreach (CustomLocation zLoc in Enum.GetValues(typeof(CustomLocation)))
            {
                comboLocation.Items.Add(zLoc);
            }
            Initialize();
            this.bDirty = false;
        }

        #region Dispose Method
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Windows Form Designer Code
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmCustomWindowsetInclusions));
            this.butCancel = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.butRemoveAll = new System.Windows.Forms.Button();
            this.butRemove = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.butAddAll = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lstStack = new System.Windows.Forms.ListBox();
            this.lstNotStack = new System.Windows.Forms.ListBox();
            this.comboLocation = new System.Windows.Forms.ComboBox();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.butCancel.Name = "butCancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.butRemoveAll);
            this.panel1.Controls.Add(this.butRemove);
            this.panel1.Controls.Add(this.butAdd);
            this.panel1.Controls.Add(this.butAddAll);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // butRemoveAll
            // 
            resources.ApplyResources(this.butRemoveAll, "butRemoveAll");
            this.butRemoveAll.Name = "butRemoveAll";
            this.butRemoveAll.Click += new System.EventHandler(this.butRemoveAll_Click);
            // 
            // butRemove
            // 
            resources.ApplyResources(this.butRemove, "butRemove");
            this.butRemove.Name = "butRemove";
            this.butRemove.Click += new System.EventHandler(this.butRemove_Click);
            // 
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // butAddAll
            // 
            resources.ApplyResources(this.butAddAll, "butAddAll");
            this.butAddAll.Name = "butAddAll";
            this.butAddAll.Click += new System.EventHandler(this.butAddAll_Click);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // lstStack
            // 
            resources.ApplyResources(this.lstStack, "lstStack");
            this.lstStack.Name = "lstStack";
            this.lstStack.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstStack.SelectedIndexChanged += new System.EventHandler(this.lstStack_SelectedIndexChanged);
            // 
            // lstNotStack
            // 
            resources.ApplyResources(this.lstNotStack, "lstNotStack");
            this.lstNotStack.Name = "lstNotStack";
            this.lstNotStack.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            // 
            // comboLocation
            // 
            resources.ApplyResources(this.comboLocation, "comboLocation");
            this.comboLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboLocation.Name = "comboLocation";
            this.comboLocation.SelectedIndexChanged += new System.EventHandler(this.comboLocation_SelectedIndexChanged);
            // 
            // frmCustomWindowsetInclusions
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.butCancel;
            this.Controls.Add(this.comboLocation);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstStack);
            this.Controls.Add(this.lstNotStack);
            this.MaximizeBox = false;
            this.Name = "frmCustomWindowsetInclusions";
            this.ShowInTaskbar = false;
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private void Initialize()
        {
            lstNotStack.Items.Clear();
            lstStack.Items.Clear();

            // first populate nonincluded list
            string strSQL = "select WindowSetID, Name from WindowSets";
            using (SqlConnection conn = m_oEAO.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(strSQL, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        // Every window set starts here with location Inline. The included ones are
                        // pulled out further down.
                        NotInc = new ArrayList();
                        IncOrig = new ArrayList();
                        while (dr.Read())
                        {
                            WindowSet w = new WindowSet();
                            w.WindowSetID = dr.GetInt32(0);
                            w.stext = dr.GetString(1);
                            w.location = CustomLocation.Inline;
                            NotInc.Add(w);
                        }
                        // The reader is closed before the next command runs on the same
                        // connection, which allows only one open reader at a time.
                        dr.Close();
                    }
                }

                // now get included list
                strSQL = "select CustomInclusions.WindowSetIncluded, WindowSets.Name, CustomInclusions.Location from " +
                    "CustomInclusions inner join WindowSets on CustomInclusions.WindowSetIncluded = WindowSets.WindowSetID " +
                    "where CustomInclusions.WindowSetID = @WindowSetID";

                using (SqlCommand cmd = new SqlCommand(strSQL, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        Inc = new ArrayList();
                        while (dr.Read())
                        {
                            WindowSet w = new WindowSet();
                            w.WindowSetID = dr.GetInt32(0);
                            w.stext = dr.GetString(1);
                            // The stored Location integer is cast straight back to CustomLocation.
                            w.location = (CustomLocation)dr.GetInt32(2);
                            Inc.Add(w);
                            IncOrig.Add(w);
                        }
                        dr.Close();
                    }
                }
            }

            // Matches are collected first and removed afterwards, so NotInc is not changed while
            // it is being enumerated. For example, if NotInc holds IDs 1, 2 and 3 and Inc holds ID
            // 2, NotInc is left with 1 and 3.
            List<WindowSet> remove = new List<WindowSet>(Inc.Count);
            foreach (WindowSet w1 in Inc)
            {
                foreach (WindowSet w2 in NotInc)
                {
                    if (w2.WindowSetID == w1.WindowSetID)
                    {
                        remove.Add(w2);
                        break;
                    }
                }
            }
            foreach (WindowSet w in remove)
            {
                NotInc.Remove(w);
            }

            DisplayLists();
        }

        /// <summary>
        /// Rebuilds both list boxes from NotInc and Inc. Every move therefore edits the ArrayLists
        /// first and then calls this method, and callers must restore any selection they want
        /// afterwards.
        /// </summary>
        private void DisplayLists()
        {
            lstNotStack.Items.Clear();
            lstNotStack.BeginUpdate();

            foreach (WindowSet w in NotInc)
            {
                lstNotStack.Items.Add(w);
            }

            lstNotStack.EndUpdate();

            lstStack.Items.Clear();
            lstStack.BeginUpdate();

            foreach (WindowSet w in Inc)
            {
                lstStack.Items.Add(w);
            }

            lstStack.EndUpdate();
        }

        private void butAddAll_Click(object sender, System.EventArgs e)
        {
            this.bDirty = true;
            foreach (WindowSet w in NotInc)
            {
                Inc.Add(w);
            }

            // NotInc is replaced with an empty list only after all of its items have been copied
            // into Inc.
            NotInc = new ArrayList();

            DisplayLists();

            lstNotStack.SelectedIndex = -1;
            lstStack.SelectedIndex = -1;
        }

        private void butAdd_Click(object sender, System.EventArgs e)
        {
            // With nothing selected there is nothing to move, and the form is not marked dirty.
            if (lstNotStack.SelectedItems.Count == 0) return;
            List<WindowSet> toSelect = new List<WindowSet>(lstNotStack.SelectedItems.Count);
            // Only the ArrayLists change inside this loop. The list box's selection stays intact
            // until DisplayLists rebuilds it.
            foreach (WindowSet w in lstNotStack.SelectedItems)
            {
                Inc.Add(w);
                NotInc.Remove(w);
                toSelect.Add(w);
            }

            DisplayLists();
            this.bDirty = true;

            // Setting SelectedIndex to -1 clears the whole selection in these multi-select lists.
            // The moved items are then reselected in lstStack, which also updates the combo
            // through lstStack_SelectedIndexChanged.
            lstNotStack.SelectedIndex = -1;
            lstStack.SelectedIndex = -1;

            foreach (WindowSet w in toSelect)
            {
                lstStack.SelectedItems.Add(w);
            }
        }

        private void butRemove_Click(object sender, System.EventArgs e)
        {
            if (this.lstStack.SelectedItems.Count == 0) return;

            List<WindowSet> toSelect = new List<WindowSet>(lstStack.SelectedItems.Count);
            foreach (WindowSet w in lstStack.SelectedItems)
            {
                NotInc.Add(w);
                Inc.Remove(w);
                toSelect.Add(w);
            }

            DisplayLists();
            this.bDirty = true;

            // Removed items end up selected in lstNotStack. lstStack is left with no selection,
            // which blanks the combo.
            this.lstNotStack.SelectedIndex = -1;
            this.lstStack.SelectedIndex = -1;

            foreach (WindowSet w in toSelect)
            {
                lstNotStack.SelectedItems.Add(w);
            }
        }

        private void butRemoveAll_Click(object sender, System.EventArgs e)
        {
            this.bDirty = true;
            foreach (WindowSet w in Inc)
            {
                NotInc.Add(w);
            }

            Inc = new ArrayList();

            DisplayLists();
            lstNotStack.SelectedIndex = -1;
            lstStack.SelectedIndex = -1;
        }

        private void butSave_Click(object sender, System.EventArgs e)
        {
            SaveInclusions();
        }

        private void butCancel_Click(object sender, System.EventArgs e)
        {
            // Closes the dialog with OK without saving, so unsaved moves and location changes are
            // dropped.
            this.DialogResult = DialogResult.OK;
        }

        private void SaveInclusions()
        {
            // Saving replaces the whole set: every existing row for this window set is deleted,
            // then one row is inserted for each item now in lstStack.
            string strSQL = "delete from CustomInclusions where WindowSetID = @WindowSetID";
            using (SqlConnection conn = m_oEAO.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(strSQL, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                    cmd.ExecuteNonQuery();
                }

                // save items from lstStack with location properties

                foreach (WindowSet w in lstStack.Items)
                {
                    // RuleOverride records whether the chosen location differs from what
                    // GetStackingForWindowsetCombination returns for this pair. Convert.ToInt32
                    // stores true as 1 and false as 0. For example, if the lookup returns Inline
                    // but the user chose another location, the row is saved with RuleOverride 1.
                    bool excluded = m_oEAO.DataAccess.GetStackingForWindowsetCombination(this.iWindowSetID, w.WindowSetID)
                        != w.location;
                    strSQL = "insert into CustomInclusions (WindowSetID, WindowSetIncluded, Location, RuleOverride) Values (" +
                        "@WindowSetID, @WindowSetIncluded, @Location, @RuleOverride)";
                    using (SqlCommand cmd = new SqlCommand(strSQL, conn))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                        cmd.Parameters.AddWithValue("@WindowSetIncluded", w.WindowSetID);
                        cmd.Parameters.AddWithValue("@Location", Convert.ToInt32(w.location));
                        cmd.Parameters.AddWithValue("@RuleOverride", Convert.ToInt32(excluded));
                        cmd.ExecuteNonQuery();
                    }
                }
            }

            this.bDirty = false;

            MessageBox.Show("Custom Stacking Inclusions have been saved.", "Saved");
        }

        private void CheckDirty()
        {
            // Yes saves at once. No clears the flag, so the user is not asked again.
            if (this.bDirty)
            {
                if (MessageBox.Show("Save current associations?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    SaveInclusions();
                }
                else
                {
                    bDirty = false;
                }
            }
        }

        private void lstStack_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // With no selection, the combo is blanked so that it shows no location.
            if (this.lstStack.SelectedItems.Count == 0)
            {
                this.comboLocation.SelectedIndex = -1;
                return;
            }
            bool multiple = false;
            CustomLocation zLoc = ((WindowSet)lstStack.SelectedItems[0]).location;
            // The combo shows a location only when every selected item shares it. For example, two
            // items that are both Inline show Inline, while two items with different locations
            // leave the combo blank.
            for (int i = 1; i < lstStack.SelectedItems.Count; i++)
            {
                if (zLoc != ((WindowSet)lstStack.SelectedItems[i]).location)
                {
                    multiple = true;
                    break;
                }
            }
            this.bLoading = true;
            if (multiple)
            {
                this.comboLocation.SelectedIndex = -1;
            }
            else
            {
                // Combo items are boxed CustomLocation values, so the matching item is found by
                // its enum value.
                this.comboLocation.SelectedItem = zLoc;
            }
            this.bLoading = false;
        }

        private void comboLocation_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Ignores changes made by lstStack_SelectedIndexChanged and a blank combo. A user's
            // choice applies to every selected included item, even when those items held different
            // locations before.
            if (this.bLoading || this.comboLocation.SelectedItem == null) return;
            foreach (WindowSet w in this.lstStack.SelectedItems)
            {
                w.location = (CustomLocation)this.comboLocation.SelectedItem;
                // find corresponding thing in the list
                foreach (WindowSet w2 in Inc)
                {
                    if (w2.WindowSetID == w.WindowSetID)
                    {
                        w2.location = w.location;
                        break;
                    }
                }
            }
        }
    }
}
