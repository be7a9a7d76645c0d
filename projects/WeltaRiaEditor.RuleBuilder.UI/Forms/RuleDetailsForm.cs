/*
 * Hosts the rule detail control in a dialog: setting SourceRuleDefinition to a different rule
 * loads it into the control, reports any load errors and shows only the buttons that fit the
 * rule's type. Save validates through the control and then writes the edits back into the same
 * rule object. The custom function and detail drawing buttons each try to take an edit lock
 * through the shared app object and open their dialog read-only when the lock is refused. Save and
 * Cancel set DialogResult and then dispose the form themselves.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.IO.IsolatedStorage;
using WeltaRiaEditor.RuleBuilder.BusinessLogic;
using WeltaRiaEditor.RuleBuilder.Core;

namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
	/// <summary>
	/// Form that houses RuleDetailsControl.
	/// </summary>
	public partial class RuleDetailsForm : Form
	{
		#region Fields
		private RuleDefinition oSourceRuleDef;
		private EditorAppObject _appObject;
		#endregion

		#region Constructor
		public RuleDetailsForm(bool readOnly, EditorAppObject appObject)
		{
			InitializeComponent();
			_appObject = appObject;
            // The control gets the app object before any rule is loaded into it.
            oRuleDetailsControl.Initialize(_appObject);
			// Stays null until a caller assigns a form; until then the table lookup event does
			// nothing.
			AddEditTableLookup = null;
			
			// Read-only mode only disables these buttons; whether they are visible is still
			// decided later, when a rule is set.
			if (readOnly)
			{
				btnSave.Enabled = false;
				btnCustomFunctions.Enabled = false;
				btnDetailDrawings.Enabled = false;
			}
		}
		#endregion

		#region Properties
		public Form AddEditTableLookup
		{
			get;
			set;
		}
		#endregion

		#region Methods
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            TormeVex.UIHelper.ScaleRemainingControls(this, factor);
        }
        
        /// <summary>
		/// Sets/gets the rule to edit.
		/// </summary>
		public RuleDefinition SourceRuleDefinition
		{
			get
			{
				return oSourceRuleDef;
			}
			set
			{
				// Assigning the same rule object again does not reload the control, so edits
				// already made in the control are kept.
				if (oSourceRuleDef != value)
				{
					oSourceRuleDef = value;
					OnSourceRuleChanged();
				}
			}
		}

		protected virtual void OnSourceRuleChanged()
		{
            RuleDetailLoadErrorManager oLoadErrMgr = new RuleDetailLoadErrorManager();

			// A failed load still leaves the form open; every message the manager collected is
			// listed under the loading error heading.
			if (!oRuleDetailsControl.LoadRuleDetails(this.SourceRuleDefinition, ref oLoadErrMgr))
			{
				StringBuilder st = new StringBuilder(Strings.RuleDetailsLoadingError);
				st.AppendLine().AppendLine(string.Join(Environment.NewLine, oLoadErrMgr.ErrorMessages));
				MessageBox.Show(st.ToString(), this.Text, MessageBoxButtons.OK);
			}

			btnDetailDrawings.Visible = (this.SourceRuleDefinition.RuleType == SimpleRuleTypes.DetailDrawings);
			btnCustomFunctions.Visible = CustomFunction.RuleTypeSupportsAnyCustomFunctions(this.SourceRuleDefinition.RuleType);
		}
		#endregion

		#region Event Handlers
		private void btnSave_Click(object sender, EventArgs e)
		{
			RuleDetailValidationErrorManager oErrMgr = new RuleDetailValidationErrorManager();

			// validate first
			if (!oRuleDetailsControl.AreRuleDetailsValid(this.SourceRuleDefinition, ref oErrMgr))
			{
				// If validation fails without any messages, nothing is shown and the dialog stays
				// open.
				if (oErrMgr.ErrorMessages.Length > 0)
				{
					StringBuilder st = new StringBuilder(Strings.InvalidRuleMsg);
					st.AppendLine().AppendLine(string.Join(Environment.NewLine, oErrMgr.ErrorMessages));
					MessageBox.Show(this, st.ToString(), this.Text, MessageBoxButtons.OK);
				}
			}
			else
			{
				RuleDetailSaveErrorManager oSaveErr = new RuleDetailSaveErrorManager();
				if (!oRuleDetailsControl.SaveDetailsToRule(SourceRuleDefinition, ref oSaveErr))
				{
					StringBuilder st = new StringBuilder(Strings.SaveRuleError);
					st.AppendLine().AppendLine(string.Join(Environment.NewLine, oSaveErr.ErrorMessages));
					MessageBox.Show(this, st.ToString(), this.Text, MessageBoxButtons.OK);
					// After a failed save, a model rule keeps the dialog open so the user can try
					// again; any other rule type closes with Cancel.
					if (this.SourceRuleDefinition.RuleType != SimpleRuleTypes.ModelRule)
					{
						this.DialogResult = DialogResult.Cancel;
					}
					else
					{
						return;
					}
				}
				else
				{
					this.DialogResult = DialogResult.OK;
				}
				// Both the successful save and the failed non-model save end here and close the
				// form.
				this.Dispose();
			}
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Dispose();
		}

		private void btnCustomFunctions_Click(object sender, EventArgs e)
		{
			// Stays 0 for rules that are not pricing rules; only pricing rules lock and open
			// custom functions for a price book.
			int iPriceBookId = 0;
			Lock oEditLock;

			if (RuleDefinition.IsPricingRule(this.oSourceRuleDef.RuleType))
			{
				iPriceBookId = this.oSourceRuleDef.PriceBookID;
				oEditLock = LockHelper.CreatePricingCustomFunctionLock(iPriceBookId, _appObject.UserID, _appObject.UserName);
			}
			else
			{
				oEditLock = LockHelper.CreateCustomFunctionLock(this.oSourceRuleDef.RuleType, _appObject.UserID, _appObject.UserName);
			}

			// A lock that is not obtained makes the custom function dialog read-only.
			bool readOnly = !oEditLock.ProcessLock(_appObject.DataAccess, false);            

			using (frmCustomFunctions frm = new frmCustomFunctions(this.oSourceRuleDef.RuleType, iPriceBookId, readOnly, _appObject.ChangeControl, _appObject.DataAccess))
			{
				frm.Icon = this.Icon;
				frm.ShowDialog(this);
			}

			// Unlock and reload only when this form took the lock, so a lock held by someone else
			// is left alone.
			if (!readOnly)
			{
				oEditLock.ProcessUnLock(_appObject.DataAccess);
				this.oRuleDetailsControl.ReloadCustomFunctions();
			}
		}

		private void btnDetailDrawings_Click(object sender, EventArgs e)
		{
			Lock oEditLock = LockHelper.CreateDetailDrawingsLock(_appObject.UserID, _appObject.UserName);
			bool readOnly = !oEditLock.ProcessLock(_appObject.DataAccess, false);

			using (DetailDrawingsForm frm = new DetailDrawingsForm(readOnly, _appObject.DataAccess))
			{
				frm.Icon = this.Icon;
				frm.ShowDialog(this);
			}

			if (!readOnly)
			{
				oEditLock.ProcessUnLock(_appObject.DataAccess);
				// Custom functions are reloaded here too, after the detail drawings dialog closes.
				this.oRuleDetailsControl.ReloadCustomFunctions();
			}

		}

		private void oRuleDetailsControl_AddEditTableLookupClicked(object sender, EventArgs e)
		{
			if (AddEditTableLookup != null)
			{
				try
				{
					// The wait cursor is restored in finally, even if ShowDialog throws.
					Cursor.Current = Cursors.WaitCursor;
					AddEditTableLookup.ShowDialog(this);
				}
				finally
				{
					Cursor.Current = Cursors.Default;
				}
			}

		}
		
		#endregion
	}
}
