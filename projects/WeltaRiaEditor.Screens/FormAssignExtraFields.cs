/*
 * Shows a grid with one row per question extra field, each offering a combo box of that field's
 * defined values plus a blank entry, preselected with the value already stored for the given
 * question and extra field type. Initialize builds the rows from the loaded field list and the
 * stored values. Accept first runs ValidValues, which highlights required rows left blank. Only
 * when every row passes does TrySave rewrite the stored values and the form close. The Close
 * button leaves stored values unchanged.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Lists every question extra field with a value picker for one question and field type, and
    /// replaces that question's stored values on Accept.
    /// </summary>
    public class FormAssignExtraFields : Form
    {
        private EditorAppObject m_AO = null;
        /// <summary>
        /// Loaded once in Initialize and kept so that ValidValues can read each row's Required flag
        /// after the grid is built.
        /// </summary>
        private List<QuestionExtraField> m_oQuestionExtraFields;
        private Guid m_gQuestionID;
        private QuestionExtraFieldType m_bExtraFieldType;

        private IContainer components = null;
        private Panel panel1;
        private Panel panel2;
        private DataGridView dgvExtraFields;
        private Button btnAccept;
        private Button btnClose;
        private DataGridViewTextBoxColumn FieldName;
        private DataGridViewComboBoxColumn Value;

        public FormAssignExtraFields(EditorAppObject oEAO, Guid questionID, QuestionExtraFieldType Type)
        {
            m_AO = oEAO;
            m_gQuestionID = questionID;
            m_bExtraFieldType = Type;
            // InitializeComponent must run first, because Initialize fills dgvExtraFields and sets
            // btnAccept, and both exist only after it has run.
            InitializeComponent();
            Initialize();
        }

        private void Initialize()
        {
            if (m_AO != null && m_AO.AppIcon != null)
            {
                Icon = m_AO.AppIcon;
            }
            // In test-only mode Accept stays disabled, so edits can never be saved.
            btnAccept.Enabled = !m_AO.IsTestOnlyMode;
            m_oQuestionExtraFields = m_AO.DataAccess.LoadAllQuestionExtraFields();
            dgvExtraFields.AutoGenerateColumns = false;
            // Values are fetched for the whole field type and then narrowed to this question.
            QuestionExtraValueList Saved = m_AO.DataAccess.GetQuestionExtraValues(m_bExtraFieldType);
            //load list of Extra values of the current question
            Saved = Saved.SubsetByQuestion(m_gQuestionID);

            foreach (QuestionExtraField oExtraField in m_oQuestionExtraFields)
            {
                DataGridViewRow oRow = new DataGridViewRow();
                oRow.CreateCells(dgvExtraFields);
                // Cells 0 and 1 follow the column order FieldName, Value set in
                // InitializeComponent.
                oRow.Cells[0].Value = oExtraField.Name;
                DataGridViewComboBoxCell oCell = (DataGridViewComboBoxCell)oRow.Cells[1];
                // The blank entry lets the user clear a field; blank values are not stored.
                oCell.Items.Add("");
                foreach (QuestionExtraFieldValue oVal in oExtraField.Values)
                {
                    oCell.Items.Add(oVal.Value);
                }

                // Only the first saved value with this field name is shown.
                QuestionExtraValue oQuestionValue = Saved.Find(x => x.FieldName == oExtraField.Name);
                if (oQuestionValue != null)
                {
                    // A saved value no longer among the field's defined values is still offered,
                    // because a combo cell whose value is not in its Items raises a grid data
                    // error.
                    if (!oCell.Items.Contains(oQuestionValue.Value))
                        oCell.Items.Add(oQuestionValue.Value);
                    oCell.Value = oQuestionValue.Value;
                }
                dgvExtraFields.Rows.Add(oRow);
            }
        }

        /// <summary>
        /// Returns false only when validation fails, and then nothing is deleted or written;
        /// otherwise it rewrites the stored values and returns true.
        /// </summary>
        private bool TrySave()
        {
            if (ValidValues())
            {
                // All stored values for this question and type are removed before the non-blank
                // rows are written, so a field cleared in the grid ends with no value. This runs
                // only after validation passes.
                m_AO.DataAccess.DeleteQuestionExtraValues(m_gQuestionID, m_bExtraFieldType, 0);

                foreach (DataGridViewRow oRow in dgvExtraFields.Rows)
                {
                    // The cell value is cast to string, so both the blank combo entry and a cell
                    // never given a value fail IsNullOrEmpty and are not written.
                    if (oRow.Cells["FieldName"].Value != null && !string.IsNullOrEmpty((string)oRow.Cells["Value"].Value))
                    {
                        m_AO.DataAccess.AddEditQuestionExtraValues(m_gQuestionID, m_bExtraFieldType, oRow.Cells["FieldName"].Value.ToString(), oRow.Cells["Value"].Value.ToString(), 0);
                    }
                }
                
            }
            else
            {
                MessageBox.Show(Strings.ExtraFieldsMarkedRequireData, Text);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Checks every row and colours it. For example, with three rows where only the second is
        /// required and left blank, the second row turns OrangeRed, the others are reset to the
        /// default colour, and the method returns false.
        /// </summary>
        private bool ValidValues()
        {
            bool ok = true;
            bool isValid = false;
            foreach (DataGridViewRow row in dgvExtraFields.Rows)
            {
                // Takes the first field whose name matches the row's read-only FieldName cell,
                // which Initialize filled from this same list.
                QuestionExtraField FileExtraField = m_oQuestionExtraFields.Find(x => x.Name == row.Cells["FieldName"].Value.ToString());
                isValid = false;
                if (FileExtraField.Required)
                {
                    if (row.Cells["Value"].Value != null && row.Cells["Value"].Value.ToString() != string.Empty)
                    {
                        isValid = true;
                    }
                }
                else
                {
                    isValid = true;
                }

                // The loop does not stop at the first failure, so every required row left blank
                // gets highlighted at once.
                if (!isValid)
                {
                    row.DefaultCellStyle.BackColor = System.Drawing.Color.OrangeRed;
                    ok = false;
                }
                else
                {
                    row.DefaultCellStyle.BackColor = System.Drawing.Color.Empty;
                }
            }
            return ok;
        }

        /// <summary>
        /// When saving fails, the form stays open with the blank required rows highlighted so the
        /// user can complete them.
        /// </summary>
        private void btnAccept_Click(object sender, EventArgs e)
        {
            if (TrySave())
            {
                Close();
            }
        }

        /// <summary>
        /// Closes without writing anything, so any edits made in the grid are dropped.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The columns are named "FieldName" and "Value", the keys TrySave and ValidValues use to
        /// read cells. Adding rows by the user is off, so the grid holds only the rows Initialize
        /// adds.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormAssignExtraFields));
            this.panel1 = new Panel();
            this.dgvExtraFields = new DataGridView();
            this.FieldName = new DataGridViewTextBoxColumn();
            this.Value = new DataGridViewComboBoxColumn();
            this.panel2 = new Panel();
            this.btnAccept = new Button();
            this.btnClose = new Button();
            this.panel1.SuspendLayout();
            ((ISupportInitialize)(this.dgvExtraFields)).BeginInit();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.dgvExtraFields);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // dgvExtraFields
            // 
            this.dgvExtraFields.AllowUserToAddRows = false;
            this.dgvExtraFields.AllowUserToDeleteRows = false;
            this.dgvExtraFields.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvExtraFields.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvExtraFields.Columns.AddRange(new DataGridViewColumn[] {
            this.FieldName,
            this.Value});
            resources.ApplyResources(this.dgvExtraFields, "dgvExtraFields");
            this.dgvExtraFields.EditMode = DataGridViewEditMode.EditOnEnter;
            this.dgvExtraFields.Name = "dgvExtraFields";
            this.dgvExtraFields.RowHeadersVisible = false;
            // 
            // FieldName
            // 
            resources.ApplyResources(this.FieldName, "FieldName");
            this.FieldName.Name = "FieldName";
            this.FieldName.ReadOnly = true;
            // 
            // Value
            // 
            resources.ApplyResources(this.Value, "Value");
            this.Value.Name = "Value";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.btnAccept);
            this.panel2.Controls.Add(this.btnClose);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // btnAccept
            // 
            resources.ApplyResources(this.btnAccept, "btnAccept");
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.UseVisualStyleBackColor = true;
            this.btnAccept.Click += new EventHandler(this.btnAccept_Click);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new EventHandler(this.btnClose_Click);
            // 
            // FormAssignExtraFields
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panel2);
            this.Name = "FormAssignExtraFields";
            this.panel1.ResumeLayout(false);
            ((ISupportInitialize)(this.dgvExtraFields)).EndInit();
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
