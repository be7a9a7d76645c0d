/*
 * Edits the list of dated percentage ranges behind a discount or a preset discount, using a list
 * view, two date pickers and a percent box. InitializeForPresetDiscount loads the ranges through
 * the data-access object into m_oEffectiveDates and then builds the list view. Add, Update and
 * Delete change that in-memory list, and LoadData redraws the list view from it each time. Each
 * list view row's Tag holds the same EffecitveDate object as the list, so selecting a row maps
 * straight back to its entry. Callers run ValidateData and then SaveData, which writes the whole
 * list back through the data-access object.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using TormeVex;
using WeltaRiaEditor.Data;


namespace WeltaRiaEditor.ClientDiscounts
{
	/// <summary>
	/// Summary description for DiscountEffectiveDateControl.
	/// </summary>
	public class DiscountEffectiveDateControl : UserControl
	{
        private Guid m_gDiscountID;
        private Guid m_gPresetDiscountID;
        /// <summary>
        /// The working copy of the ranges; the list view and the two public properties are all
        /// built from this list.
        /// </summary>
        private EffecitveDateList m_oEffectiveDates;
        /// <summary>
        /// Chooses which save method SaveData calls and whether Initialize adds the extra column;
        /// InitializeForPresetDiscount sets it to false.
        /// </summary>
        private bool m_bIsForDiscount;
        private IEditorDataAccess m_oDataAccess;

        private class EffecitveDateList : List<EffecitveDate>
        {
        }
        
        /// <summary>
        /// One editable range. EndDate is DateTime.MaxValue when the range has no end, and Percent
        /// is a fraction, not a whole percent.
        /// </summary>
        private class EffecitveDate
        {
            public EffecitveDate()
            {
            }

            public DateTime StartDate
            {
                get;
                set;
            }

            public DateTime EndDate
            {
                get;
                set;
            }

            public float Percent
            {
                get;
                set;
            }
        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ListView lvEffectiveDates;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnUpdate;
        private System.Windows.Forms.Button btnDelete;
        private System.Windows.Forms.TextBox txtPercent;
        private System.Windows.Forms.Label lblPercent;
        private System.Windows.Forms.DateTimePicker dtpStartDate;
        private System.Windows.Forms.DateTimePicker dtpEndDate;
        private System.Windows.Forms.Label lblStartDate;
        private System.Windows.Forms.Label lblEndDate;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel pnlTop;

		public DiscountEffectiveDateControl()
		{
			InitializeComponent();
            m_oEffectiveDates = new EffecitveDateList();
            m_gPresetDiscountID = Guid.Empty;
            m_gDiscountID = Guid.Empty;
		}

        /// <summary>
        /// Each call adds the columns again, so it runs once per control. Widths are given at 96
        /// DPI and scaled to the screen, so 80 at 144 DPI becomes 120 pixels.
        /// </summary>
        private void Initialize()
        {
            using (System.Drawing.Graphics G = this.CreateGraphics())
            {
                lvEffectiveDates.Columns.Add("Start Date", Convert.ToInt32(80 * G.DpiX / 96f));
                lvEffectiveDates.Columns.Add("End Date", Convert.ToInt32(80 * G.DpiX / 96f));
                if (m_bIsForDiscount)
                {
                    lvEffectiveDates.Columns.Add("Preset Discount", Convert.ToInt32(100 * G.DpiX / 96f));
                }
                lvEffectiveDates.Columns.Add("Percent", Convert.ToInt32(80 * G.DpiX / 96f));
                lvEffectiveDates.MultiSelect = false;
                lvEffectiveDates.FullRowSelect = true;
                lvEffectiveDates.HideSelection = false;

                txtPercent.Visible = true;
                lblPercent.Visible = true;
            }
            // The list must already be filled before this point, because LoadData only redraws
            // what m_oEffectiveDates holds.
            LoadData();
        }

        /// <summary>
        /// Rebuilds every row from the list. BeginUpdate and EndUpdate hold back redrawing until
        /// all rows are added.
        /// </summary>
        private void LoadData()
        {
            lvEffectiveDates.BeginUpdate();
            lvEffectiveDates.Items.Clear();
            foreach (EffecitveDate Date in m_oEffectiveDates)
            {
                ListViewItem Item = new ListViewItem();
                Item.Text = Date.StartDate.ToShortDateString();
                // Both MinValue and MaxValue mean the range has no end, and such a range is shown
                // with a blank end-date cell.
                if (Date.EndDate != DateTime.MinValue && Date.EndDate != DateTime.MaxValue)
                {
                    Item.SubItems.Add(Date.EndDate.ToShortDateString());
                }
                else
                {
                    Item.SubItems.Add(String.Empty);
                }
                Item.SubItems.Add(Date.Percent.ToString("P2"));
                // The Tag holds the entry itself, which lets selection, update and delete find it
                // by reference.
                Item.Tag = Date;
                lvEffectiveDates.Items.Add(Item);
            }
            lvEffectiveDates.EndUpdate();
        }

        /// <summary>
        /// With addNew true, a new entry is built and appended. With it false, the selected row's
        /// entry is changed in place, so the caller must make sure a row is selected.
        /// </summary>
        private void AddEffectiveDateToList(bool addNew)
        {
            EffecitveDate Date;
            if (addNew)
            {
                Date = new EffecitveDate();
            }
            else
            {
                Date = (EffecitveDate)(lvEffectiveDates.SelectedItems[0].Tag);
            }
            float Value;
            // A percent that cannot be parsed stops the method before any field is touched, so an
            // update never half-applies.
            if (!float.TryParse(txtPercent.Text, out Value))
            {
                MessageBox.Show("Percent cannot be empty and must be a number.", "Error");
                return;
            }
            Date.StartDate = dtpStartDate.Value;
            if (dtpEndDate.Checked)
            {
                Date.EndDate = dtpEndDate.Value;
            }
            else
            {
                // An unchecked end picker stores MaxValue, which marks the range as having no end.
                Date.EndDate = DateTime.MaxValue;
            }
            // The typed whole percent becomes a fraction, so 12.5 is stored as 0.125.
            Date.Percent = Value / 100.0f;

            if (addNew)
            {
                m_oEffectiveDates.Add(Date);
            }
            LoadData();

            // LoadData has replaced every row, so the edited entry's new row is found by reference
            // and selected again.
            for (int x = 0; x < lvEffectiveDates.Items.Count; x++)
            {
                if (Date == (EffecitveDate)lvEffectiveDates.Items[x].Tag)
                {
                    lvEffectiveDates.Items[x].Selected = true;
                }
            }
        }

        public void InitializeForPresetDiscount(Guid presetDiscountID, IEditorDataAccess dataAccess)
        {
            m_bIsForDiscount = false;
            m_gPresetDiscountID = presetDiscountID;
            m_oDataAccess = dataAccess;
            // Setting the property swaps out the working list before Initialize draws it.
            this.PresetDiscountEffectiveDates = m_oDataAccess.GetPresetDiscountEffectiveDates(m_gPresetDiscountID);
            Initialize();
        }


        /// <summary>
        /// Shows the first problem it finds in a message box and returns false. It also changes
        /// entries, turning a MinValue end into MaxValue.
        /// </summary>
        public bool ValidateData()
        {
            foreach (EffecitveDate Date in m_oEffectiveDates)
            {
                if (Date.StartDate == DateTime.MinValue || Date.StartDate == DateTime.MaxValue)
                {
                    MessageBox.Show("You must select a start date.", "Error");
                    return false;
                }
                if (Date.EndDate != DateTime.MinValue && Date.EndDate != DateTime.MaxValue && Date.StartDate.Date > Date.EndDate.Date )
                {
                    MessageBox.Show("End date must be after the start date or blank.", "Error");
                    return false;
                }
                if (Date.EndDate == DateTime.MinValue)
                {
                    Date.EndDate = DateTime.MaxValue;
                }
                if (Date.Percent < 0)
                {
                    MessageBox.Show("Percentage value cannot be less than 0.", "Error");
                    return false;
                }
            }
            // Compares each pair once. Ranges overlap when each one ends on or after the other's
            // start, so touching ranges count as overlapping. For example, Jan 1 to Jan 10 and Jan
            // 10 with no end overlap, because Jan 10 >= Jan 10 and MaxValue >= Jan 1.
            for (int EffectiveDateIndex = 0; EffectiveDateIndex < m_oEffectiveDates.Count; EffectiveDateIndex++)
            {
                EffecitveDate EffectiveDate1 = m_oEffectiveDates[EffectiveDateIndex];
                DateTime StartDate1 = EffectiveDate1.StartDate;
                DateTime EndDate1 = EffectiveDate1.EndDate;

                for (int EffectiveDateIndex1 = EffectiveDateIndex + 1; EffectiveDateIndex1 < m_oEffectiveDates.Count; EffectiveDateIndex1++)
                {
                    EffecitveDate EffectiveDate2 = m_oEffectiveDates[EffectiveDateIndex1];
                    DateTime StartDate2 = EffectiveDate2.StartDate;
                    DateTime EndDate2 = EffectiveDate2.EndDate;

                    // Full DateTime values are compared here, time of day included. An open range
                    // ends at MaxValue, so it overlaps any range that starts after it.
                    if (EndDate1 >= StartDate2 && EndDate2 >= StartDate1)
                    {
                        MessageBox.Show("There is date range overlap.", "Error");
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Does not call ValidateData, and returns true whenever the data-access call returns.
        /// </summary>
        public bool SaveData()
        {
            if (m_bIsForDiscount)
            {
                m_oDataAccess.SaveDiscountEffectiveDates(m_gDiscountID, DiscountEffectiveDates);
            }
            else
            {
                m_oDataAccess.SavePresetDiscountEffectiveDates(m_gPresetDiscountID, PresetDiscountEffectiveDates);
            }
            return true;
        }

        /// <summary>
        /// The getter returns new objects stamped with m_gDiscountID. The setter replaces the
        /// working list but leaves the list view alone until LoadData runs.
        /// </summary>
        public DiscountEffectiveDateList DiscountEffectiveDates
        {
            get
            {
                DiscountEffectiveDateList Dates = new DiscountEffectiveDateList();
                foreach (EffecitveDate EffectiveDate in m_oEffectiveDates)
                {
                    DiscountEffectiveDate Date = new DiscountEffectiveDate();
                    Date.DiscountID = m_gDiscountID;
                    Date.StartDate = EffectiveDate.StartDate;
                    Date.EndDate = EffectiveDate.EndDate;
                    Date.Percent = EffectiveDate.Percent;
                    Dates.Add(Date);
                }
                return Dates;
            }
            set
            {
                m_oEffectiveDates = new EffecitveDateList();
                foreach (DiscountEffectiveDate EffectiveDate in value)
                {
                    EffecitveDate Date = new EffecitveDate();
                    Date.StartDate = EffectiveDate.StartDate;
                    Date.EndDate = EffectiveDate.EndDate;
                    Date.Percent = EffectiveDate.Percent;
                    m_oEffectiveDates.Add(Date);
                }
            }
        }

        /// <summary>
        /// Works like DiscountEffectiveDates, but stamps and reads preset-discount objects using
        /// m_gPresetDiscountID.
        /// </summary>
        public PresetDiscountEffectiveDateList PresetDiscountEffectiveDates
        {
            get
            {
                PresetDiscountEffectiveDateList Dates = new PresetDiscountEffectiveDateList();

                foreach (EffecitveDate EffectiveDate in m_oEffectiveDates)
                {
                    PresetDiscountEffectiveDate Date = new PresetDiscountEffectiveDate();
                    Date.PresetDiscountID = m_gPresetDiscountID;
                    Date.StartDate = EffectiveDate.StartDate;
                    Date.EndDate = EffectiveDate.EndDate;
                    Date.Percent = EffectiveDate.Percent;
                    Dates.Add(Date);
                }
                
                return Dates;
            }
            set
            {
                m_oEffectiveDates = new EffecitveDateList();
                foreach (PresetDiscountEffectiveDate EffectiveDate in value)
                {
                    EffecitveDate Date = new EffecitveDate();
                    Date.StartDate = EffectiveDate.StartDate;
                    Date.EndDate = EffectiveDate.EndDate;
                    Date.Percent = EffectiveDate.Percent;
                    m_oEffectiveDates.Add(Date);
                }
            }
        }
        
        protected override void Dispose(bool disposing)
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DiscountEffectiveDateControl));
            this.lvEffectiveDates = new System.Windows.Forms.ListView();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnUpdate = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.txtPercent = new System.Windows.Forms.TextBox();
            this.lblPercent = new System.Windows.Forms.Label();
            this.dtpStartDate = new System.Windows.Forms.DateTimePicker();
            this.dtpEndDate = new System.Windows.Forms.DateTimePicker();
            this.lblStartDate = new System.Windows.Forms.Label();
            this.lblEndDate = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.pnlTop = new System.Windows.Forms.Panel();
            this.pnlTop.SuspendLayout();
            this.SuspendLayout();
            // 
            // lvEffectiveDates
            // 
            resources.ApplyResources(this.lvEffectiveDates, "lvEffectiveDates");
            this.lvEffectiveDates.Name = "lvEffectiveDates";
            this.lvEffectiveDates.UseCompatibleStateImageBehavior = false;
            this.lvEffectiveDates.View = System.Windows.Forms.View.Details;
            this.lvEffectiveDates.SelectedIndexChanged += new System.EventHandler(this.lvEffectiveDates_SelectedIndexChanged);
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnUpdate
            // 
            resources.ApplyResources(this.btnUpdate, "btnUpdate");
            this.btnUpdate.Name = "btnUpdate";
            this.btnUpdate.UseVisualStyleBackColor = true;
            this.btnUpdate.Click += new System.EventHandler(this.btnUpdate_Click);
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // txtPercent
            // 
            resources.ApplyResources(this.txtPercent, "txtPercent");
            this.txtPercent.Name = "txtPercent";
            this.txtPercent.Click += new System.EventHandler(this.txtPercent_Click);
            this.txtPercent.Enter += new System.EventHandler(this.txtPercent_Enter);
            this.txtPercent.Leave += new System.EventHandler(this.txtPercent_Leave);
            // 
            // lblPercent
            // 
            resources.ApplyResources(this.lblPercent, "lblPercent");
            this.lblPercent.Name = "lblPercent";
            // 
            // dtpStartDate
            // 
            resources.ApplyResources(this.dtpStartDate, "dtpStartDate");
            this.dtpStartDate.Name = "dtpStartDate";
            this.dtpStartDate.ValueChanged += new System.EventHandler(this.dtpStartDate_ValueChanged);
            // 
            // dtpEndDate
            // 
            resources.ApplyResources(this.dtpEndDate, "dtpEndDate");
            this.dtpEndDate.Name = "dtpEndDate";
            this.dtpEndDate.ShowCheckBox = true;
            // 
            // lblStartDate
            // 
            resources.ApplyResources(this.lblStartDate, "lblStartDate");
            this.lblStartDate.Name = "lblStartDate";
            // 
            // lblEndDate
            // 
            resources.ApplyResources(this.lblEndDate, "lblEndDate");
            this.lblEndDate.Name = "lblEndDate";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // pnlTop
            // 
            this.pnlTop.Controls.Add(this.label1);
            this.pnlTop.Controls.Add(this.btnAdd);
            this.pnlTop.Controls.Add(this.lblEndDate);
            this.pnlTop.Controls.Add(this.btnUpdate);
            this.pnlTop.Controls.Add(this.lblStartDate);
            this.pnlTop.Controls.Add(this.btnDelete);
            this.pnlTop.Controls.Add(this.dtpEndDate);
            this.pnlTop.Controls.Add(this.txtPercent);
            this.pnlTop.Controls.Add(this.dtpStartDate);
            this.pnlTop.Controls.Add(this.lblPercent);
            resources.ApplyResources(this.pnlTop, "pnlTop");
            this.pnlTop.Name = "pnlTop";
            // 
            // DiscountEffectiveDateControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlTop);
            this.Controls.Add(this.lvEffectiveDates);
            this.Name = "DiscountEffectiveDateControl";
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.ResumeLayout(false);

		}

        #region Event Handlers
        #region ListView Events
        /// <summary>
        /// Copies the selected entry into the editors. When nothing is selected, the editors keep
        /// their values.
        /// </summary>
        private void lvEffectiveDates_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lvEffectiveDates.SelectedItems.Count > 0)
            {
                EffecitveDate Date = (EffecitveDate)lvEffectiveDates.SelectedItems[0].Tag;
                dtpStartDate.Value = Date.StartDate;
                if (Date.EndDate != DateTime.MaxValue && Date.EndDate != DateTime.MinValue)
                {
                    dtpEndDate.Checked = true;
                    dtpEndDate.Value = Date.EndDate;
                }
                else
                {
                    dtpEndDate.Checked = false;
                }
                // The fraction is formatted back as a percent, such as 0.125 as 12.50, and the
                // percent sign is trimmed so the text parses again on Update.
                txtPercent.Text = Date.Percent.ToString("P2").TrimEnd(new char[]{'%'});
            }
        }
        #endregion
        #region Button Events
        private void btnAdd_Click(object sender, EventArgs e)
        {
            AddEffectiveDateToList(true);
        }

        private void btnUpdate_Click(object sender, EventArgs e)
        {
            if (lvEffectiveDates.SelectedItems.Count > 0)
            {
                AddEffectiveDateToList(false);
            }
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (lvEffectiveDates.SelectedItems.Count > 0)
            {
                // Removes the entry by reference, through the row's Tag.
                m_oEffectiveDates.Remove((EffecitveDate)lvEffectiveDates.SelectedItems[0].Tag);
                LoadData();
            }
        }
        #endregion

        private void dtpStartDate_ValueChanged(object sender, EventArgs e)
        {
            // Stops the end picker from offering a date earlier than the start.
            dtpEndDate.MinDate = dtpStartDate.Value;
        }

        private void txtPercent_Enter(object sender, EventArgs e)
        {
            txtPercent.SelectAll();
        }

        /// <summary>
        /// Tag acts as a flag: 1 after the first click has selected all the text, and 0 again on
        /// Leave. Only the first click after focus selects everything; later clicks place the caret
        /// as usual.
        /// </summary>
        private void txtPercent_Click(object sender, EventArgs e)
        {
            if (txtPercent.Tag == null || int.Parse(txtPercent.Tag.ToString()) != 1)
            {
                txtPercent.SelectAll();
                txtPercent.Tag = 1;
            }
        }

        private void txtPercent_Leave(object sender, EventArgs e)
        {
            txtPercent.Tag = 0;
        }
        #endregion
	}
}
