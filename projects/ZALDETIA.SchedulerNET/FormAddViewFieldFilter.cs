/*
 * Edits the list of filter entries for one ViewField in a modal dialog, and the list box is the
 * only place those entries are kept. Filters loads entries into the box and reads them back.
 * IsMandatory and FilterOperand both read and write the Optional checkbox. buttonAdd_Click checks
 * the typed value against the field's column type and the chosen operator, then quotes or
 * reformats it and appends it. It can also add an indented AND/OR line that joins the new entry to
 * the previous one. buttonRemove_Click deletes an expression together with its joining line.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Generic;
using ZALDETIA.View;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Dialog that edits the filter list of one ViewField. Each entry is an operator followed by a
	/// value, and entries are joined by indented AND/OR lines.
	/// </summary>
	public class FormAddViewFieldFilter : System.Windows.Forms.Form
	{
        /// <summary>
        /// Created in the constructors rather than in InitializeComponent. It points the title-bar
        /// help button and F1 at one topic in a compiled help file, and both constructors set it up
        /// the same way.
        /// </summary>
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Views/View_Field_Filters_Form.htm";

        /// <summary>
        /// Its ColumnType and SchedulerFieldType decide whether buttonAdd_Click handles a value as
        /// a date, quoted text or a number.
        /// </summary>
        private ViewField m_oField;
        private System.Windows.Forms.ListBox listBoxFilters;
		private System.Windows.Forms.TextBox textBoxCriteria;
		private System.Windows.Forms.Button buttonAdd;
		private System.Windows.Forms.Button buttonRemove;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.Button buttonOK;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.ComboBox cboOperand;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox cboExpressionOperand;
        private System.Windows.Forms.GroupBox grpFilterToAdd;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label lblLogical;
        private System.Windows.Forms.CheckBox chkOptional;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

		/// <summary>
		/// Builds the controls and help settings only, with no field and no combo box selections.
		/// </summary>
		public FormAddViewFieldFilter()
		{
            InitializeComponent();
            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }

        public FormAddViewFieldFilter(ViewField oField)
		{
			// The controls must exist before the help provider and the selections below can be set
			// on them.
			InitializeComponent();
            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            // buttonAdd_Click indexes both combo boxes by SelectedIndex and reads m_oField. This
            // constructor sets all three; the parameterless one leaves them unset.
            cboOperand.SelectedIndex = 0;
            cboExpressionOperand.SelectedIndex = 0;
            m_oField = oField;
        }

        /// <summary>
        /// Mandatory is simply the inverse of the Optional checkbox.
        /// </summary>
        public bool IsMandatory
        {
            get
            {
				// FilterOperand reads this same checkbox, so IsMandatory true matches
				// FilterOperands.And.
				return !chkOptional.Checked;
            }
            set
            {
                chkOptional.Checked = !value;
            }
        }

        public List<string> Filters
        {
            get
            {
                // A new list is built on every read, so changes to the returned list do not reach
                // the form. The list holds the AND/OR lines and the indentation exactly as
                // displayed.
                List<string> oFilters = new List<String>();
                // Each item is cast to string, which holds because this form only ever adds
                // strings.
                foreach (string sFilter in listBoxFilters.Items)
                {
                    oFilters.Add(sFilter);
                }
                return oFilters;
            }
            set
            {
                // Entries are shown exactly as given, with no validation or re-indentation.
                listBoxFilters.Items.Clear();
                foreach (string sFilter in value)
                {
                    listBoxFilters.Items.Add(sFilter);
                }
                // An empty list disables the AND/OR choice, so the next Add writes no joining
                // line.
                cboExpressionOperand.Enabled = listBoxFilters.Items.Count > 0;
            }
        }

		protected override void Dispose( bool disposing )
		{
			// Releases the designer container's components before the base form cleanup.
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

        /// <summary>
        /// Layout for the dialog. AcceptButton is buttonAdd, so Enter adds a filter instead of
        /// accepting the dialog, and buttonCancel carries DialogResult.Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            this.listBoxFilters = new System.Windows.Forms.ListBox();
            this.textBoxCriteria = new System.Windows.Forms.TextBox();
            this.buttonAdd = new System.Windows.Forms.Button();
            this.buttonRemove = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.buttonOK = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.cboExpressionOperand = new System.Windows.Forms.ComboBox();
            this.cboOperand = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.grpFilterToAdd = new System.Windows.Forms.GroupBox();
            this.chkOptional = new System.Windows.Forms.CheckBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.lblLogical = new System.Windows.Forms.Label();
            this.groupBox1.SuspendLayout();
            this.grpFilterToAdd.SuspendLayout();
            this.SuspendLayout();
            // 
            // listBoxFilters
            // 
            this.listBoxFilters.HorizontalScrollbar = true;
            this.listBoxFilters.Location = new System.Drawing.Point(8, 16);
            this.listBoxFilters.Name = "listBoxFilters";
            this.listBoxFilters.Size = new System.Drawing.Size(200, 95);
            this.listBoxFilters.TabIndex = 0;
            this.listBoxFilters.SelectedIndexChanged += new System.EventHandler(this.listBoxFilters_SelectedIndexChanged);
            // 
            // textBoxCriteria
            // 
            this.textBoxCriteria.Location = new System.Drawing.Point(80, 72);
            this.textBoxCriteria.Name = "textBoxCriteria";
            this.textBoxCriteria.Size = new System.Drawing.Size(176, 20);
            this.textBoxCriteria.TabIndex = 5;
            // 
            // buttonAdd
            // 
            this.buttonAdd.Location = new System.Drawing.Point(184, 116);
            this.buttonAdd.Name = "buttonAdd";
            this.buttonAdd.Size = new System.Drawing.Size(72, 20);
            this.buttonAdd.TabIndex = 8;
            this.buttonAdd.Text = "A&dd";
            this.buttonAdd.Click += new System.EventHandler(this.buttonAdd_Click);
            // 
            // buttonRemove
            // 
            this.buttonRemove.Location = new System.Drawing.Point(136, 116);
            this.buttonRemove.Name = "buttonRemove";
            this.buttonRemove.Size = new System.Drawing.Size(72, 20);
            this.buttonRemove.TabIndex = 1;
            this.buttonRemove.Text = "&Remove";
            this.buttonRemove.Click += new System.EventHandler(this.buttonRemove_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(412, 156);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(96, 23);
            this.buttonCancel.TabIndex = 3;
            this.buttonCancel.Text = "&Cancel";
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // buttonOK
            // 
            this.buttonOK.Location = new System.Drawing.Point(312, 156);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(96, 23);
            this.buttonOK.TabIndex = 2;
            this.buttonOK.Text = "&Accept";
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.listBoxFilters);
            this.groupBox1.Controls.Add(this.buttonRemove);
            this.groupBox1.Location = new System.Drawing.Point(280, 8);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(224, 144);
            this.groupBox1.TabIndex = 1;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Current filters";
            // 
            // cboExpressionOperand
            // 
            this.cboExpressionOperand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboExpressionOperand.Items.AddRange(new object[] {
            "OR",
            "AND"});
            this.cboExpressionOperand.Location = new System.Drawing.Point(80, 16);
            this.cboExpressionOperand.Name = "cboExpressionOperand";
            this.cboExpressionOperand.Size = new System.Drawing.Size(64, 21);
            this.cboExpressionOperand.TabIndex = 1;
            // 
            // cboOperand
            // 
            this.cboOperand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboOperand.Items.AddRange(new object[] {
            "=",
            ">",
            "<",
            ">=",
            "<=",
            "<>",
            "LIKE",
            "NOT LIKE",
            "IS"});
            this.cboOperand.Location = new System.Drawing.Point(80, 44);
            this.cboOperand.Name = "cboOperand";
            this.cboOperand.Size = new System.Drawing.Size(64, 21);
            this.cboOperand.TabIndex = 3;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(8, 100);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(49, 13);
            this.label1.TabIndex = 6;
            this.label1.Text = "Optional:";
            // 
            // grpFilterToAdd
            // 
            this.grpFilterToAdd.Controls.Add(this.chkOptional);
            this.grpFilterToAdd.Controls.Add(this.label3);
            this.grpFilterToAdd.Controls.Add(this.label2);
            this.grpFilterToAdd.Controls.Add(this.lblLogical);
            this.grpFilterToAdd.Controls.Add(this.label1);
            this.grpFilterToAdd.Controls.Add(this.cboOperand);
            this.grpFilterToAdd.Controls.Add(this.buttonAdd);
            this.grpFilterToAdd.Controls.Add(this.cboExpressionOperand);
            this.grpFilterToAdd.Controls.Add(this.textBoxCriteria);
            this.grpFilterToAdd.Location = new System.Drawing.Point(8, 8);
            this.grpFilterToAdd.Name = "grpFilterToAdd";
            this.grpFilterToAdd.Size = new System.Drawing.Size(264, 144);
            this.grpFilterToAdd.TabIndex = 0;
            this.grpFilterToAdd.TabStop = false;
            this.grpFilterToAdd.Text = "Filter to add";
            // 
            // chkOptional
            // 
            this.chkOptional.AutoSize = true;
            this.chkOptional.Location = new System.Drawing.Point(80, 100);
            this.chkOptional.Name = "chkOptional";
            this.chkOptional.Size = new System.Drawing.Size(15, 14);
            this.chkOptional.TabIndex = 7;
            this.chkOptional.UseVisualStyleBackColor = true;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(8, 76);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(61, 13);
            this.label3.TabIndex = 4;
            this.label3.Text = "Filter value:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(8, 48);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(51, 13);
            this.label2.TabIndex = 2;
            this.label2.Text = "Operator:";
            // 
            // lblLogical
            // 
            this.lblLogical.AutoSize = true;
            this.lblLogical.Location = new System.Drawing.Point(8, 20);
            this.lblLogical.Name = "lblLogical";
            this.lblLogical.Size = new System.Drawing.Size(51, 13);
            this.lblLogical.TabIndex = 0;
            this.lblLogical.Text = "Operand:";
            // 
            // FormAddViewFieldFilter
            // 
            this.AcceptButton = this.buttonAdd;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(518, 184);
            this.Controls.Add(this.grpFilterToAdd);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormAddViewFieldFilter";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "View Field Filters";
            this.Load += new System.EventHandler(this.FormAddViewFieldFilter_Load);
            this.groupBox1.ResumeLayout(false);
            this.grpFilterToAdd.ResumeLayout(false);
            this.grpFilterToAdd.PerformLayout();
            this.ResumeLayout(false);

        }

        private void listBoxFilters_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Remove is enabled only while a row is selected.
			if (listBoxFilters.SelectedIndex >= 0)
			{
				buttonRemove.Enabled = true;
            }
            else
            {
                buttonRemove.Enabled = false;
            }
		}

        /// <summary>
        /// Every rejection shows a message and returns without changing the list. A value that
        /// passes is stored as the operator, a space and the converted value.
        /// </summary>
        private void buttonAdd_Click(object sender, System.EventArgs e)
		{
			// Because of the trim, a value made only of spaces counts as empty.
			string sCriteria = textBoxCriteria.Text.Trim();
			if (sCriteria.Length == 0)
			{
                ZALDETIABox.Show("Please insert an expression.", "Error", MessageBoxButtons.OK);
				return;
			}

			// Dates and strings are wrapped in single quotes below, so a quote inside the value
			// would end the literal early.
			if(sCriteria.IndexOf("'") >= 0)
			{
                ZALDETIABox.Show("Invalid character: \"'\".", "Error", MessageBoxButtons.OK);
				return;
			}

            // Date handling covers DateTime columns and schedule-view fields of the listed date
            // kinds. Other schedule-view fields fall to the string or numeric rules.
            bool bTreatAsDate = m_oField.ColumnType == typeof(DateTime) ||
                                (m_oField.ColumnType == typeof(ZALDETIA.View.SortByScheduleViewField) && 
                                 (m_oField.SchedulerFieldType == ZALDETIA.View.SchedulerFieldType.ShopDate ||
                                  m_oField.SchedulerFieldType == ZALDETIA.View.SchedulerFieldType.LastScheduleDate ||
                                  m_oField.SchedulerFieldType == ZALDETIA.View.SchedulerFieldType.LastScheduleShopDate ||
                                  m_oField.SchedulerFieldType == ZALDETIA.View.SchedulerFieldType.StartDate ||
                                  m_oField.SchedulerFieldType == ZALDETIA.View.SchedulerFieldType.LastScheduleStartDate ||
                                  m_oField.SchedulerFieldType == ZALDETIA.View.SchedulerFieldType.LastScheduleStartDateAndTime ||
                                  m_oField.SchedulerFieldType == ZALDETIA.View.SchedulerFieldType.LastScheduleCompletionDateAndTime ||
                                  m_oField.SchedulerFieldType == ZALDETIA.View.SchedulerFieldType.ConstraintDateColumn)
                                );
            // LIKE and NOT LIKE force quoting even on numeric columns. Decimal columns are then
            // rejected outright at 368.
            bool bTreatAsString = m_oField.ColumnType == typeof(string) || m_oField.ColumnType == typeof(TormeVex.Scheduling.WorkOrder) || m_oField.ColumnType == typeof(ZALDETIA.Controls.GroupGrid.SortByQuoteNumber) ||
                                  cboOperand.Items[cboOperand.SelectedIndex].ToString() == "LIKE" ||
                                  cboOperand.Items[cboOperand.SelectedIndex].ToString() == "NOT LIKE" ||
                (m_oField.ColumnType == typeof(ZALDETIA.View.SortByScheduleViewField) &&
                 m_oField.SchedulerFieldType != ZALDETIA.View.SchedulerFieldType.Priority &&
                 m_oField.SchedulerFieldType != ZALDETIA.View.SchedulerFieldType.SchedulingPriority &&
                m_oField.SchedulerFieldType != ZALDETIA.View.SchedulerFieldType.SchedulingAssignedDateColumn &&
                m_oField.SchedulerFieldType != ZALDETIA.View.SchedulerFieldType.QuantityOrdered &&
                 m_oField.SchedulerFieldType != ZALDETIA.View.SchedulerFieldType.QuantityComplete &&
                 m_oField.SchedulerFieldType != ZALDETIA.View.SchedulerFieldType.QuantityPacked &&
                 m_oField.SchedulerFieldType != ZALDETIA.View.SchedulerFieldType.QuantityInventoried &&
                 m_oField.SchedulerFieldType != ZALDETIA.View.SchedulerFieldType.EstimatedHours &&
                 m_oField.SchedulerFieldType != ZALDETIA.View.SchedulerFieldType.BalanceHours
                );
            // Under LIKE or NOT LIKE a decimal column would also pass bTreatAsString and be
            // quoted. This check runs before any conversion, so that quoting never happens.
            if(m_oField.ColumnType == typeof(decimal))
			{
				if (cboOperand.Items[cboOperand.SelectedIndex].ToString() == "LIKE" || cboOperand.Items[cboOperand.SelectedIndex].ToString() == "NOT LIKE")
				{
                    MessageBox.Show("Invalid expression! Can't use LIKE and NOT LIKE operand.", "Validation Error",
					                MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return;
				}
			}

            //	if the criteria is NOT 'NULL'
            // and we want to check for NULL values,
            // through 'IS' operand.
            if (!(cboOperand.Items[cboOperand.SelectedIndex].ToString() == "IS" &&
                sCriteria.Trim() == "NULL"))
            {
                // The date test runs before the string test. Date-type schedule fields also pass
                // the string test, and this order makes them date-checked rather than quoted as
                // text.
                if (bTreatAsDate)
                {
                    // Any text Convert.ToDateTime cannot read lands in the catch and adds nothing.
                    try
                    {
                        // The value is parsed under the current culture, then stored quoted as
                        // month/day/year, whatever the user typed.
                        sCriteria = "'" + Convert.ToDateTime(sCriteria).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "'";
                    }
                    catch
                    {
                        MessageBox.Show("Invalid expression! Please enter a date value.", "Validation Error",
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                }
                else if (bTreatAsString)
                {
                    // The value is wrapped without escaping. The quote check above keeps the
                    // literal well-formed.
                    sCriteria = "'" + sCriteria + "'";
                }
                else
                {
                    try
                    {
                        // This parse only validates. The number is stored exactly as typed, not
                        // reformatted, and the current culture decides the decimal separator.
                        double dValue = Double.Parse(sCriteria);
                    }
                    catch
                    {
                        MessageBox.Show("Invalid expression! Please enter a numeric value.", "Validation Error",
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                }
            }
			if (sCriteria.Length > 0)
			{
				bool bDuplicate = false;
				// The duplicate key is the operator and the stored value with no indent. With IS
				// and NULL the key is "IS NULL", unquoted, while "= 5" on a text column becomes "=
				// '5'".
				string sNewFilter = cboOperand.Items[cboOperand.SelectedIndex].ToString() + " " + sCriteria;

				foreach (object oItem in listBoxFilters.Items)
				{
					// Items carry their indent, so they are trimmed before comparing. Only
					// identical text counts as a duplicate: "= 5" and "= 5.0" are both kept.
					if (((string)oItem).Trim() == sNewFilter)
					{
						bDuplicate = true;
						break;
					}
				} 

				if (!bDuplicate)
				{
					// When enabled, the selected AND/OR line goes in before the expression. It is
					// indented two spaces on an empty list, or two per existing item otherwise.
					if (cboExpressionOperand.Enabled)
					{
                        if (listBoxFilters.Items.Count == 0)
                        {
                            // Empty list: two spaces, so the expression that follows gets two
                            // spaces as well, because the count is then 1.
                            listBoxFilters.Items.Add(new String(' ', 2) + cboExpressionOperand.Items[cboExpressionOperand.SelectedIndex].ToString());
                        }
                        else 
                        {
                            // Example: with three items already listed, the joining line gets six
                            // spaces and the expression after it gets eight.
                            listBoxFilters.Items.Add(new String(' ', listBoxFilters.Items.Count * 2) +
                                cboExpressionOperand.Items[cboExpressionOperand.SelectedIndex].ToString());
                        }
					}
					// Each entry is indented by two spaces per item already in the list, so
					// nesting grows with position. Three adds with OR give "= 5", "  OR", "    >
					// 3". Comparisons below trim first, so the padding is display only.
					listBoxFilters.Items.Add(new String(' ', (listBoxFilters.Items.Count) * 2) + 
						cboOperand.Items[cboOperand.SelectedIndex].ToString() + " " + sCriteria);
					// Only the value box is cleared. The operator, the AND/OR choice and the
					// Optional checkbox keep their settings for the next add.
					textBoxCriteria.Text = String.Empty; 
					// The AND/OR choice is enabled only when an earlier entry exists to join to.
					cboExpressionOperand.Enabled = (listBoxFilters.Items.Count > 0);
				}
				else
				{
                    // Nothing is added for a duplicate. The message shows the value in its stored
                    // form.
                    ZALDETIABox.Show("A filter with value '" + sCriteria + "' has already been added.", "Error", MessageBoxButtons.OK);
				}
			}
			else
			{
                ZALDETIABox.Show("Please enter a valid criteria; empty strings aren't allowed.", "Error", MessageBoxButtons.OK);
			}
		}

		private void buttonRemove_Click(object sender, System.EventArgs e)
		{
			// -1 when nothing is selected.
			int nIndex = listBoxFilters.SelectedIndex;
			// With nothing selected and a single entry left, Remove deletes that entry.
			if (nIndex < 0 && listBoxFilters.Items.Count == 1)
			{
				nIndex = 0;
			}
			// Nothing happens when there is still no index, for example with nothing selected and
			// two or more entries listed.
			if (nIndex >= 0)
			{
                // Selecting an AND/OR line does nothing. Only expression lines can be removed, and
                // each takes its joining operator with it.
                if (listBoxFilters.Items[nIndex].ToString().Trim() != "OR" &&
                    listBoxFilters.Items[nIndex].ToString().Trim() != "AND")
                {
                    // Example: in ["= 5", "  OR", "    > 3"], removing index 2 deletes "    > 3"
                    // and then "  OR", which leaves ["= 5"]. Remaining entries keep their old
                    // indentation.
                    if (nIndex > 0)
                    {
                        // The higher index is removed first, so nIndex - 1 still points at the
                        // AND/OR line joining this expression to the one before it.
                        listBoxFilters.Items.RemoveAt(nIndex);		//	remove expression
                        listBoxFilters.Items.RemoveAt(nIndex - 1);		//	remove logical operand
                    }
                    else
                    {
                        // When the first expression goes, the AND/OR after it moves up to index 0
                        // and is removed next. The following expression then becomes the first.
                        listBoxFilters.Items.RemoveAt(nIndex);		//	remove expression
                        // If the removed expression was the only item, nothing follows it, and
                        // this check stops a second RemoveAt on an empty list.
                        if (listBoxFilters.Items.Count > 0)
                        {
                            listBoxFilters.Items.RemoveAt(nIndex);		//	remove logical operand
                        }
                    }
                    // With the list empty, the next Add writes no AND/OR line.
                    cboExpressionOperand.Enabled = (listBoxFilters.Items.Count > 0);
                }
			}
		}
        
        public ZALDETIA.View.FilterOperands FilterOperand 
        {
			get 
			{
				// Optional, checked, maps to Or. Unchecked maps to And, the state IsMandatory
				// reports as true.
				if (chkOptional.Checked)
				{
					return ZALDETIA.View.FilterOperands.Or;
				}
				else
				{
					return ZALDETIA.View.FilterOperands.And;
				}
			}
			set
			{
				// Only Optional changes the checkbox. Assigning Mandatory leaves it as it is.
				if (value == ZALDETIA.View.FilterOperands.Or)
				{
					chkOptional.Checked = true;
				}
			}
        }

		private void buttonOK_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult closes the form when it is shown modally.
			DialogResult = DialogResult.OK;
		}
	    
		private void buttonCancel_Click(object sender, System.EventArgs e)
		{
			// buttonCancel is also the form's CancelButton, so Escape ends the dialog with the
			// same result.
			DialogResult = DialogResult.Cancel;
		}
        
        private void FormAddViewFieldFilter_Load(object sender, System.EventArgs e)
        {
            // Focus goes to the value box on load, so typing a filter value can start at once.
            textBoxCriteria.Select();
        }
	}
}
