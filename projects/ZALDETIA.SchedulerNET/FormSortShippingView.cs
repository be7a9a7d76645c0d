/*
 * A modal dialog lets the user pick up to four sort keys from a list of shipping-view fields, each
 * ascending or descending, and turns the picks into ObjectComparer objects. The caller passes the
 * fields to Initialize, which fills all four drop-downs, and then shows the form. Sort rebuilds
 * the comparer list in slot order and closes with OK. Cancel empties the list and closes. Reset
 * only puts the controls back to "(none)" and ascending. The caller reads Comparers afterwards,
 * and that list object is cleared and refilled rather than replaced, so a reference taken earlier
 * sees later changes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Generic;
using TormeVex;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The four slots share one layout, numbered 1 to 4 from top to bottom: a group box holding a
    /// field drop-down and an Ascending/Descending radio pair.
    /// </summary>
    public class FormSortShippingView : System.Windows.Forms.Form
    {
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";

        /// <summary>
        /// Kept only so InitializeComboBoxes can read it, and it may be null.
        /// </summary>
        private List<ShippingViewField> m_oFields;
        /// <summary>
        /// Holds ObjectComparer items in slot order. It is created on the first Sort or Cancel
        /// click and reused after that.
        /// </summary>
        private ArrayList m_oComparers;

        /// <summary>
        /// Each radio pair sits in its own group box, so checking one button clears only its
        /// partner and not the buttons of other slots.
        /// </summary>
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.RadioButton rbDesc4;
        private System.Windows.Forms.RadioButton rbAsc4;
        private System.Windows.Forms.ComboBox drpSortBy4;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.RadioButton rbDesc3;
        private System.Windows.Forms.RadioButton rbAsc3;
        private System.Windows.Forms.ComboBox drpSortBy3;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.RadioButton rbDesc2;
        private System.Windows.Forms.RadioButton rbAsc2;
        private System.Windows.Forms.ComboBox drpSortBy2;
        private System.Windows.Forms.Button butReset;
        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.Button butSort;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton rbDesc1;
        private System.Windows.Forms.RadioButton rbAsc1;
        private System.Windows.Forms.ComboBox drpSortBy1;
        /// <summary>
        /// Stays null here because the designer code adds no components to it, which is why Dispose
        /// checks it.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public FormSortShippingView()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // The form's Help button and F1 open the introduction topic in the help file.
            hpHelpProvider = new HelpProvider();
            // The title-bar Help button appears only when the minimize and maximize boxes are off,
            // which InitializeComponent arranges.
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }
        /// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Owned components are released only on an explicit dispose, not from a finalizer.
			if( disposing )
			{
				if ( components != null )
					components.Dispose();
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
			this.groupBox4 = new System.Windows.Forms.GroupBox();
			this.rbDesc4 = new System.Windows.Forms.RadioButton();
			this.rbAsc4 = new System.Windows.Forms.RadioButton();
			this.drpSortBy4 = new System.Windows.Forms.ComboBox();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.rbDesc3 = new System.Windows.Forms.RadioButton();
			this.rbAsc3 = new System.Windows.Forms.RadioButton();
			this.drpSortBy3 = new System.Windows.Forms.ComboBox();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.rbDesc2 = new System.Windows.Forms.RadioButton();
			this.rbAsc2 = new System.Windows.Forms.RadioButton();
			this.drpSortBy2 = new System.Windows.Forms.ComboBox();
			this.butReset = new System.Windows.Forms.Button();
			this.butCancel = new System.Windows.Forms.Button();
			this.butSort = new System.Windows.Forms.Button();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.rbDesc1 = new System.Windows.Forms.RadioButton();
			this.rbAsc1 = new System.Windows.Forms.RadioButton();
			this.drpSortBy1 = new System.Windows.Forms.ComboBox();
			this.groupBox4.SuspendLayout();
			this.groupBox3.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox4
			// 
			this.groupBox4.Controls.Add(this.rbDesc4);
			this.groupBox4.Controls.Add(this.rbAsc4);
			this.groupBox4.Controls.Add(this.drpSortBy4);
			this.groupBox4.Location = new System.Drawing.Point(8, 312);
			this.groupBox4.Name = "groupBox4";
			this.groupBox4.Size = new System.Drawing.Size(312, 80);
			this.groupBox4.TabIndex = 13;
			this.groupBox4.TabStop = false;
			this.groupBox4.Text = "Then by";
			// 
			// rbDesc4
			// 
			this.rbDesc4.Location = new System.Drawing.Point(192, 48);
			this.rbDesc4.Name = "rbDesc4";
			this.rbDesc4.Size = new System.Drawing.Size(104, 24);
			this.rbDesc4.TabIndex = 2;
			this.rbDesc4.Text = "Descending";
			// 
			// rbAsc4
			// 
			this.rbAsc4.Checked = true;
			this.rbAsc4.Location = new System.Drawing.Point(192, 24);
			this.rbAsc4.Name = "rbAsc4";
			this.rbAsc4.Size = new System.Drawing.Size(104, 24);
			this.rbAsc4.TabIndex = 1;
			this.rbAsc4.TabStop = true;
			this.rbAsc4.Text = "Ascending";
			// 
			// drpSortBy4
			// 
			this.drpSortBy4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.drpSortBy4.Location = new System.Drawing.Point(16, 24);
			this.drpSortBy4.Name = "drpSortBy4";
			this.drpSortBy4.Size = new System.Drawing.Size(136, 21);
			this.drpSortBy4.TabIndex = 0;
			// 
			// groupBox3
			// 
			this.groupBox3.Controls.Add(this.rbDesc3);
			this.groupBox3.Controls.Add(this.rbAsc3);
			this.groupBox3.Controls.Add(this.drpSortBy3);
			this.groupBox3.Location = new System.Drawing.Point(8, 216);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.Size = new System.Drawing.Size(312, 80);
			this.groupBox3.TabIndex = 12;
			this.groupBox3.TabStop = false;
			this.groupBox3.Text = "Then by";
			// 
			// rbDesc3
			// 
			this.rbDesc3.Location = new System.Drawing.Point(192, 48);
			this.rbDesc3.Name = "rbDesc3";
			this.rbDesc3.Size = new System.Drawing.Size(104, 24);
			this.rbDesc3.TabIndex = 2;
			this.rbDesc3.Text = "Descending";
			// 
			// rbAsc3
			// 
			this.rbAsc3.Checked = true;
			this.rbAsc3.Location = new System.Drawing.Point(192, 24);
			this.rbAsc3.Name = "rbAsc3";
			this.rbAsc3.Size = new System.Drawing.Size(104, 24);
			this.rbAsc3.TabIndex = 1;
			this.rbAsc3.TabStop = true;
			this.rbAsc3.Text = "Ascending";
			// 
			// drpSortBy3
			// 
			this.drpSortBy3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.drpSortBy3.Location = new System.Drawing.Point(16, 24);
			this.drpSortBy3.Name = "drpSortBy3";
			this.drpSortBy3.Size = new System.Drawing.Size(136, 21);
			this.drpSortBy3.TabIndex = 0;
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.rbDesc2);
			this.groupBox2.Controls.Add(this.rbAsc2);
			this.groupBox2.Controls.Add(this.drpSortBy2);
			this.groupBox2.Location = new System.Drawing.Point(8, 120);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(312, 80);
			this.groupBox2.TabIndex = 11;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Then by";
			// 
			// rbDesc2
			// 
			this.rbDesc2.Location = new System.Drawing.Point(192, 48);
			this.rbDesc2.Name = "rbDesc2";
			this.rbDesc2.Size = new System.Drawing.Size(104, 24);
			this.rbDesc2.TabIndex = 2;
			this.rbDesc2.Text = "Descending";
			// 
			// rbAsc2
			// 
			this.rbAsc2.Checked = true;
			this.rbAsc2.Location = new System.Drawing.Point(192, 24);
			this.rbAsc2.Name = "rbAsc2";
			this.rbAsc2.Size = new System.Drawing.Size(104, 24);
			this.rbAsc2.TabIndex = 1;
			this.rbAsc2.TabStop = true;
			this.rbAsc2.Text = "Ascending";
			// 
			// drpSortBy2
			// 
			this.drpSortBy2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.drpSortBy2.Location = new System.Drawing.Point(16, 24);
			this.drpSortBy2.Name = "drpSortBy2";
			this.drpSortBy2.Size = new System.Drawing.Size(136, 21);
			this.drpSortBy2.TabIndex = 0;
			// 
			// butReset
			// 
			this.butReset.Location = new System.Drawing.Point(336, 112);
			this.butReset.Name = "butReset";
			this.butReset.Size = new System.Drawing.Size(75, 23);
			this.butReset.TabIndex = 10;
			this.butReset.Text = "Reset";
			this.butReset.Click += new System.EventHandler(this.butReset_Click);
			// 
			// butCancel
			// 
			this.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.butCancel.Location = new System.Drawing.Point(336, 72);
			this.butCancel.Name = "butCancel";
			this.butCancel.Size = new System.Drawing.Size(75, 23);
			this.butCancel.TabIndex = 9;
			this.butCancel.Text = "Cancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// butSort
			// 
			this.butSort.Location = new System.Drawing.Point(336, 32);
			this.butSort.Name = "butSort";
			this.butSort.Size = new System.Drawing.Size(75, 23);
			this.butSort.TabIndex = 8;
			this.butSort.Text = "Sort";
			this.butSort.Click += new System.EventHandler(this.butSort_Click);
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.rbDesc1);
			this.groupBox1.Controls.Add(this.rbAsc1);
			this.groupBox1.Controls.Add(this.drpSortBy1);
			this.groupBox1.Location = new System.Drawing.Point(8, 24);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(312, 80);
			this.groupBox1.TabIndex = 7;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Sort by";
			// 
			// rbDesc1
			// 
			this.rbDesc1.Location = new System.Drawing.Point(192, 48);
			this.rbDesc1.Name = "rbDesc1";
			this.rbDesc1.Size = new System.Drawing.Size(104, 24);
			this.rbDesc1.TabIndex = 2;
			this.rbDesc1.Text = "Descending";
			// 
			// rbAsc1
			// 
			this.rbAsc1.Checked = true;
			this.rbAsc1.Location = new System.Drawing.Point(192, 24);
			this.rbAsc1.Name = "rbAsc1";
			this.rbAsc1.Size = new System.Drawing.Size(104, 24);
			this.rbAsc1.TabIndex = 1;
			this.rbAsc1.TabStop = true;
			this.rbAsc1.Text = "Ascending";
			// 
			// drpSortBy1
			// 
			this.drpSortBy1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.drpSortBy1.Location = new System.Drawing.Point(16, 24);
			this.drpSortBy1.Name = "drpSortBy1";
			this.drpSortBy1.Size = new System.Drawing.Size(136, 21);
			this.drpSortBy1.TabIndex = 0;
			// 
			// FormSortShippingView
			// 
			this.AcceptButton = this.butSort;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.butCancel;
			this.ClientSize = new System.Drawing.Size(426, 408);
			this.Controls.Add(this.groupBox4);
			this.Controls.Add(this.groupBox3);
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.butReset);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.butSort);
			this.Controls.Add(this.groupBox1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormSortShippingView";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Sort Shipping View";
			this.groupBox4.ResumeLayout(false);
			this.groupBox3.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Passing null still leaves each list with its "(none)" entry. Fields are listed by their
		/// ToString, in the order given.
		/// </summary>
		public void Initialize(List<ShippingViewField> fields)
        {
            // Stored before filling because InitializeComboBoxes reads the field rather than a
            // parameter.
            this.m_oFields = fields;
            this.InitializeComboBoxes();
        }

        private void InitializeComboBoxes()
        {
            string emptyString = "(none)";

            // Clearing first lets Initialize be called again without duplicating entries.
            this.drpSortBy1.Items.Clear();
            this.drpSortBy2.Items.Clear();
            this.drpSortBy3.Items.Clear();
            this.drpSortBy4.Items.Clear();

            // "(none)" must stay at index 0, because Sort and Reset treat that index as "no
            // field".
            this.drpSortBy1.Items.Add(emptyString);
            this.drpSortBy2.Items.Add(emptyString);
            this.drpSortBy3.Items.Add(emptyString);
            this.drpSortBy4.Items.Add(emptyString);

            // With null fields the loop is skipped, and each list holds only "(none)".
            if (this.m_oFields != null)
            {
                for (int i = 0; i < m_oFields.Count; i++)
                {
                    ShippingViewField field = m_oFields[i];

                    // The same field objects are shared by all four lists, so SelectedItem can be
                    // cast straight back to ShippingViewField.
                    this.drpSortBy1.Items.Add(field);
                    this.drpSortBy2.Items.Add(field);
                    this.drpSortBy3.Items.Add(field);
                    this.drpSortBy4.Items.Add(field);
                }
            }
        }

        /// <summary>
        /// Null until Sort or Cancel is clicked, so closing the window by other means can leave it
        /// null. After Cancel it is an empty list.
        /// </summary>
        public ArrayList Comparers
        {
            get { return this.m_oComparers; }
        }

        /// <summary>
        /// Each slot has its own try, so a slot that throws is skipped without stopping the others.
        /// For example, slot 1 = A descending, slot 2 "(none)" and slot 3 = B ascending give the
        /// list [A descending, B ascending].
        /// </summary>
        private void butSort_Click(object sender, System.EventArgs e)
        {
            // Clearing instead of replacing removes rules from an earlier Sort click while keeping
            // the same list object.
            if (m_oComparers == null)
            {
                m_oComparers = new ArrayList();
            }
            else
            {
                m_oComparers.Clear();
            }

            ShippingViewField field;
            ObjectComparer.SortOrders order;
            
            // Sort By 1
            try
            {
                // Index 0 is the "(none)" entry and -1 means nothing is selected, so only a real
                // field adds a rule.
                if (this.drpSortBy1.SelectedIndex > 0)
                {
                    // An index above 0 can only be a ShippingViewField, because only "(none)" is a
                    // string.
                    field = (ShippingViewField)this.drpSortBy1.SelectedItem;

                    // One button of the pair is always checked, since the designer checks
                    // Ascending, so testing only rbAsc1 decides the order.
                    if (rbAsc1.Checked)
                    {
                        order = ObjectComparer.SortOrders.Ascending;
                    }
                    else
                    {
                        order = ObjectComparer.SortOrders.Descending;
                    }

                    // Rules are added in slot order, so slot 1 is the primary key and later slots
                    // only break ties. The same field may be picked in several slots and gives one
                    // rule for each.
                    ObjectComparer oc1 = new ObjectComparer(field.WorkOrderPropertyName, field.ColumnType, order);
                    m_oComparers.Add(oc1);
                }
            }
            catch
            {
            }

            // Sort By 2
            try
            {
                if (this.drpSortBy2.SelectedIndex > 0)
                {
                    field = (ShippingViewField)this.drpSortBy2.SelectedItem;

                    if (rbAsc2.Checked)
                    {
                        order = ObjectComparer.SortOrders.Ascending;
                    }
                    else
                    {
                        order = ObjectComparer.SortOrders.Descending;
                    }

                    ObjectComparer oc2 = new ObjectComparer(field.WorkOrderPropertyName, field.ColumnType, order);
                    m_oComparers.Add(oc2);
                }
            }
            catch
            {
            }

            // Sort By 3
            try
            {
                // Slots 3 and 4 have no index check: with "(none)" selected the cast throws, with
                // nothing selected the member access throws, and either way the empty catch skips
                // the slot.
                field = (ShippingViewField)this.drpSortBy3.SelectedItem;

                if (rbAsc3.Checked)
                {
                    order = ObjectComparer.SortOrders.Ascending;
                }
                else
                {
                    order = ObjectComparer.SortOrders.Descending;
                }

                ObjectComparer oc3 = new ObjectComparer(field.WorkOrderPropertyName, field.ColumnType, order);
                m_oComparers.Add(oc3);
            }
            catch
            {
            }

            // Sort By 4
            try
            {
                field = (ShippingViewField)this.drpSortBy4.SelectedItem;

                if (rbAsc4.Checked)
                {
                    order = ObjectComparer.SortOrders.Ascending;
                }
                else
                {
                    order = ObjectComparer.SortOrders.Descending;
                }

                ObjectComparer oc4 = new ObjectComparer(field.WorkOrderPropertyName, field.ColumnType, order);
                m_oComparers.Add(oc4);
            }
            catch
            {
            }

            // OK tells a caller using ShowDialog that Comparers was just rebuilt. It may still be
            // empty if every slot was "(none)".
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Emptying the list lets callers that read Comparers after a cancel see no rules.
        /// </summary>
        private void butCancel_Click(object sender, System.EventArgs e)
        {
            // Esc also runs this handler, because this button is the form's CancelButton.
            if (m_oComparers != null)
            {
                m_oComparers.Clear();
            }
            else
            {
                m_oComparers = new ArrayList();
            }

            this.Close();
            this.DialogResult = DialogResult.Cancel;
        }

        private void butReset_Click(object sender, System.EventArgs e)
        {
            // Checking each Ascending button unchecks its Descending partner in the same group
            // box.
            this.rbAsc1.Checked = true;
            this.rbAsc2.Checked = true;
            this.rbAsc3.Checked = true;
            this.rbAsc4.Checked = true;

            // Index 0 exists only after Initialize has filled the lists. Before that, this
            // assignment throws.
            this.drpSortBy1.SelectedIndex = 0;
            this.drpSortBy2.SelectedIndex = 0;
            this.drpSortBy3.SelectedIndex = 0;
            this.drpSortBy4.SelectedIndex = 0;
        }
    }
}
