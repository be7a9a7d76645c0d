/*
 * Lets the user pick one question condition type from a grid bound to AvailableQuestionTypes.
 * Callers fill that list before showing the dialog and read SelectedQuestionConditionType after it
 * closes with OK. A double-click or Enter in the grid acts like the OK button.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using WeltaRiaEditor.RuleBuilder.BusinessLogic;
using WeltaRiaEditor.RuleBuilder.Core;
using ZALDETIA.Language;

namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
	public partial class SelectQuestionTypeForm : Form
	{
		#region Fields
		private BindingList<KeyValuePair<string, QuestionConditionTypes>> oAvailableQuestionTypes = new BindingList<KeyValuePair<string, QuestionConditionTypes>>();
		#endregion

		#region Constructor
		public SelectQuestionTypeForm()
		{
			InitializeComponent();

			dgvQuestionTypes.AutoGenerateColumns = false;
			// Only the string Key is shown; the enum Value stays on the bound item and is read
			// back from the current row.
			dgvQuestionTypes.Columns["colmQuestionType"].DataPropertyName = "Key";
			dgvQuestionTypes.DataSource = this.AvailableQuestionTypes;
		}
		#endregion

		#region Properties
		public BindingList<KeyValuePair<string, QuestionConditionTypes>> AvailableQuestionTypes
		{
			get 
			{ 
				return oAvailableQuestionTypes; 
			}
		}

		public QuestionConditionTypes SelectedQuestionConditionType
		{
			get
			{
				// Needs a current row, so the list must not be empty when this is read.
				return ((KeyValuePair<string, QuestionConditionTypes>)this.dgvQuestionTypes.CurrentRow.DataBoundItem).Value;
			}
		}
		#endregion

		#region Event Handlers
		private void btnOK_Click(object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		private void dgvQuestionTypes_CellMouseDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
		{
			this.AcceptButton.PerformClick();
		}

		private void dgvQuestionTypes_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				e.Handled = true;
				// Suppressing Enter stops the grid from moving to the next row before OK reads the
				// current row.
				e.SuppressKeyPress = true;
				this.AcceptButton.PerformClick();
			}
		}
		#endregion
	}
}
