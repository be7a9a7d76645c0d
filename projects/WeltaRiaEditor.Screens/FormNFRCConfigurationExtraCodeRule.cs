/*
 * Edits a single extra-code extraction rule in a dialog. The constructor copies an existing
 * ManufacturerProductCodeRule, or defaults when there is none, into the controls. The change
 * handlers keep control visibility in step and re-run SetOKButtonEnabled, so OK can be clicked
 * only while the source, search, save and extra-code choices form a complete rule. The
 * manufacturer-code and product-line filters live in two lists kept apart from the rule: DoChoose
 * replaces them from a chooser dialog, and FilterCurrentProductLinesForCurrentManufacturers drops
 * product lines whose prefix no longer matches. The ExtraCodeRule property then builds a fresh
 * rule from the controls and those lists.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;

namespace WeltaRiaEditor
{
	public class FormNFRCConfigurationExtraCodeRule : Form
	{
		private System.ComponentModel.IContainer components = null;

		#region Constructors

		/// <summary>
		/// CurrentConfiguration.ExtraCodeDisplayNames is read at indices 1 through 12 to label the
		/// extra-code choices. Rule may be null, which leaves the form on full-data source with no
		/// filters.
		/// </summary>
		public FormNFRCConfigurationExtraCodeRule(Icon FormIcon, ManufacturerProductCodeRule Rule, EditorAppObject appObject, NFRCConfiguration CurrentConfiguration)
		{
			InitializeComponent();
			this.Icon = FormIcon;

			this.AppObject = appObject;

            // Wire up the save options
            radNone.Tag = ManufacturerProductCodeRuleSaveType.DontSave;
            // ExtraCodeRule casts these Tag values back to a save type, so each radio must keep
            // its matching tag.
            radSearchValue.Tag = ManufacturerProductCodeRuleSaveType.SaveSearchValue;
            radSaveExplicitValue.Tag = ManufacturerProductCodeRuleSaveType.SaveExplicitValue;
            radGroup.Tag = ManufacturerProductCodeRuleSaveType.SaveGroup;

            // Wire up extra code values in ascending order
            cboExtraCode.Items.Add(string.Empty);
            // Item 0 is a blank entry, so the option for code i lands at index i. The rest of the
            // form treats SelectedIndex as the extra-code number and index 0 as no choice.
            for (int i = 1; i <= 12; i++)
                cboExtraCode.Items.Add(new ExtraCodeOption(i, CurrentConfiguration.ExtraCodeDisplayNames[i]));

            // Wire up search types
            this.cboSearchType.Items.Add(SEARCH_TYPE_CONTAINS);
            this.cboSearchType.Items.Add(SEARCH_TYPE_STARTS_WITH);
            this.cboSearchType.Items.Add(SEARCH_TYPE_ENDS_WITH);
            this.cboSearchType.Items.Add(SEARCH_TYPE_ALL);
            this.cboSearchType.Items.Add(SEARCH_TYPE_REGEX);
            this.cboSearchType.Items.Add(SEARCH_TYPE_CUSTOM);

            // Update UI if rule exists
            if (Rule != null)
            {
                // Source naming, piece naming, or named data
                if (Rule.UsesDelimitedPiece)
                {
                    // Piece naming
                    this.radSourcePiece.Checked = true;
                    // The radSourcePiece handler has already enabled these boxes. Each assignment
                    // also fires a TextChanged handler that re-runs the OK check.
                    this.txtSourceDelimiter.Text = Rule.Delimiter;
                    this.txtSourcePieceNumber.Text = Rule.DelimiterPiece.ToString();
                }
                else
                    // Named data
                    this.radSourceFullData.Checked = true;

                // Search Type
                switch (Rule.SearchType)
                {
                    // Selecting an item fires cboSearchType_SelectedIndexChanged, which sets
                    // whether the search box is enabled and whether radGroup is visible. A search
                    // type matching no case leaves nothing selected.
                    case ManufacturerProductCodeRuleSearchType.Contains:
                        this.cboSearchType.SelectedItem = SEARCH_TYPE_CONTAINS;
                        break;
                    case ManufacturerProductCodeRuleSearchType.Custom:
                        this.cboSearchType.SelectedItem = SEARCH_TYPE_CUSTOM;
                        break;
                    case ManufacturerProductCodeRuleSearchType.EndsWith:
                        this.cboSearchType.SelectedItem = SEARCH_TYPE_ENDS_WITH;
                        break;
                    case ManufacturerProductCodeRuleSearchType.RegEx:
                        this.cboSearchType.SelectedItem = SEARCH_TYPE_REGEX;
                        break;
                    case ManufacturerProductCodeRuleSearchType.StartsWith:
                        this.cboSearchType.SelectedItem = SEARCH_TYPE_STARTS_WITH;
                        break;
                    case ManufacturerProductCodeRuleSearchType.All:
                        this.cboSearchType.SelectedItem = SEARCH_TYPE_ALL;
                        break;
                }

                // Search value
                this.txtSearchValue.Text = Rule.SearchValue;

                // Regular expression groups are only used with regular expressions
                radGroup.Visible = Rule.SearchType == ManufacturerProductCodeRuleSearchType.RegEx;

                // Save options
                switch (Rule.SaveType)
                {
                    // Don't save
                    case ManufacturerProductCodeRuleSaveType.DontSave:
                        this.radNone.Checked = true;
                        break;

                    // Group capture in regular expressions
                    case ManufacturerProductCodeRuleSaveType.SaveGroup:
                        // A saved SaveGroup is restored only when the search type is RegEx.
                        // Otherwise no save radio is checked, and OK stays disabled until one is
                        // picked.
                        if (Rule.SearchType == ManufacturerProductCodeRuleSearchType.RegEx)
                            this.radGroup.Checked = true;
                        break;

                    // Save explicit value
                    case ManufacturerProductCodeRuleSaveType.SaveExplicitValue:
                        radSaveExplicitValue.Checked = true;
                        break;

                    // Save search value
                    case ManufacturerProductCodeRuleSaveType.SaveSearchValue:
                        this.radSearchValue.Checked = true;
                        this.txtSaveValue.Text = string.Empty;
                        break;
                }

                // Save value and lfag
                if (radGroup.Checked || radSaveExplicitValue.Checked)
                {
                    // SaveValue holds the explicit value or the regex group, and the box is shown
                    // only for these two options (see SetSaveVisibility).
                    this.txtSaveValue.Text = Rule.SaveValue;
                }

                // Extra Code Number, as the combo box's selected index so it gets a name
                if (Rule.ExtraCodeNumber > 0)
                    this.cboExtraCode.SelectedIndex = Rule.ExtraCodeNumber;
                else
                    this.cboExtraCode.SelectedItem = string.Empty;

                // Replacement Behavior
                this.chkDoReplacement.Checked = Rule.DoReplacement;
                if (Rule.DoReplacement)
                {
                    this.txtReplacementValue.Text = Rule.ReplacementValue;
                    this.txtReplacementValue.Enabled = true;
                }
                else
                {
                    this.txtReplacementValue.Text = string.Empty;
                    this.txtReplacementValue.Enabled = false;
                }

                // Filtering
                this.CurrentManufacturerCodes = (Rule.ManufacturerCodes == null ? null : new List<string>(Rule.ManufacturerCodes));
                this.CurrentProductLines = (Rule.ProductLines == null ? null : new List<string>(Rule.ProductLines));
                // Product lines stored with the rule are pruned against the rule's manufacturer
                // codes before being shown.
                FilterCurrentProductLinesForCurrentManufacturers();

                // Enabled
                this.chkDisableRule.Checked = !Rule.Enabled;
            }

            // No rule, defaults
            else
            {
                // Null filters display as "All" in both boxes.
                this.CurrentManufacturerCodes = null;
                this.CurrentProductLines = null;

                // Source naming defaults as full named data
                this.radSourceFullData.Checked = true;
                this.chkDisableRule.Checked = false;
            }

            // Set save visibility to reflect internal state
            this.SetSaveVisibility();

            // Set Manufacturer Codes & Product Lines Text
            this.SetManufacturerIdentifiersAndProductCodesText();

            // Set OK button enabled
            this.SetOKButtonEnabled();
        }

        /// <summary>
        /// A null list shows "All", an empty list "None", and otherwise the entries joined by
        /// semicolons, e.g. ["ABC","XYZ"] gives "ABC;XYZ". When the manufacturer text is "None",
        /// the product-line box reuses that text, so both boxes read "None" whatever the
        /// product-line list holds.
        /// </summary>
        public void SetManufacturerIdentifiersAndProductCodesText()
        {
            // Mfr codes
            string CodesText;
            if (this.CurrentManufacturerCodes == null)
                CodesText = "All";
            else if (this.CurrentManufacturerCodes.Count == 0)
                CodesText = "None";
            else
                CodesText = string.Join(";", this.CurrentManufacturerCodes.ToArray());

            this.txtManufacturerCodes.Text = CodesText;

            // Only if mfr codes does not indicate "none"
            if (CodesText != "None")
            {
                // Product lines
                if (this.CurrentProductLines == null)
                    CodesText = "All";
                else if (this.CurrentProductLines.Count == 0)
                    CodesText = "None";
                else
                    CodesText = string.Join(";", this.CurrentProductLines.ToArray());
            }
            this.txtProductLines.Text = CodesText;

		}

		#endregion

		#region Search Types

        /// <summary>
        /// Each display text is also the key that the constructor, ExtraCodeRule and
        /// cboSearchType_SelectedIndexChanged switch on when mapping to and from
        /// ManufacturerProductCodeRuleSearchType.
        /// </summary>
        public const string SEARCH_TYPE_CONTAINS = "Contains";
        public const string SEARCH_TYPE_STARTS_WITH = "Starts with";
        public const string SEARCH_TYPE_ENDS_WITH = "Ends with";
        public const string SEARCH_TYPE_REGEX = "Regex";
        public const string SEARCH_TYPE_CUSTOM = "Custom";
        public const string SEARCH_TYPE_ALL = "Entire text";

		#endregion

		#region Properties

		// Rule for extra codes
		public ManufacturerProductCodeRule ExtraCodeRule
		{
			// Each read builds a new rule from whatever the controls hold at that moment; nothing
			// is cached.
			get
			{
				ManufacturerProductCodeRule NewRule = new ManufacturerProductCodeRule();

				// Source information
				if (radSourceFullData.Checked)
				{
					// A full-data source is stored as an empty delimiter with piece -1.
					NewRule.Delimiter = string.Empty;
					NewRule.DelimiterPiece = -1;
				}
				else
				{
                    NewRule.Delimiter = txtSourceDelimiter.Text;
                    // OK is enabled only when this text parses to a positive integer, so after OK
                    // the parse succeeds; e.g. "2" gives piece 2.
                    NewRule.DelimiterPiece = int.Parse(txtSourcePieceNumber.Text);
				}

				// Search type
                ManufacturerProductCodeRuleSearchType SearchType = ManufacturerProductCodeRuleSearchType.Custom;
                string cboSearchTypeStr = cboSearchType.SelectedItem.ToString();
                // If the selected text matches none of the constants, SearchType keeps its Custom
                // default.
                switch (cboSearchTypeStr)
                {
                    case SEARCH_TYPE_CONTAINS:
                        SearchType = ManufacturerProductCodeRuleSearchType.Contains;
                        break;
                    case SEARCH_TYPE_CUSTOM:
                        SearchType = ManufacturerProductCodeRuleSearchType.Custom;
                        break;
                    case SEARCH_TYPE_ENDS_WITH:
                        SearchType = ManufacturerProductCodeRuleSearchType.EndsWith;
                        break;
                    case SEARCH_TYPE_REGEX:
                        SearchType = ManufacturerProductCodeRuleSearchType.RegEx;
                        break;
                    case SEARCH_TYPE_STARTS_WITH:
                        SearchType = ManufacturerProductCodeRuleSearchType.StartsWith;
                        break;
                    case SEARCH_TYPE_ALL:
                        SearchType = ManufacturerProductCodeRuleSearchType.All;
                        break;
                }
				NewRule.SearchType = SearchType;

                // Search value
                NewRule.SearchValue = txtSearchValue.Text;

				// Save anything?
				string SaveValue = string.Empty;
                // -1 stands for no extra code, and it stays that way for DontSave.
                int ExtraCodeNumber = -1;
                RadioButton SelectedRadio = null; //  default value in case none are checked
                if (radNone.Checked)
                    SelectedRadio = radNone;
                else if (radSearchValue.Checked)
                    SelectedRadio = radSearchValue;
                else if (radSaveExplicitValue.Checked)
                    SelectedRadio = radSaveExplicitValue;
                else if (radGroup.Checked)
                    SelectedRadio = radGroup;
                
                // The Tag set on the checked radio in the constructor supplies the save type.
                ManufacturerProductCodeRuleSaveType SaveType = (ManufacturerProductCodeRuleSaveType)(SelectedRadio.Tag);
				if (SaveType != ManufacturerProductCodeRuleSaveType.DontSave)
				{
                    ExtraCodeNumber = this.cboExtraCode.SelectedIndex;

					// SaveSearchValue stores no separate value, so SaveValue stays empty. Explicit
					// value and group keep the typed text.
					if (SaveType != ManufacturerProductCodeRuleSaveType.SaveSearchValue)
						SaveValue = txtSaveValue.Text;
				}
				NewRule.SaveType = SaveType;
                NewRule.SaveValue = SaveValue;
				// Index 0 is the blank combo item, so it maps to -1 just as DontSave does; index 5
				// stores extra code 5.
				NewRule.ExtraCodeNumber = (ExtraCodeNumber > 0 ? ExtraCodeNumber : -1);

				// Save post-extracted replacement value info
                NewRule.DoReplacement = chkDoReplacement.Checked;
                // When replacement is off, ReplacementValue is left at whatever the new rule holds
                // by default.
                if (NewRule.DoReplacement)
                    NewRule.ReplacementValue = this.txtReplacementValue.Text;

				// Save restricted application info
                NewRule.ManufacturerCodes = (this.CurrentManufacturerCodes == null ? null : new List<string>(this.CurrentManufacturerCodes));
                // The lists are copied so that later edits in this form don't change a rule
                // already returned.
                NewRule.ProductLines = (this.CurrentProductLines == null ? null : new List<string>(this.CurrentProductLines));

				// Enabled
                NewRule.Enabled = !chkDisableRule.Checked;

                // Done
				return NewRule;
			}
		}

		#endregion

		#region Private Methods

		// Set/reset the OK button
		private void SetOKButtonEnabled()
		{
			// Valid starts true and each failed check clears it instead of returning, so every
			// check runs and the only side effect is the final btnOK.Enabled assignment.
			bool Valid = true;

			// No data naming source
			if (!radSourceFullData.Checked && !radSourcePiece.Checked)
				Valid = false;

			// Piece source but values not "there"
			if (radSourcePiece.Checked)
			{
				// A piece source needs a non-empty delimiter and a piece number that parses and is
				// at least 1; e.g. "0" or "x" disables OK.
				if (string.IsNullOrEmpty(txtSourceDelimiter.Text))
					Valid = false;
				else
				{
					int PieceNum;
					if (!int.TryParse(txtSourcePieceNumber.Text, out PieceNum))
						Valid = false;
					else
					{
                        if (PieceNum <= 0)
                            Valid = false;
					}
				}
			}

			// Search type or search value or value and no regex - also special case for "All"
            // searchtype null or blank or (searchvalue blank and not '<ALL>')
			if (this.cboSearchType.SelectedItem == null) // selection is null
				Valid = false;
            else if (this.cboSearchType.SelectedItem.ToString() != SEARCH_TYPE_ALL && string.IsNullOrEmpty(txtSearchValue.Text)) // selection does not equal "All" and search text is empty
				Valid = false;

			// If doing regular expression, check that it's valid
			if (Valid && (cboSearchType.SelectedItem.ToString() == SEARCH_TYPE_REGEX))
			{
				// Testing Valid first also guarantees SelectedItem is not null here. Constructing
				// a Regex parses the pattern, and any exception from a malformed pattern marks the
				// form invalid.
				try
				{
					new Regex(this.txtSearchValue.Text);
				}
				catch
				{
					Valid = false;
				}
			}

			// Must have a save option
			if (!radNone.Checked && !radSaveExplicitValue.Checked && !radGroup.Checked && !radSearchValue.Checked)
				Valid = false;

			// Unless radio box selected, must have extra code value, otherwise don't care
			if (radSaveExplicitValue.Checked || radGroup.Checked || radSearchValue.Checked)
			{
                // Index 0 is the blank item, so every save option except None needs a real extra
                // code.
                if (cboExtraCode.SelectedIndex <= 0)
					Valid = false;
			}

			// Set OK button
			btnOK.Enabled = Valid;
		}

		// Source naming checked changed
		private void radSourceFullData_CheckedChanged(object sender, EventArgs e)
		{
			// Only the newly checked button acts. Switching to full data clears and disables the
			// piece fields, so they don't show values the rule would ignore.
			if (radSourceFullData.Checked)
			{
				txtSourceDelimiter.Text = string.Empty;
				txtSourceDelimiter.Enabled = false;
				txtSourcePieceNumber.Text = string.Empty;
				txtSourcePieceNumber.Enabled = false;
				SetOKButtonEnabled();
			}
		}

		// Piece source naming radio button checked changed
		private void radSourcePiece_CheckedChanged(object sender, EventArgs e)
		{
			// This only enables the fields and keeps any text already entered.
			if (radSourcePiece.Checked)
			{
				txtSourceDelimiter.Enabled = true;
				txtSourcePieceNumber.Enabled = true;
				SetOKButtonEnabled();
			}
		}

		// Source delimiter text changed
		private void txtSourceDelimiter_TextChanged(object sender, EventArgs e)
		{
			SetOKButtonEnabled();
		}

		// Source delimiter piece text changed
		private void txtSourcePieceNumber_TextChanged(object sender, EventArgs e)
		{
			SetOKButtonEnabled();
		}

		// Search type changed
		private void cboSearchType_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Stays null when nothing is selected, which keeps the search box enabled and hides
			// radGroup.
			ManufacturerProductCodeRuleSearchType? SearchType = null;
			if (this.cboSearchType.SelectedItem != null)
			{
				switch (this.cboSearchType.SelectedItem.ToString())
				{
					case SEARCH_TYPE_CONTAINS:
                        SearchType = ManufacturerProductCodeRuleSearchType.Contains;
						break;
					case SEARCH_TYPE_CUSTOM:
						SearchType = ManufacturerProductCodeRuleSearchType.Custom;
						break;
					case SEARCH_TYPE_ENDS_WITH:
						SearchType = ManufacturerProductCodeRuleSearchType.EndsWith;
						break;
					case SEARCH_TYPE_REGEX:
						SearchType = ManufacturerProductCodeRuleSearchType.RegEx;
						break;
					case SEARCH_TYPE_STARTS_WITH:
						SearchType = ManufacturerProductCodeRuleSearchType.StartsWith;
						break;
					case SEARCH_TYPE_ALL:
						SearchType = ManufacturerProductCodeRuleSearchType.All;
						break;
				}
			}

			// All, no search text
			this.txtSearchValue.Enabled = !SearchType.HasValue || SearchType.Value != ManufacturerProductCodeRuleSearchType.All;
			if (SearchType.Value == ManufacturerProductCodeRuleSearchType.All)
				this.txtSearchValue.Text = string.Empty;

			// Regular expression groups only valid for regular expressions
			radGroup.Visible = SearchType.HasValue && SearchType.Value == ManufacturerProductCodeRuleSearchType.RegEx;

			// If option should get hidden while selected, clear
			if (radGroup.Checked && !radGroup.Visible)
			{
				// Unchecking radGroup leaves no save radio checked, so SetOKButtonEnabled below
				// disables OK until another option is chosen. SetSaveVisibility is called here
				// because radSaveOption_CheckedChanged ignores unchecking.
				radGroup.Checked = false;
				SetSaveVisibility();
			}

			SetOKButtonEnabled();
		}

		// Search value text changed
		private void txtSearchValue_TextChanged(object sender, EventArgs e)
		{
			SetOKButtonEnabled();
		}

		// Set save visibility based on selections
		private void SetSaveVisibility()
		{
			// The value box and its label appear for explicit value or group. The extra-code
			// picker appears for those and for search value, which is every option except None.
			bool ShowValue = radSaveExplicitValue.Checked || radGroup.Checked;
			bool ShowExtraCodes = ShowValue || radSearchValue.Checked;
			txtSaveValue.Visible = ShowValue;
			lblValueOrGroup.Visible = ShowValue;
			cboExtraCode.Visible = ShowExtraCodes;
			lblExtraCode.Visible = ShowExtraCodes;
		}

		// Save radio checked changed
		private void radSaveOption_CheckedChanged(object sender, EventArgs e)
		{
			// The four save radios share this handler, and CheckedChanged fires both for the radio
			// being cleared and for the one being set. Acting only on the checked one refreshes
			// once per switch.
			if (((RadioButton)sender).Checked)
			{
				SetSaveVisibility();
				SetOKButtonEnabled();
			}
		}

		// Replacement value changed
		private void txtReplacementValue_TextChanged(object sender, EventArgs e)
		{
			// The replacement text is not among the checks in SetOKButtonEnabled, so typing here
			// does not by itself change whether OK is enabled.
			SetOKButtonEnabled();
		}

		// Do replacement checked changed
		private void chkDoReplacement_CheckedChanged(object sender, EventArgs e)
		{
			// Turning replacement off also empties the text, matching ExtraCodeRule, which skips
			// ReplacementValue in that case.
			if (chkDoReplacement.Checked)
			{
				txtReplacementValue.Enabled = true;
			}
			else
			{
				txtReplacementValue.Enabled = false;
				txtReplacementValue.Text = string.Empty;
			}

			SetOKButtonEnabled();
		}

        // Extra code value changed
        private void cboExtraCode_SelectedIndexChanged(object sender, EventArgs e)
		{
			SetOKButtonEnabled();
		}

		// Save value text changed
		private void txtSaveValue_TextChanged(object sender, EventArgs e)
		{
			SetOKButtonEnabled();
		}

        // Current filter selections
        private List<string> CurrentManufacturerCodes { get; set; }
        /// <summary>
        /// For both filter lists, null is shown as "All" and applies no pruning, while an empty
        /// list is shown as "None".
        /// </summary>
        private List<string> CurrentProductLines { get; set; }
        /// <summary>
        /// Used only by DoChoose to load the values offered in the chooser.
        /// </summary>
        private EditorAppObject AppObject { get; set; }

		// OK button
		private void btnOK_Click(object sender, EventArgs e)
		{
			// btnOK is enabled only through SetOKButtonEnabled, so this runs only while the
			// controls describe a complete rule.
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		// Cancel button
		private void btnCancel_Click(object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

        /// <summary>
        /// ManufacturerIdentifier picks the list being edited: true for manufacturer codes, false
        /// for product lines. The chooser gets the full value list from GetAllCPDValues plus both
        /// current lists. On OK, its SelectedItems replaces only the chosen list; Cancel leaves
        /// both lists unchanged. The chooser is disposed at the end because ShowDialog does not
        /// dispose a form.
        /// </summary>
        private void DoChoose(Boolean ManufacturerIdentifier)
        {
            // Load values from database
            List<string> sortedValues = AppObject.DataAccess.GetAllCPDValues(ManufacturerIdentifier);
            FormNFRCChooseValues productLineValues = new FormNFRCChooseValues(this.Icon, this.CurrentManufacturerCodes, this.CurrentProductLines, ManufacturerIdentifier, sortedValues);

            if (productLineValues.ShowDialog(this) == DialogResult.OK)
            {
                List<string> values = productLineValues.SelectedItems;
                if (ManufacturerIdentifier)
                {
                    this.CurrentManufacturerCodes = values;
                    // New manufacturer codes can leave product lines whose prefix is no longer
                    // listed, so the lines are re-filtered before the text is refreshed.
                    FilterCurrentProductLinesForCurrentManufacturers();
                }
                else
                {
                    this.CurrentProductLines = values;
                }

                // Update codes text
                this.SetManufacturerIdentifiersAndProductCodesText();
			}
            productLineValues.Dispose();
        }

        // Remove product lines whose manufacturer prefix is not among the current manufacturer codes
        private void FilterCurrentProductLinesForCurrentManufacturers()
        {
            // A null list on either side applies no filtering. Each product line's text before its
            // first '-' is upper-cased and must appear exactly in the manufacturer list. With
            // codes ["ABC"], "abc-100" is kept and "XYZ-200" removed; a line without '-' is
            // compared whole. An empty manufacturer list removes every product line.
            if (this.CurrentManufacturerCodes != null && this.CurrentProductLines != null)
            {
                // Walking from the end keeps RemoveAt from shifting entries not yet visited.
                for (int INDEX = this.CurrentProductLines.Count - 1; INDEX >= 0; INDEX--)
                {
                    if (!this.CurrentManufacturerCodes.Contains((this.CurrentProductLines[INDEX].Split(new char[] { '-' })[0].ToUpper())))
                        this.CurrentProductLines.RemoveAt(INDEX);
                }
            }
        }

		// Choose manufacturer codes
		private void btnChooseManufacturerCodes_Click(object sender, EventArgs e)
		{
			this.DoChoose(true);
		}

		// Choose product lines
		private void btnChooseProductLines_Click(object sender, EventArgs e)
		{
			this.DoChoose(false);
        }

        /// <summary>
        /// Combo item for one extra code, displayed through ToString(). Index 4 with DisplayName
        /// "Finish" shows "Finish (Extra Code 4)", and with no name it shows just "4".
        /// </summary>
        private class ExtraCodeOption
        {
            public ExtraCodeOption(int Index, string DisplayName)
            {
                this.Index = Index;
                this.DisplayName = DisplayName;
            }
            public int Index;
            public string DisplayName;

            public override string ToString()
            {
                if (string.IsNullOrEmpty(this.DisplayName))
                    return this.Index.ToString();
                else
                    return this.DisplayName + " (Extra Code " + this.Index.ToString() + ")";
            }
        }

        #endregion
        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNFRCConfigurationExtraCodeRule));
            this.grpSource = new System.Windows.Forms.GroupBox();
            this.txtSourcePieceNumber = new System.Windows.Forms.TextBox();
            this.lblPieceNumber = new System.Windows.Forms.Label();
            this.txtSourceDelimiter = new System.Windows.Forms.TextBox();
            this.lblDelimiter = new System.Windows.Forms.Label();
            this.radSourcePiece = new System.Windows.Forms.RadioButton();
            this.radSourceFullData = new System.Windows.Forms.RadioButton();
            this.grpSearchFor = new System.Windows.Forms.GroupBox();
            this.txtSearchValue = new System.Windows.Forms.TextBox();
            this.lblSearchForValue = new System.Windows.Forms.Label();
            this.cboSearchType = new System.Windows.Forms.ComboBox();
            this.lblSearchForType = new System.Windows.Forms.Label();
            this.grpSaveExtraCode = new System.Windows.Forms.GroupBox();
            this.cboExtraCode = new System.Windows.Forms.ComboBox();
            this.radNone = new System.Windows.Forms.RadioButton();
            this.lblExtraCode = new System.Windows.Forms.Label();
            this.radGroup = new System.Windows.Forms.RadioButton();
            this.radSaveExplicitValue = new System.Windows.Forms.RadioButton();
            this.radSearchValue = new System.Windows.Forms.RadioButton();
            this.txtSaveValue = new System.Windows.Forms.TextBox();
            this.lblValueOrGroup = new System.Windows.Forms.Label();
            this.grpReplacement = new System.Windows.Forms.GroupBox();
            this.txtReplacementValue = new System.Windows.Forms.TextBox();
            this.lblReplacementValue = new System.Windows.Forms.Label();
            this.chkDoReplacement = new System.Windows.Forms.CheckBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.grpFilter = new System.Windows.Forms.GroupBox();
            this.btnChooseProductLines = new System.Windows.Forms.Button();
            this.txtProductLines = new System.Windows.Forms.TextBox();
            this.btnChooseManufacturerCodes = new System.Windows.Forms.Button();
            this.txtManufacturerCodes = new System.Windows.Forms.TextBox();
            this.lblProductLines = new System.Windows.Forms.Label();
            this.lblMfrCodes = new System.Windows.Forms.Label();
            this.chkDisableRule = new System.Windows.Forms.CheckBox();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.grpSource.SuspendLayout();
            this.grpSearchFor.SuspendLayout();
            this.grpSaveExtraCode.SuspendLayout();
            this.grpReplacement.SuspendLayout();
            this.grpFilter.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpSource
            // 
            this.grpSource.Controls.Add(this.txtSourcePieceNumber);
            this.grpSource.Controls.Add(this.lblPieceNumber);
            this.grpSource.Controls.Add(this.txtSourceDelimiter);
            this.grpSource.Controls.Add(this.lblDelimiter);
            this.grpSource.Controls.Add(this.radSourcePiece);
            this.grpSource.Controls.Add(this.radSourceFullData);
            resources.ApplyResources(this.grpSource, "grpSource");
            this.grpSource.Name = "grpSource";
            this.grpSource.TabStop = false;
            // 
            // txtSourcePieceNumber
            // 
            resources.ApplyResources(this.txtSourcePieceNumber, "txtSourcePieceNumber");
            this.txtSourcePieceNumber.Name = "txtSourcePieceNumber";
            this.txtSourcePieceNumber.TextChanged += new System.EventHandler(this.txtSourcePieceNumber_TextChanged);
            // 
            // lblPieceNumber
            // 
            resources.ApplyResources(this.lblPieceNumber, "lblPieceNumber");
            this.lblPieceNumber.Name = "lblPieceNumber";
            // 
            // txtSourceDelimiter
            // 
            resources.ApplyResources(this.txtSourceDelimiter, "txtSourceDelimiter");
            this.txtSourceDelimiter.Name = "txtSourceDelimiter";
            this.txtSourceDelimiter.TextChanged += new System.EventHandler(this.txtSourceDelimiter_TextChanged);
            // 
            // lblDelimiter
            // 
            resources.ApplyResources(this.lblDelimiter, "lblDelimiter");
            this.lblDelimiter.Name = "lblDelimiter";
            // 
            // radSourcePiece
            // 
            resources.ApplyResources(this.radSourcePiece, "radSourcePiece");
            this.radSourcePiece.Name = "radSourcePiece";
            this.radSourcePiece.TabStop = true;
            this.radSourcePiece.UseVisualStyleBackColor = true;
            this.radSourcePiece.CheckedChanged += new System.EventHandler(this.radSourcePiece_CheckedChanged);
            // 
            // radSourceFullData
            // 
            resources.ApplyResources(this.radSourceFullData, "radSourceFullData");
            this.radSourceFullData.Name = "radSourceFullData";
            this.radSourceFullData.TabStop = true;
            this.radSourceFullData.UseVisualStyleBackColor = true;
            this.radSourceFullData.CheckedChanged += new System.EventHandler(this.radSourceFullData_CheckedChanged);
            // 
            // grpSearchFor
            // 
            this.grpSearchFor.Controls.Add(this.txtSearchValue);
            this.grpSearchFor.Controls.Add(this.lblSearchForValue);
            this.grpSearchFor.Controls.Add(this.cboSearchType);
            this.grpSearchFor.Controls.Add(this.lblSearchForType);
            resources.ApplyResources(this.grpSearchFor, "grpSearchFor");
            this.grpSearchFor.Name = "grpSearchFor";
            this.grpSearchFor.TabStop = false;
            // 
            // txtSearchValue
            // 
            resources.ApplyResources(this.txtSearchValue, "txtSearchValue");
            this.txtSearchValue.Name = "txtSearchValue";
            this.txtSearchValue.TextChanged += new System.EventHandler(this.txtSearchValue_TextChanged);
            // 
            // lblSearchForValue
            // 
            resources.ApplyResources(this.lblSearchForValue, "lblSearchForValue");
            this.lblSearchForValue.Name = "lblSearchForValue";
            // 
            // cboSearchType
            // 
            this.cboSearchType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSearchType.FormattingEnabled = true;
            resources.ApplyResources(this.cboSearchType, "cboSearchType");
            this.cboSearchType.Name = "cboSearchType";
            this.cboSearchType.SelectedIndexChanged += new System.EventHandler(this.cboSearchType_SelectedIndexChanged);
            // 
            // lblSearchForType
            // 
            resources.ApplyResources(this.lblSearchForType, "lblSearchForType");
            this.lblSearchForType.Name = "lblSearchForType";
            // 
            // grpSaveExtraCode
            // 
            this.grpSaveExtraCode.Controls.Add(this.cboExtraCode);
            this.grpSaveExtraCode.Controls.Add(this.radNone);
            this.grpSaveExtraCode.Controls.Add(this.lblExtraCode);
            this.grpSaveExtraCode.Controls.Add(this.radGroup);
            this.grpSaveExtraCode.Controls.Add(this.radSaveExplicitValue);
            this.grpSaveExtraCode.Controls.Add(this.radSearchValue);
            this.grpSaveExtraCode.Controls.Add(this.txtSaveValue);
            this.grpSaveExtraCode.Controls.Add(this.lblValueOrGroup);
            resources.ApplyResources(this.grpSaveExtraCode, "grpSaveExtraCode");
            this.grpSaveExtraCode.Name = "grpSaveExtraCode";
            this.grpSaveExtraCode.TabStop = false;
            // 
            // cboExtraCode
            // 
            this.cboExtraCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboExtraCode.FormattingEnabled = true;
            resources.ApplyResources(this.cboExtraCode, "cboExtraCode");
            this.cboExtraCode.Name = "cboExtraCode";
            this.cboExtraCode.SelectedIndexChanged += new System.EventHandler(this.cboExtraCode_SelectedIndexChanged);
            // 
            // radNone
            // 
            resources.ApplyResources(this.radNone, "radNone");
            this.radNone.Name = "radNone";
            this.radNone.TabStop = true;
            this.radNone.UseVisualStyleBackColor = true;
            this.radNone.CheckedChanged += new System.EventHandler(this.radSaveOption_CheckedChanged);
            // 
            // lblExtraCode
            // 
            resources.ApplyResources(this.lblExtraCode, "lblExtraCode");
            this.lblExtraCode.Name = "lblExtraCode";
            // 
            // radGroup
            // 
            resources.ApplyResources(this.radGroup, "radGroup");
            this.radGroup.Name = "radGroup";
            this.radGroup.TabStop = true;
            this.radGroup.UseVisualStyleBackColor = true;
            this.radGroup.CheckedChanged += new System.EventHandler(this.radSaveOption_CheckedChanged);
            // 
            // radSaveExplicitValue
            // 
            resources.ApplyResources(this.radSaveExplicitValue, "radSaveExplicitValue");
            this.radSaveExplicitValue.Name = "radSaveExplicitValue";
            this.radSaveExplicitValue.TabStop = true;
            this.radSaveExplicitValue.UseVisualStyleBackColor = true;
            this.radSaveExplicitValue.CheckedChanged += new System.EventHandler(this.radSaveOption_CheckedChanged);
            // 
            // radSearchValue
            // 
            resources.ApplyResources(this.radSearchValue, "radSearchValue");
            this.radSearchValue.Name = "radSearchValue";
            this.radSearchValue.TabStop = true;
            this.radSearchValue.UseVisualStyleBackColor = true;
            this.radSearchValue.CheckedChanged += new System.EventHandler(this.radSaveOption_CheckedChanged);
            // 
            // txtSaveValue
            // 
            resources.ApplyResources(this.txtSaveValue, "txtSaveValue");
            this.txtSaveValue.Name = "txtSaveValue";
            this.txtSaveValue.TextChanged += new System.EventHandler(this.txtSaveValue_TextChanged);
            // 
            // lblValueOrGroup
            // 
            resources.ApplyResources(this.lblValueOrGroup, "lblValueOrGroup");
            this.lblValueOrGroup.Name = "lblValueOrGroup";
            // 
            // grpReplacement
            // 
            this.grpReplacement.Controls.Add(this.txtReplacementValue);
            this.grpReplacement.Controls.Add(this.lblReplacementValue);
            this.grpReplacement.Controls.Add(this.chkDoReplacement);
            resources.ApplyResources(this.grpReplacement, "grpReplacement");
            this.grpReplacement.Name = "grpReplacement";
            this.grpReplacement.TabStop = false;
            // 
            // txtReplacementValue
            // 
            resources.ApplyResources(this.txtReplacementValue, "txtReplacementValue");
            this.txtReplacementValue.Name = "txtReplacementValue";
            this.txtReplacementValue.TextChanged += new System.EventHandler(this.txtReplacementValue_TextChanged);
            // 
            // lblReplacementValue
            // 
            resources.ApplyResources(this.lblReplacementValue, "lblReplacementValue");
            this.lblReplacementValue.Name = "lblReplacementValue";
            // 
            // chkDoReplacement
            // 
            resources.ApplyResources(this.chkDoReplacement, "chkDoReplacement");
            this.chkDoReplacement.Checked = true;
            this.chkDoReplacement.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkDoReplacement.Name = "chkDoReplacement";
            this.chkDoReplacement.UseVisualStyleBackColor = true;
            this.chkDoReplacement.CheckedChanged += new System.EventHandler(this.chkDoReplacement_CheckedChanged);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // grpFilter
            // 
            this.grpFilter.Controls.Add(this.btnChooseProductLines);
            this.grpFilter.Controls.Add(this.txtProductLines);
            this.grpFilter.Controls.Add(this.btnChooseManufacturerCodes);
            this.grpFilter.Controls.Add(this.txtManufacturerCodes);
            this.grpFilter.Controls.Add(this.lblProductLines);
            this.grpFilter.Controls.Add(this.lblMfrCodes);
            resources.ApplyResources(this.grpFilter, "grpFilter");
            this.grpFilter.Name = "grpFilter";
            this.grpFilter.TabStop = false;
            // 
            // btnChooseProductLines
            // 
            resources.ApplyResources(this.btnChooseProductLines, "btnChooseProductLines");
            this.btnChooseProductLines.Name = "btnChooseProductLines";
            this.btnChooseProductLines.UseVisualStyleBackColor = true;
            this.btnChooseProductLines.Click += new System.EventHandler(this.btnChooseProductLines_Click);
            // 
            // txtProductLines
            // 
            resources.ApplyResources(this.txtProductLines, "txtProductLines");
            this.txtProductLines.Name = "txtProductLines";
            this.txtProductLines.ReadOnly = true;
            // 
            // btnChooseManufacturerCodes
            // 
            resources.ApplyResources(this.btnChooseManufacturerCodes, "btnChooseManufacturerCodes");
            this.btnChooseManufacturerCodes.Name = "btnChooseManufacturerCodes";
            this.btnChooseManufacturerCodes.UseVisualStyleBackColor = true;
            this.btnChooseManufacturerCodes.Click += new System.EventHandler(this.btnChooseManufacturerCodes_Click);
            // 
            // txtManufacturerCodes
            // 
            resources.ApplyResources(this.txtManufacturerCodes, "txtManufacturerCodes");
            this.txtManufacturerCodes.Name = "txtManufacturerCodes";
            this.txtManufacturerCodes.ReadOnly = true;
            // 
            // lblProductLines
            // 
            resources.ApplyResources(this.lblProductLines, "lblProductLines");
            this.lblProductLines.Name = "lblProductLines";
            // 
            // lblMfrCodes
            // 
            resources.ApplyResources(this.lblMfrCodes, "lblMfrCodes");
            this.lblMfrCodes.Name = "lblMfrCodes";
            // 
            // chkDisableRule
            // 
            resources.ApplyResources(this.chkDisableRule, "chkDisableRule");
            this.chkDisableRule.Name = "chkDisableRule";
            this.chkDisableRule.UseVisualStyleBackColor = true;
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.chkDisableRule);
            this.pnlBottom.Controls.Add(this.btnOK);
            this.pnlBottom.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.pnlBottom, "pnlBottom");
            this.pnlBottom.Name = "pnlBottom";
            // 
            // pnlMain
            // 
            resources.ApplyResources(this.pnlMain, "pnlMain");
            this.pnlMain.Controls.Add(this.grpSource);
            this.pnlMain.Controls.Add(this.grpSearchFor);
            this.pnlMain.Controls.Add(this.grpFilter);
            this.pnlMain.Controls.Add(this.grpSaveExtraCode);
            this.pnlMain.Controls.Add(this.grpReplacement);
            this.pnlMain.Name = "pnlMain";
            // 
            // FormNFRCConfigurationExtraCodeRule
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnlBottom);
            this.Name = "FormNFRCConfigurationExtraCodeRule";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.grpSource.ResumeLayout(false);
            this.grpSource.PerformLayout();
            this.grpSearchFor.ResumeLayout(false);
            this.grpSearchFor.PerformLayout();
            this.grpSaveExtraCode.ResumeLayout(false);
            this.grpSaveExtraCode.PerformLayout();
            this.grpReplacement.ResumeLayout(false);
            this.grpReplacement.PerformLayout();
            this.grpFilter.ResumeLayout(false);
            this.grpFilter.PerformLayout();
            this.pnlBottom.ResumeLayout(false);
            this.pnlBottom.PerformLayout();
            this.pnlMain.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
        /// <summary>
        /// components stays null unless the designer adds non-control components. base.Dispose
        /// releases the child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }
            }

            base.Dispose(disposing);
        }
        /// <summary>
        /// These controls are created and wired to their handlers in InitializeComponent, which
        /// must run before the constructor touches any of them.
        /// </summary>
        private System.Windows.Forms.GroupBox grpSource;
        private System.Windows.Forms.TextBox txtSourcePieceNumber;
        private System.Windows.Forms.Label lblPieceNumber;
        private System.Windows.Forms.TextBox txtSourceDelimiter;
        private System.Windows.Forms.Label lblDelimiter;
        private System.Windows.Forms.RadioButton radSourcePiece;
        private System.Windows.Forms.RadioButton radSourceFullData;
        private System.Windows.Forms.GroupBox grpSearchFor;
        private System.Windows.Forms.ComboBox cboSearchType;
        private System.Windows.Forms.Label lblSearchForType;
        private System.Windows.Forms.TextBox txtSearchValue;
        private System.Windows.Forms.Label lblSearchForValue;
        private System.Windows.Forms.GroupBox grpSaveExtraCode;
        private System.Windows.Forms.RadioButton radGroup;
        private System.Windows.Forms.RadioButton radSaveExplicitValue;
        private System.Windows.Forms.RadioButton radSearchValue;
        private System.Windows.Forms.TextBox txtSaveValue;
        private System.Windows.Forms.Label lblValueOrGroup;
		private System.Windows.Forms.Label lblExtraCode;
		private System.Windows.Forms.GroupBox grpReplacement;
		private System.Windows.Forms.CheckBox chkDoReplacement;
		private System.Windows.Forms.TextBox txtReplacementValue;
		private System.Windows.Forms.Label lblReplacementValue;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.GroupBox grpFilter;
		private System.Windows.Forms.TextBox txtManufacturerCodes;
		private System.Windows.Forms.Label lblProductLines;
		private System.Windows.Forms.Label lblMfrCodes;
		private System.Windows.Forms.Button btnChooseProductLines;
        private System.Windows.Forms.TextBox txtProductLines;
		private System.Windows.Forms.Button btnChooseManufacturerCodes;
        private System.Windows.Forms.RadioButton radNone;
        private System.Windows.Forms.ComboBox cboExtraCode;
        private System.Windows.Forms.CheckBox chkDisableRule;
        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Panel pnlMain;
    }
}
