/*
 * Lets the user edit the stored NFRC configuration in a modal dialog: column-name transformation
 * rules, extra-code extraction rules, the twelve extra-code display names and three frame/surface
 * options. The constructor loads the configuration from DataAccess and fills both grids. Each grid
 * row shows readable text, while its Tag holds the actual rule object. Toolbar actions open the
 * sub-dialogs and rebuild rows from the objects they return. On OK,
 * UpdateConfigurationObjectFromUI copies the row tags, check boxes and names back into
 * Configuration, and the configuration's XMLText is saved.
 */
using WeltaRia.DataAccess;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
	public partial class FormNFRCConfiguration : Form
	{
		/// <summary>
		/// Position of colExtraCode in dgvExtraCodeRules (Source 0, Type 1, Search 2, Save 3,
		/// ExtraCode 4); it must change if the designer column order changes.
		/// </summary>
		public const int EXTRA_CODE_NUMBER_INDEX = 4;

		public NFRCConfiguration Configuration;
		/// <summary>
		/// Slot 0 is null so that a rule's ExtraCodeNumber (1 to 12) indexes its text box directly.
		/// </summary>
		private TextBox[] ExtraCodeDisplayNameTextBoxes;
		private EditorAppObject AppObject;


		public FormNFRCConfiguration(Icon Icon, EditorAppObject AppObject, bool UsingDynamicNFRCRatings)
		{
			this.InitializeComponent();

			if (!UsingDynamicNFRCRatings)
			{
				//By default, the table LoadLookups is pointing at is the NFRCRatingsDynamic table.
				//If not using Dynamic Ratings, that tab does not apply until that change is made.
				this.tcConfiguration.TabPages.Remove(this.tpExtraCodeRules);
				this.tcConfiguration.TabPages.Remove(this.tpMiscellaneous);
			}

			// AppObject must be set before the DataAccess call below uses it.
			this.AppObject = AppObject;

			this.ExtraCodeDisplayNameTextBoxes = new TextBox[]
				{
					null,
					this.txtExtraCode1,
					this.txtExtraCode2,
					this.txtExtraCode3,
					this.txtExtraCode4,
					this.txtExtraCode5,
					this.txtExtraCode6,
					this.txtExtraCode7,
					this.txtExtraCode8,
					this.txtExtraCode9,
					this.txtExtraCode10,
					this.txtExtraCode11,
					this.txtExtraCode12
				};

			this.Configuration = this.AppObject.DataAccess.GetNFRCConfiguration();
			this.Icon = Icon;
			this.MinimumSize = this.Size;

			var Cell = new DataGridViewCellStyle()
			{
				Alignment = DataGridViewContentAlignment.MiddleLeft,
				BackColor = SystemColors.Window,
				Font = this.Font,
				ForeColor = SystemColors.ControlText,
				SelectionBackColor = SystemColors.Highlight,
				SelectionForeColor = SystemColors.HighlightText,
				WrapMode = DataGridViewTriState.False,
			};

			var AltCell = new DataGridViewCellStyle()
			{
				BackColor = Color.FromArgb(225, 255, 255),
				ForeColor = SystemColors.ControlText,
				SelectionBackColor = SystemColors.Highlight,
				SelectionForeColor = SystemColors.HighlightText,
			};

			this.dgvColumnMapping.DefaultCellStyle = Cell;
			this.dgvColumnMapping.AlternatingRowsDefaultCellStyle = AltCell;
			this.dgvExtraCodeRules.DefaultCellStyle = Cell;
			this.dgvExtraCodeRules.AlternatingRowsDefaultCellStyle = AltCell;

			// Names are loaded before the rules, because GetExtraCodeNumberText reads these text
			// boxes to build each rule's ExtraCode text.
			for (int i = 1; i <= 12; i++)
				this.ExtraCodeDisplayNameTextBoxes[i].Text = this.Configuration.ExtraCodeDisplayNames[i];

			foreach (var Transformation in this.Configuration.ColumnNameTransformations)
				this.AddColumnMappingRow(Transformation, null);

			foreach (var Rule in this.Configuration.ManufacturerProductCodeRules)
				this.AddExtraCodeRule(Rule, null);

			this.chkUseEmissivitySurface.Checked = this.Configuration.UseEmissivitySurface;
			this.chkUseFrameEmissivity.Checked = this.Configuration.UseFrameEmissivity;
			this.chkUseFrameAbsorptance.Checked = this.Configuration.UseFrameAbsorptance;

			// Set only after the grids are filled; tcConfiguration_SelectedIndexChanged skips its
			// column refresh while this is false, since that handler can run before loading ends.
			this.Initialized = true;

			// Called by hand so the toolbar text, description and button states match the first
			// tab shown.
			this.tcConfiguration_SelectedIndexChanged(null, null);

			using (var g = this.CreateGraphics())
			{
				// Sizes are designed for 96 DPI and scaled by DPI / 96; at 144 DPI the minimum
				// width is 800 * 144 / 96 = 1200.
				this.MinimumSize = new Size(Convert.ToInt32((800.0f * g.DpiY) / 96.0f), 600);

				this.pnlBottom.Height = Convert.ToInt32((46.0f * g.DpiY) / 96.0f);
				this.btnOK.Size = new Size(Convert.ToInt32((70.0f * g.DpiX) / 96.0f), Convert.ToInt32((28.0f * g.DpiY) / 96.0f));
				this.btnCancel.Size = new Size(Convert.ToInt32((70.0f * g.DpiX) / 96.0f), Convert.ToInt32((28.0f * g.DpiY) / 96.0f));
				// Cancel sits 15 pixels from the panel's right edge and OK sits 8 pixels left of
				// Cancel, so OK's position depends on Cancel being placed first.
				this.btnCancel.Location = new Point(this.pnlBottom.Width - 15 - this.btnCancel.Width, 0);
				this.btnOK.Location = new Point(this.btnCancel.Location.X - 8 - this.btnOK.Width, 0);

				this.pnlDescription.Width = this.btnOK.Location.X - 50;

				this.colColumnMappingType.Width = Convert.ToInt32((300.0f * g.DpiY) / 96.0f);
				this.colColumnMappingBeforeText.Width = Convert.ToInt32((150.0f * g.DpiY) / 96.0f);
				this.colAfterText.Width = Convert.ToInt32((150.0f * g.DpiY) / 96.0f);

				this.pnlMiscRight.Width = Convert.ToInt32((330.0f * g.DpiY) / 96.0f);
				this.tableLayoutPanel1.Height = Convert.ToInt32((330.0f * g.DpiY) / 96.0f);
				this.chkUseFrameEmissivity.Location = new Point(this.chkUseEmissivitySurface.Location.X, this.chkUseEmissivitySurface.Location.Y + Convert.ToInt32((26.0f * g.DpiY) / 96.0f));
				this.chkUseFrameAbsorptance.Location = new Point(this.chkUseFrameEmissivity.Location.X, this.chkUseFrameEmissivity.Location.Y + Convert.ToInt32((26.0f * g.DpiY) / 96.0f));
			}
		}

		/// <summary>
		/// Builds the seven display strings for one extraction rule, then adds or inserts the row
		/// with the rule as its Tag; it returns the row index.
		/// </summary>
		private int AddExtraCodeRule(ManufacturerProductCodeRule Rule, int? RowIndex)
		{
			string Source;
			string Type = string.Empty;
			string Search;
			string Save = string.Empty;
			string ExtraCode;
			string Replace;
			string Filter;

			// A delimiter is shown only when it is non-empty and the piece index is not negative;
			// for example, piece 2 of a space-delimited code reads "Piece 2 <sp> delimited".
			if (!string.IsNullOrEmpty(Rule.Delimiter) && Rule.DelimiterPiece >= 0)
			{
				string DisplayDelimiter = Rule.Delimiter;
				DisplayDelimiter = DisplayDelimiter.Replace(" ", "<sp>"); //SHARED-EDITORBACKEND-HTML

				Source = "Piece " + Rule.DelimiterPiece.ToString() + " " + DisplayDelimiter + " delimited";
			}
			else
			{
				Source = "All";
			}

			switch (Rule.SearchType)
			{
				case ManufacturerProductCodeRuleSearchType.Custom: Type = "Custom"; break;
				case ManufacturerProductCodeRuleSearchType.RegEx: Type = "Regex"; break;
				case ManufacturerProductCodeRuleSearchType.Contains: Type = "Contains"; break;
				case ManufacturerProductCodeRuleSearchType.EndsWith: Type = "Ends with"; break;
				case ManufacturerProductCodeRuleSearchType.StartsWith: Type = "Starts with"; break;
				case ManufacturerProductCodeRuleSearchType.None: Type = "All"; break;
			}

			Search = Rule.SearchValue;
			// Spaces are shown as "<sp>" so that leading, trailing or lone spaces stay visible in
			// the grid.
			Search = Search.Replace(" ", "<sp>"); //SHARED-EDITORBACKEND-HTML

			if (Rule.SaveType == ManufacturerProductCodeRuleSaveType.None)
			{
				Save = string.Empty;
			}
			else if (Rule.SaveType == ManufacturerProductCodeRuleSaveType.CaptureGroup)
			{
				// For a capture-group save, SaveValue holds the group, so "1" displays as "Group
				// 1".
				Save = "Group " + Rule.SaveValue;
			}
			else if (Rule.SaveType == ManufacturerProductCodeRuleSaveType.SearchValue)
			{
				Save = "Search value";
			}
			else if (Rule.SaveType == ManufacturerProductCodeRuleSaveType.DirectMatch)
			{
				Save = Rule.SaveValue;
			}

			ExtraCode = this.GetExtraCodeNumberText(Rule);

			// An empty replacement value means the match is removed, shown as "Remove"; "N/A"
			// means no replacement is done.
			if (Rule.DoReplacement)
			{
				if (string.IsNullOrEmpty(Rule.ReplacementValue))
				{
					Replace = "Remove";
				}
				else
				{
					Replace = Rule.ReplacementValue;
					Replace = Replace.Replace(" ", "<sp>"); //SHARED-EDITORBACKEND-HTML
				}
			}
			else
			{
				Replace = "N/A";
			}

			Filter = string.Empty;
			// These checks are ordered: a disabled rule shows "Disabled" whatever its lists hold.
			// Otherwise, both lists null gives "All", and an empty list on either side gives
			// "None". If ProductLines is set, it wins over ManufacturerCodes, e.g. lines {A, B}
			// display as "A;B".
			if (!Rule.Enabled)
			{
				Filter = "Disabled";
			}
			else if (Rule.ProductLines == null && Rule.ManufacturerCodes == null)
			{
				Filter = "All";
			}
			else if ((Rule.ManufacturerCodes != null && Rule.ManufacturerCodes.Count == 0) ||
				(Rule.ProductLines != null && Rule.ProductLines.Count == 0))
			{
				Filter = "None";
			}
			else if (Rule.ProductLines != null)
			{
				Filter = string.Join(";", Rule.ProductLines.ToArray());
			}
			else
			{
				Filter = string.Join(";", Rule.ManufacturerCodes.ToArray());
			}

			return this.AddRowGeneric(this.dgvExtraCodeRules, Rule, RowIndex, Source, Type, Search, Save, ExtraCode, Replace, Filter);
		}

		/// <summary>
		/// Reads the display name live from the text box, so the result reflects unsaved edits on
		/// the Miscellaneous tab. For number 3 named "Color" it returns "Color (3)", with no name
		/// it returns "3", and for 0 or less it returns "None".
		/// </summary>
		private string GetExtraCodeNumberText(ManufacturerProductCodeRule Rule)
		{
			string ExtraCode;

			if (Rule.ExtraCodeNumber > 0)
			{
				ExtraCode = this.ExtraCodeDisplayNameTextBoxes[Rule.ExtraCodeNumber].Text;
				if (string.IsNullOrEmpty(ExtraCode))
				{
					ExtraCode = Rule.ExtraCodeNumber.ToString();
				}
				else
				{
					ExtraCode = ExtraCode + " (" + Rule.ExtraCodeNumber.ToString() + ")";
				}
			}
			else
			{
				ExtraCode = "None";
			}

			return ExtraCode;
		}

		/// <summary>
		/// Builds the type, before-text and after-text columns for one column-name transformation
		/// and adds or inserts its row with the transformation as Tag.
		/// </summary>
		private int AddColumnMappingRow(ColumnNameTransformation Transformation, int? RowIndex)
		{
			var TransType = Transformation.Type;
			string TransformationType = string.Empty;
			string BeforeText = string.Empty;
			string AfterText = string.Empty;

			// These three types take no replacement text, so their after-text stays empty; every
			// other type is treated as a replacement.
			bool IsReplace = true;
			switch (TransType)
			{
				case ColumnNameTransformationType.RemoveSqlCharacters:
				case ColumnNameTransformationType.ToDisplayValue:
			case ColumnNameTransformationType.ToNonConfigValue:
					IsReplace = false;
					break;
			}

			TransformationType = ColumnNameTransformation.GetReadableColumnNameTransformationType(TransType);
			BeforeText = Transformation.BeforeText;
			BeforeText = BeforeText.Replace(" ", "<space>"); //SHARED-EDITORBACKEND-HTML

			if (IsReplace)
			{
				AfterText = Transformation.AfterText;
				if (string.IsNullOrEmpty(AfterText))
				{
					AfterText = "<none>";
				}
			}
			else
			{
				AfterText = string.Empty;
			}

			return this.AddRowGeneric(this.dgvColumnMapping, Transformation, RowIndex, TransformationType, BeforeText, AfterText);
		}

		/// <summary>
		/// Appends when RowIndex is null, using the index Add returns; otherwise it inserts at
		/// RowIndex, which becomes the new row's index. The Tag is the only copy of the rule object
		/// the grid holds; UpdateConfigurationObjectFromUI and CurrentRules read it back.
		/// </summary>
		private int AddRowGeneric(DataGridView Grid, object TagObject, int? RowIndex, params object[] Values)
		{
			int NewRowIndex;
			if (RowIndex.HasValue)
			{
				NewRowIndex = RowIndex.Value;
				Grid.Rows.Insert(RowIndex.Value, Values);
			}
			else
			{
				NewRowIndex = Grid.Rows.Add(Values);
			}

			Grid.Rows[NewRowIndex].Tag = TagObject;

			return NewRowIndex;
		}

		private void btnCancel_Click (object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		/// <summary>
		/// Rebuilds Configuration from the grids in their current row order, so moves, inserts and
		/// deletes take effect here. The column transformations are cleared and refilled in place,
		/// while the rule list is replaced with a new list.
		/// </summary>
		private void UpdateConfigurationObjectFromUI()
		{
			this.Configuration.ColumnNameTransformations.Clear();
			foreach (DataGridViewRow Row in this.dgvColumnMapping.Rows)
			{
				this.Configuration.ColumnNameTransformations.Add((ColumnNameTransformation)Row.Tag);
			}

			this.Configuration.ManufacturerProductCodeRules = this.CurrentRules;

			this.Configuration.UseEmissivitySurface = this.chkUseEmissivitySurface.Checked;
			this.Configuration.UseFrameEmissivity = this.chkUseFrameEmissivity.Checked;
			this.Configuration.UseFrameAbsorptance = this.chkUseFrameAbsorptance.Checked;

			for (int i = 1; i <= 12; i++)
				this.Configuration.ExtraCodeDisplayNames[i] = this.ExtraCodeDisplayNameTextBoxes[i].Text;
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			this.UpdateConfigurationObjectFromUI();

			// Only the XML form of the configuration is passed to DataAccess; Cancel closes
			// without saving, leaving Configuration unsaved.
			this.AppObject.DataAccess.SaveNFRCConfiguration(this.Configuration.XMLText);

			this.DialogResult = DialogResult.OK;
			this.Close();
		}


		private bool Initialized;

		/// <summary>
		/// Set when the rule grid gets a new, edited, moved or deleted row, so the caller can read
		/// it after the dialog closes; column mapping changes and restores do not set it.
		/// </summary>
		public bool HaveExtraCodeChanges { get; private set; }

		/// <summary>
		/// Returns a new list of the rule grid's row tags, in display order, each time it is read.
		/// </summary>
		private List<ManufacturerProductCodeRule> CurrentRules
		{
			get
			{
				List<ManufacturerProductCodeRule> Rules = new List<ManufacturerProductCodeRule>();

				foreach (DataGridViewRow Row in this.dgvExtraCodeRules.Rows)
				{
					Rules.Add((ManufacturerProductCodeRule)Row.Tag);
				}

				return Rules;
			}
		}

		/// <summary>
		/// Returns null on the Miscellaneous tab. Callers other than
		/// UpdateAddEditDeleteUpDownButtons dereference the result, so they depend on the toolbar
		/// being hidden there.
		/// </summary>
		private DataGridView GetSelectedGrid()
		{
			DataGridView Grid = null;

			if (this.tcConfiguration.SelectedTab == this.tpColumnMapping)
			{
				Grid = this.dgvColumnMapping;
			}
			else if (this.tcConfiguration.SelectedTab == this.tpExtraCodeRules)
			{
				Grid = this.dgvExtraCodeRules;
			}

			return Grid;
		}

		/// <summary>
		/// Delete works on any selection, but edit, copy and move need exactly one row. For
		/// example, with 3 rows and row 2 selected, Up is enabled and Down is disabled.
		/// </summary>
		private void UpdateAddEditDeleteUpDownButtons()
		{
			var Grid = this.GetSelectedGrid();

			if (Grid != null)
			{
				int SelectedRows = Grid.SelectedRows.Count;
				this.tsbDelete.Enabled = (SelectedRows > 0);

				bool SingleSelectedRow = SelectedRows == 1;
				this.tsbEdit.Enabled = SingleSelectedRow;
				this.tsbCopy.Enabled = SingleSelectedRow;

				if (SingleSelectedRow)
				{
					int RowIndex = Grid.SelectedRows[0].Index;
					this.tsbUp.Enabled = RowIndex != 0;
					this.tsbDown.Enabled = RowIndex != Grid.Rows.Count - 1;
				}
				else
				{
					this.tsbUp.Enabled = false;
					this.tsbDown.Enabled = false;
				}
			}
		}

		/// <summary>
		/// Adds a rule after the selected row, or appends it. For 5 rows with index 2 selected,
		/// InsertAt is 3; with index 4 selected, InsertAt is null, which appends. RowToCopy comes
		/// from Copy and fills the dialog with a new object built from that row's tag.
		/// </summary>
		private void DoNewRow(DataGridViewRow RowToCopy)
		{
			int AddedIndex = -1;
			var Grid = this.GetSelectedGrid();
			int? InsertAt;

			if (Grid.SelectedRows.Count == 1)
			{
				InsertAt = Grid.SelectedRows[0].Index;
				if (InsertAt == Grid.Rows.Count - 1)
				{
					InsertAt = null;
				}
				else
				{
					InsertAt = InsertAt + 1;
				}
			}
			else
			{
				InsertAt = null;
			}

			if (this.tcConfiguration.SelectedTab == this.tpColumnMapping)
			{
				ColumnNameTransformation Transformation = null;
				if (RowToCopy != null)
				{
					Transformation = new ColumnNameTransformation((ColumnNameTransformation)RowToCopy.Tag);
				}

				using (FormNFRCConfigurationColumnMapping Form = new FormNFRCConfigurationColumnMapping(this.Icon, Transformation))
				{
					if (Form.ShowDialog(this) == DialogResult.OK)
					{
						AddedIndex = this.AddColumnMappingRow(Form.TransformationData, InsertAt);
					}
				}
			}
			else if (this.tcConfiguration.SelectedTab == this.tpExtraCodeRules)
			{
				// Syncs Configuration first so that the rule dialog receives the current rules and
				// display names, not the ones loaded at open.
				this.UpdateConfigurationObjectFromUI();
				ManufacturerProductCodeRule Rule = null;
				if (RowToCopy != null)
				{
					Rule = new ManufacturerProductCodeRule((ManufacturerProductCodeRule)RowToCopy.Tag);
				}

				using (FormNFRCConfigurationExtraCodeRule Form = new FormNFRCConfigurationExtraCodeRule(this.Icon, Rule, this.AppObject, this.Configuration))
				{
					if (Form.ShowDialog(this) == DialogResult.OK)
					{
						AddedIndex = this.AddExtraCodeRule(Form.ExtraCodeRule, InsertAt);
						this.HaveExtraCodeChanges = true;
					}
				}
			}

			// AddedIndex stays -1 when the dialog is cancelled, so the selection is left alone.
			if (AddedIndex >= 0)
			{
				foreach (DataGridViewRow Row in Grid.Rows)
				{
					Row.Selected = (Row.Index == AddedIndex);
				}
			}

			this.UpdateAddEditDeleteUpDownButtons();
		}

		/// <summary>
		/// Replaces the row at Index with one built from the dialog's result; removing before
		/// inserting at the same index keeps the row order.
		/// </summary>
		private void EditRow(DataGridView DGV, DataGridViewRow DGVRow, int Index)
		{
			bool DidEdit = false;

			if (this.tcConfiguration.SelectedTab == this.tpColumnMapping)
			{
				using (FormNFRCConfigurationColumnMapping Form = new FormNFRCConfigurationColumnMapping(this.Icon, (ColumnNameTransformation)DGVRow.Tag))
				{
					DidEdit = (Form.ShowDialog(this) == DialogResult.OK);
					if (DidEdit)
					{
						DGV.Rows.RemoveAt(Index);
						this.AddColumnMappingRow(Form.TransformationData, Index);
					}
				}
			}
			else if (this.tcConfiguration.SelectedTab == this.tpExtraCodeRules)
			{
				//Update this object with any changes to set the grid to the right index for scrolling purposes
				this.UpdateConfigurationObjectFromUI();
				using (FormNFRCConfigurationExtraCodeRule Form = new FormNFRCConfigurationExtraCodeRule(this.Icon, (ManufacturerProductCodeRule)DGVRow.Tag, this.AppObject, this.Configuration))
				{
					DidEdit = (Form.ShowDialog(this) == DialogResult.OK);
					if (DidEdit)
					{
						DGV.Rows.RemoveAt(Index);
						this.AddExtraCodeRule(Form.ExtraCodeRule, Index);
						this.HaveExtraCodeChanges = true;
					}
				}
			}

			if (DidEdit)
			{
				foreach (DataGridViewRow Row in DGV.Rows)
				{
					Row.Selected = (Row.Index == Index);
				}
			}

			this.UpdateAddEditDeleteUpDownButtons();
		}

		/// <summary>
		/// Switches the shared toolbar to the current tab: its extra button reads Test for rules
		/// and Restore for column mapping, and the toolbar is hidden on the Miscellaneous tab.
		/// </summary>
		private void tcConfiguration_SelectedIndexChanged(object sender, EventArgs e)
		{
			bool OperationsVisible = true;
			string Description = string.Empty;

			if (this.tcConfiguration.SelectedTab == this.tpExtraCodeRules)
			{
				this.tsbAdditional.Text = "&Test";

				if (this.Initialized)
				{
					// Refreshes the ExtraCode column so that display names edited on the
					// Miscellaneous tab show up when returning to the rules.
					foreach (DataGridViewRow Row in this.dgvExtraCodeRules.Rows)
					{
						Row.Cells[EXTRA_CODE_NUMBER_INDEX].Value = this.GetExtraCodeNumberText((ManufacturerProductCodeRule)Row.Tag);
					}
				}

				Description = "Enter rules that extract information from the manufacturer product code to an extra code field.";
			}
			else if (this.tcConfiguration.SelectedTab == this.tpColumnMapping)
			{
				this.tsbAdditional.Text = "&Restore";

				Description = "Enter rules to transform CSV column names to SQL Server NFRCRatingsDynamic table column names.";
			}
			else
			{
				OperationsVisible = false;
				Description = string.Empty;
			}

			this.tsMenu.Visible = OperationsVisible;
			this.lblDescription.Text = Description;

			this.UpdateAddEditDeleteUpDownButtons();
		}

		private void DataGridView_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
		{
			int RowIndex = e.RowIndex;
			// A row index of -1 is the header row, which has no rule to edit.
			if (RowIndex >= 0)
			{
				var DGV = (DataGridView)sender;
				var DGVRow = DGV.Rows[RowIndex];
				this.EditRow(DGV, DGVRow, RowIndex);
			}
		}

		private void DataGridView_SelectionChanged(object sender, EventArgs e)
		{
			this.UpdateAddEditDeleteUpDownButtons();
		}

		/// <summary>
		/// Moves the selected row up by removing the row above it and inserting that row at the
		/// selected index. With row 3 selected, row 2 is taken out and the selected row shifts to
		/// 2, and the removed row goes back in at 3. The button is enabled only for a single
		/// selection that is not at index 0.
		/// </summary>
		private void tsbUp_Click(object sender, EventArgs e)
		{
			var Grid = this.GetSelectedGrid();
			var RowIndex = Grid.SelectedRows[0].Index;

			var Row = Grid.Rows[RowIndex - 1];
			Grid.Rows.Remove(Row);
			Grid.Rows.Insert(RowIndex, Row);

			if (Grid == this.dgvExtraCodeRules)
			{
				this.HaveExtraCodeChanges = true;
			}

			this.UpdateAddEditDeleteUpDownButtons();
		}

		/// <summary>
		/// Moves the selected row down by removing the row below it and inserting that row at the
		/// selected index, which pushes the selected row to RowIndex + 1.
		/// </summary>
		private void tsbDown_Click(object sender, EventArgs e)
		{
			var Grid = this.GetSelectedGrid();
			var RowIndex = Grid.SelectedRows[0].Index;

			var Row = Grid.Rows[RowIndex + 1];
			Grid.Rows.Remove(Row);
			Grid.Rows.Insert(RowIndex, Row);

			if (Grid == this.dgvExtraCodeRules)
			{
				this.HaveExtraCodeChanges = true;
			}

			this.UpdateAddEditDeleteUpDownButtons();
		}

		private void tsbNew_Click(object sender, EventArgs e)
		{
			this.DoNewRow(null);
		}

		private void tsbEdit_Click(object sender, EventArgs e)
		{
			var Grid = this.GetSelectedGrid();
			var Row = Grid.SelectedRows[0];
			int Index = Row.Index;

			this.EditRow(Grid, Row, Index);
		}

		private void tsbDelete_Click(object sender, EventArgs e)
		{
			var Grid = this.GetSelectedGrid();

			string Message;
			if (Grid.SelectedRows.Count == 1)
			{
				Message = "Are you sure you want to delete the selected entry?";
			}
			else
			{
				Message = "Are you sure you want to delete the selected entries?";
			}

			if (MessageBox.Show(this, Message, "Delete", MessageBoxButtons.OKCancel) == DialogResult.OK)
			{
				// Selected rows are copied to a list first, because removing rows while
				// enumerating SelectedRows would change that collection during the loop.
				var Rows = new List<DataGridViewRow>();
				foreach (DataGridViewRow Row in Grid.SelectedRows)
				{
					Rows.Add(Row);
				}

				foreach (var Row in Rows)
				{
					Grid.Rows.Remove(Row);
				}

				if (Grid == this.dgvExtraCodeRules)
				{
					this.HaveExtraCodeChanges = true;
				}
			}

			this.UpdateAddEditDeleteUpDownButtons();
		}

		private void tsbAdditional_Click(object sender, EventArgs e)
		{
			if (this.tcConfiguration.SelectedTab == this.tpExtraCodeRules)
			{
				// Test runs the grid's current rules, including unsaved edits, against all values
				// returned by GetAllCPDValues.
				var AllDynamicValues = this.AppObject.DataAccess.GetAllCPDValues(false);
				using (FormNFRCTestExtraCodes Tester = new FormNFRCTestExtraCodes(this.Icon, AllDynamicValues, this.CurrentRules, this.AppObject))
				{
					Tester.ShowDialog(this);
				}
			}
			else if (this.tcConfiguration.SelectedTab == this.tpColumnMapping)
			{
				var Grid = this.GetSelectedGrid();

				if (Grid == this.dgvColumnMapping)
				{
					// Restore discards every column mapping row, including unsaved edits, and
					// replaces them with the defaults only after the user confirms.
					if (MessageBox.Show(this, "This will restore the default settings. Continue?", "Restore Defaults", MessageBoxButtons.OKCancel) == DialogResult.OK)
					{
						Grid.Rows.Clear();
						foreach (ColumnNameTransformation Trans in ColumnNameTransformation.GetDefaultNFRCRatingsColumnNameTransformations())
						{
							this.AddColumnMappingRow(Trans, null);
						}
					}

					this.UpdateAddEditDeleteUpDownButtons();
				}
			}
		}

		/// <summary>
		/// Copy goes through DoNewRow, so the duplicate is opened in the dialog and inserted after
		/// the selected row only if the dialog returns OK.
		/// </summary>
		private void tsbCopy_Click(object sender, EventArgs e)
		{
			var Grid = this.GetSelectedGrid();
			var Row = Grid.SelectedRows[0];

			this.DoNewRow(Row);
		}
	}
}
