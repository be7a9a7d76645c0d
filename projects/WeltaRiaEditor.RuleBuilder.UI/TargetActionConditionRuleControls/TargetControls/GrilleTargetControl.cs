using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex.NameValue;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    /// <summary>
    /// Provides a wizard control for selecting options related to setting 
    /// a grille rule target.
    /// </summary>
    public class GrilleTargetControl : BaseControl
    {
        private bool bAllowBothAppAndPatternSelections = false;

        //used to track the current RuleDefinition being loaded for this rule details control.
        //it is set within the LoadRuleDetails sub, and can be used in other methods to see which rule def we are working with
        private RuleDefinition m_SourceRuleDef;
        private bool m_HideDropDown =false;
        private bool bAutoRefreshAvailableProperties = false;
        private bool m_bReloadingFilteredAvailableProperties = false;
        private bool m_bShowProperties = false;

        #region Designer fields
        private IContainer components = null;
        private Panel pnlGrilleApps;
        private ComboBox cbxGrilleApp;
        private Label label1;
        private Panel pnlGrillePatterns;
        private ComboBox cbxGrillePattern;
        private Label label2;
        private Panel panel1;
        private CheckBox chkGrilleApp;
        private CheckBox chkGrillePattern;
        private ComboBox cbxProperties;
        private Label lplProperties;
        private Panel pnlProperties;
        #endregion

        /// <summary>
        /// Default constructor for this class.
        /// </summary>
        public GrilleTargetControl()
        {
            InitializeComponent();

            #region cbxGrilleApps DisplayMember, ValueMember and DataSource
            cbxGrilleApp.DisplayMember = "Name";
            cbxGrilleApp.ValueMember = "ID";
            cbxGrilleApp.DataSource = AvailableGrilleApps;
            #endregion

            #region cbxGrillePattern DisplayMember, ValueMember and DataSource
            cbxGrillePattern.DisplayMember = "Name";
            cbxGrillePattern.ValueMember = "ID";
            cbxGrillePattern.DataSource = AvailableGrillePatterns;
            #endregion

            // The combo shows the filtered list, not AvailableProperties. Changes to
            // AvailableProperties reach the combo only through RefreshAvailableProperties.
            cbxProperties.DisplayMember = "Key";
            cbxProperties.ValueMember = "Value";
            cbxProperties.DataSource = m_oFilteredAvailableProperties;
            // Forward every change of the source list so that auto refresh and
            // AvailablePropertiesModified can react.
            AvailableProperties.ListChanged += new ListChangedEventHandler(AvailableProperties_ListChanged);
        }

        #region Class properties
        private BindingList<NameID> oAvailableGrilleApps = new BindingList<NameID>();
        /// <summary>
        /// Gets a binding list of available grille apps.
        /// </summary>
        public BindingList<NameID> AvailableGrilleApps { get { return oAvailableGrilleApps; } }

        private BindingList<NameID> oAvailableGrillePatterns = new BindingList<NameID>();
        /// <summary>
        /// Gets a binding list of available grille patterns.
        /// </summary>
        public BindingList<NameID> AvailableGrillePatterns { get { return oAvailableGrillePatterns; } }

        private bool bShowGrilleApps = true;
        /// <summary>
        /// Gets or sets whether grille apps should be options that can be selected for 
        /// this target.
        /// </summary>
        [DefaultValue(true)]
        public bool ShowGrilleApps
        {
            get { return bShowGrilleApps; }
            set
            {
                // Only a real change updates the checkbox and raises the event, so setting the
                // same value again has no side effects.
                if (bShowGrilleApps != value)
                {
                    bShowGrilleApps = value;

                    OnShowGrilleAppsChanged();
                }
            }
        }

        private bool bShowGrillePatterns = true;
        /// <summary>
        /// Gets or sets whether grille patterns should be options that can be selected for 
        /// this target.
        /// </summary>
        [DefaultValue(true)]
        public bool ShowGrillePatterns
        {
            get { return bShowGrillePatterns; }
            set
            {
                // Only a real change updates the checkbox and raises the event.
                if (bShowGrillePatterns != value)
                {
                    bShowGrillePatterns = value;

                    OnShowGrillePatternsChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets whether both a grille app selection and a grille pattern selection
        /// are allowed. If this value is set to false one must replace the other.
        /// </summary>
        [DefaultValue(false)]
        public bool AllowBothAppAndPatternSelections
        {
            get { return bAllowBothAppAndPatternSelections; }
            set
            {
                // Only a real change triggers the clean-up of a both-checked state.
                if (bAllowBothAppAndPatternSelections != value)
                {
                    bAllowBothAppAndPatternSelections = value;
                    OnAllowBothAppAndPatternSelectionsChanged();
                }
            }
        }

        /// <summary>
        /// Besides hiding the panels, the flag keeps OnGrilleTargetTypeChanged from showing them
        /// again and changes what validation and save do.
        /// </summary>
        public void HideGrilleDropDowns()
        {
            m_HideDropDown = true;
            pnlGrilleApps.Visible = false;
            pnlGrillePatterns.Visible = false;

        }

        /// <summary>
        /// Shows only the panel matching the loaded rule's target type. Any other type, or no
        /// target question, leaves the panels as they are.
        /// </summary>
        public void ShowGrilleDropDowns()
        {
            m_HideDropDown = false;
            if (m_SourceRuleDef.ActionInformation.TargetQuestion != null)
            {
                if (m_SourceRuleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrilleApp)
                {
                    pnlGrilleApps.Visible = true;
                    pnlGrillePatterns.Visible = false;
                }

                else if (m_SourceRuleDef.ActionInformation.TargetQuestion.Type == SimpleRuleQuestionTypes.GrillePattern)
                {
                    pnlGrilleApps.Visible = false;
                    pnlGrillePatterns.Visible = true;
                }
            }
        }

        /// <summary>
        /// Ensures a valid set of options for grille app or patterns and when present properties are selected
        /// </summary>
        private void ValidateGrilleOptions()
        {
            // When only one checkbox is visible, it is the only possible target. It is forced on
            // and disabled so the user cannot clear it.
            if (chkGrilleApp.Visible && !chkGrillePattern.Visible)
            {
                chkGrilleApp.Checked = true;
                chkGrilleApp.Enabled = false;
            }
            else
            {
                chkGrilleApp.Enabled = true;
            }

            // Mirror of the rule above for the pattern box. With both boxes visible, both stay
            // enabled.
            if (chkGrillePattern.Visible && !chkGrilleApp.Visible)
            {
                chkGrillePattern.Checked = true;
                chkGrillePattern.Enabled = false;
            }
            else
            {
                chkGrillePattern.Enabled = true;
            }

        }
        #endregion

        #region BaseControl overrides
        /// <summary>
        /// Gets the type of this wizard control.
        /// </summary>
        public override RuleDetailControlTypes Type { get { return RuleDetailControlTypes.Target; } }

        /// <summary>
        /// Gets whether this selected options in this wizard control are valid when
        /// set in the coresponding control within the SimpleRuleControl.
        /// </summary>
        /// <param name="SourceRuleDef">The rule to get targets from</param>
        /// <param name="ValidationErrors">A manager of error messages if the selected options are not valid</param>
        /// <returns>True, if the selected options in this wizard control are valid</returns>
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            Boolean bValid = true;

            //If this control isn't visible, there is nothing to validate
            if (this.Visible)
            {
                //need to make sure either an app or pattern was chosen
                if (!chkGrilleApp.Checked && !chkGrillePattern.Checked)
                {
                    ValidationErrors.AddMessage("Need to select either Grille App or Grille Pattern as a target.");
                    bValid = false;
                }

                //make sure both are not chosen
                if (chkGrilleApp.Checked && chkGrillePattern.Checked)
                {
                    ValidationErrors.AddMessage("Cannot specify both a Grille App and Grille Pattern as a target.");
                    bValid = false;
                }

                // With the dropdowns hidden there is no combo to check, and SaveDetailsToRule
                // stores "-1" instead.
                if (!m_HideDropDown)
                {
                    //make sure the checked objects are valid
                    if (chkGrilleApp.Checked)
                    {
                        if (cbxGrilleApp.SelectedValue == null)
                        {
                            ValidationErrors.AddMessage("No grille app selected.");
                            bValid = false;
                        }
                    }

                    if (chkGrillePattern.Checked)
                    {
                        if (cbxGrillePattern.SelectedValue == null)
                        {
                            ValidationErrors.AddMessage("No grille pattern selected.");
                            bValid = false;
                        }
                    }
                }
            }
            return bValid;
        }

        /// <summary>
        /// Sets the controls selected options from a saved rule definition.
        /// </summary>
        /// <param name="SourceRuleDef">A reference to a RuleDefinition object representing the rule that has the questions to set harvester and simple rule builder controls for.</param>
        /// <param name="LoadErrors">An error manager that can be used by the called to verify if any issues were encountered with the load.</param>
        /// <returns>True of the controls were successfully setup using the source rule definition, false otherwise.</returns>
        /// <remarks>This method must be overridden to load specific types of Details.</remarks>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bLoaded = true;

            // Remember the rule being loaded so ShowGrilleDropDowns can later read its target
            // type. LoadRuleDetails must therefore run before ShowGrilleDropDowns is called.
            m_SourceRuleDef = SourceRuleDef;

            //First deselect any pre-selected values
            chkGrilleApp.Checked = false;
            chkGrillePattern.Checked = false;

            // Check if this is a DisplayPropertyOverride Rule and set the visibility of panel containing properties field appropriately
            if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(SourceRuleDef.RuleType))
            {
                pnlProperties.Visible = true;
            }
            else
            {
                pnlProperties.Visible = false;
            }

            //make sure this isn't a custom rule
            if (SourceRuleDef.ActionInformation.CustomActionFunctionID == 0)
            {
                //make sure there is a target question set
                if (SourceRuleDef.ActionInformation.TargetQuestion != null)
                {
                    switch (SourceRuleDef.ActionInformation.TargetQuestion.Type)
                    {
                        case SimpleRuleQuestionTypes.GrilleApp:
                            chkGrilleApp.Checked = true;

                            //if there is a value to select, select it
                            if (!String.IsNullOrEmpty(SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue))
                            {
                                // Convert.ToInt32 throws FormatException on a non-numeric
                                // AnswerValue. The int is matched against the combo's ID values,
                                // and an ID that is not in the list leaves no selection.
                                cbxGrilleApp.SelectedValue = Convert.ToInt32(SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue);
                            }
                            break;

                        case SimpleRuleQuestionTypes.GrillePattern:
                            chkGrillePattern.Checked = true;

                            //if there is a value to select, select it
                            if (!String.IsNullOrEmpty(SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue))
                            {
                                // Same conversion as for grille apps. Checking the pattern box
                                // unchecks the app box through the CheckedChanged handler.
                                cbxGrillePattern.SelectedValue = Convert.ToInt32(SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue);
                            }
                            break;

                        default:
                            // An unexpected target type leaves both boxes as the clearing step
                            // left them and reports the load as failed.
                            bLoaded = false;
                            LoadErrors.AddMessage("The target type of the rule being loaded does not match a valid grille app/pattern target.");
                            break;
                    }

                    // Restore the display property only for display property override rules. The
                    // combo is bound to the filtered list, so the name has to be present there for
                    // the selection to stick.
                    if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(SourceRuleDef.RuleType) && SourceRuleDef.ActionInformation.TargetPropertyName != null)
                    {
                        cbxProperties.SelectedValue = SourceRuleDef.ActionInformation.TargetPropertyName;
                    }
                }
                else
                {
                    // A non-custom rule must carry a target question; without one the load fails.
                    bLoaded = false;
                    LoadErrors.AddMessage("There is no target assigned to the rule being loaded.");
                }
            }

            return bLoaded;
        }

        /// <summary>
        /// Saves the currently selected options in this control to the selected rule czse definition.
        /// </summary>
        /// <param name="SourceRuleDef">The rule definition to save the selected options to</param>
        /// <param name="SaveErrors">An error manager that can be used by the called to verify if any issues were encountered with the load.</param>
        /// <returns>True if the currently selected options are successfully saved, false otherwise</returns>
        /// <remarks>This method must be overided to save specific types of Details to a RuleDefinition object.</remarks>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool bSaved = true;

            //set the target
            if (SourceRuleDef.ActionInformation.TargetQuestion != null)
            {
                // If both boxes are checked, the app branch wins and the pattern choice is not
                // saved.
                if (chkGrilleApp.Checked)
                {
                    SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.GrilleApp;
                    if (!m_HideDropDown)
                    {
                        SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = cbxGrilleApp.SelectedValue.ToString();
                    }
                    else
                    {
                        // While the dropdowns are hidden, no specific item is chosen and "-1" is
                        // stored as the answer. This matches AreRuleDetailsValid, which skips the
                        // combo checks in that mode.
                        SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = "-1";
                    }

                    // TargetPropertyName is written only for display property override rules.
                    // Other rule types keep whatever value they already had.
                    if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(SourceRuleDef.RuleType))
                    {
                        SourceRuleDef.ActionInformation.TargetPropertyName = cbxProperties.SelectedValue.ToString();
                    }
                }
                else if (chkGrillePattern.Checked)
                {
                    SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.GrillePattern;
                    if (!m_HideDropDown)
                    {
                        SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = cbxGrillePattern.SelectedValue.ToString();
                    }
                    else
                    {
                        SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = "-1";
                    }

                    if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(SourceRuleDef.RuleType))
                    {
                        SourceRuleDef.ActionInformation.TargetPropertyName = cbxProperties.SelectedValue.ToString();
                    }
                }
                else
                {
                    // This is reached only when neither box is checked. The rule's target question
                    // keeps its previous type and answer.
                    bSaved = false;
                    SaveErrors.AddMessage("The grille target type is not specified.");
                }

            }
            else
            {
                bSaved = false;
                SaveErrors.AddMessage("There is no target assigned to the rule that is to be saved.");
            }

            return bSaved;
        }
        #endregion

        #region Events
        /// <summary>
        /// Raised when the ShowGrilleApps property has been changed.
        /// </summary>
        public event EventHandler ShowGrilleAppsChanged;

        /// <summary>
        /// Raised when the ShowGrillePatterns property has been changed.
        /// </summary>
        public event EventHandler ShowGrillePatternsChanged;

        /// <summary>
        /// Raised when the AllowBothAppAndPatternSelections property has been changed
        /// </summary>
        public event EventHandler AllowBothAppAndPatternSelectionsChanged;

        /// <summary>
        /// Raised when either the chkGrilleApp and chkGrillePattern checboxes has been checked or unchecked, 
        /// factoring in the selected value of the AllowBothAppAndPatternSelections property.
        /// </summary>
        public event EventHandler GrilleTargetTypeChanged;

        /// <summary>
        /// Raised when the currently selected grille app has changed.
        /// </summary>
        public event EventHandler SelectedGrilleAppChanged;

        /// <summary>
        /// Raised when the currently selected grille pattern has changed.
        /// </summary>
        public event EventHandler SelectedGrillePatternChanged;


        /// <summary>
        /// Raises the ShowGrilleAppsChanged event.
        /// </summary>
        protected virtual void OnShowGrilleAppsChanged()
        {
            // The checkbox visibility drives ValidateGrilleOptions, so it must be updated before
            // that call.
            chkGrilleApp.Visible = ShowGrilleApps;
            ValidateGrilleOptions();
            if (ShowGrilleAppsChanged != null)
            {
                ShowGrilleAppsChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Raises the ShowGrillePatternsChanged event.
        /// </summary>
        protected virtual void OnShowGrillePatternsChanged()
        {
            // Set visibility first so ValidateGrilleOptions sees the new state.
            chkGrillePattern.Visible = ShowGrillePatterns;
            ValidateGrilleOptions();
            if (ShowGrillePatternsChanged != null)
            {
                ShowGrillePatternsChanged(this, new EventArgs());
            }
        }


        /// <summary>
        /// Raises the AllowBothAppAndPatternSelectionsChanged event.
        /// </summary>
        protected virtual void OnAllowBothAppAndPatternSelectionsChanged()
        {
            // We need to update the current selections according to this value
            if (chkGrilleApp.Checked && chkGrillePattern.Checked)
            {
                // You cannot use grille pattern if grille app is selected
                chkGrillePattern.Checked = false;
            }
            if (AllowBothAppAndPatternSelectionsChanged != null)
            {
                AllowBothAppAndPatternSelectionsChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Raises the <see cref="GrilleTargetTypeChanged"/> event.
        /// </summary>
        protected virtual void OnGrilleTargetTypeChanged(string ChangedOption)
        {
            // Hide both panels first, then show only the ones whose box is checked below. A stale
            // panel never stays on screen.
            pnlGrilleApps.Visible = false;
            pnlGrillePatterns.Visible = false;

            // Validate if we have both Grille and Pattern option checked
            switch (ChangedOption)
            {
                case "GrilleApp":
                    if (chkGrilleApp.Checked)
                    {
                        chkGrillePattern.Checked = false;
                    }
                    break;

                case "GrillePattern":
                    if (chkGrillePattern.Checked)
                    {
                        chkGrilleApp.Checked = false;
                    }
                    break;
            }

            // An empty target is never left in place; the app option is the fallback. For example,
            // unchecking the pattern box while the app box is clear re-checks the app box.
            if (!chkGrilleApp.Checked && !chkGrillePattern.Checked)
            {
                // At least one of the above option needs to be selected. 
                // We will default and select the grille app option
                chkGrilleApp.Checked = true;
            }

            //make sure the appropriate panels are displayed
            if (chkGrilleApp.Checked)
            {
                // Hidden dropdown mode keeps the panels hidden even for the checked option.
                if (!m_HideDropDown)
                {
                    pnlGrilleApps.Visible = true;
                }
            }

            if (chkGrillePattern.Checked)
            {
                if (!m_HideDropDown)
                {
                    pnlGrillePatterns.Visible = true;
                }
            }

            if (GrilleTargetTypeChanged != null)
            {
                GrilleTargetTypeChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Raises the <see cref="SelectedGrilleAppChanged"/> event.
        /// </summary>
        protected virtual void OnSelectedGrilleAppChanged()
        {
            if (SelectedGrilleAppChanged != null)
            {
                SelectedGrilleAppChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Raises the <see cref="SelectedGrillePatternChanged"/> event.
        /// </summary>
        protected virtual void OnSelectedGrillePatternChanged()
        {
            if (SelectedGrillePatternChanged != null)
            {
                SelectedGrillePatternChanged(this, new EventArgs());
            }
        }
        #endregion

        #region UI Events




        private void cbxGrilleApp_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedGrilleAppChanged();
        }

        private void cbxGrillePattern_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedGrillePatternChanged();
        }

        private void chkGrilleApp_CheckedChanged(object sender, EventArgs e)
        {
            // Unchecking the other box here re-enters its CheckedChanged handler before this
            // handler continues.
            if (!AllowBothAppAndPatternSelections && chkGrilleApp.Checked)
            {
                //since one selection must replace the other, the other checkbox must be unchecked
                chkGrillePattern.Checked = false;
            }
            OnGrilleTargetTypeChanged("GrilleApp");
        }

        private void chkGrillePattern_CheckedChanged(object sender, EventArgs e)
        {
            // Same exclusivity rule as chkGrilleApp_CheckedChanged, with the roles swapped.
            if (!AllowBothAppAndPatternSelections && chkGrillePattern.Checked)
            {
                //since one selection must replace the other, the other checkbox must be unchecked
                chkGrilleApp.Checked = false;
            }
            OnGrilleTargetTypeChanged("GrillePattern");
        }
        #endregion

        private void GrilleTargetControl_Load(object sender, EventArgs e)
        {
            // Visible reflects whether the control is actually shown, so the forced selection is
            // applied again once the control loads.
            ValidateGrilleOptions();

        }
        /// <summary>
        /// This event is raised when any properties associated with this class are modified.
        /// </summary>
        public event EventHandler AllowBlankPropertyChanged;

        /// <summary>
        /// This event is raised when the selected property is changed.
        /// </summary>
        public event EventHandler SelectedPropertyChanged;

        /// <summary>
        /// This event is raised when the ShowProperty value is changed
        /// </summary>
        public event EventHandler ShowPropertiesChanged;

        /// <summary>
        /// This event is raised when the available properties has been modified.
        /// </summary>
        public event EventHandler<ListChangedEventArgs> AvailablePropertiesModified;

        /// <summary>
        /// Raises the <see cref="ShowPropertiesChanged"/> event.
        /// </summary>
        protected virtual void OnShowPropertiesChanged()
        {
            // LoadRuleDetails also sets this panel's visibility directly from the rule type, so
            // the last of the two to run decides what is shown.
            if (ShowProperties)
            {
                pnlProperties.Visible = true;
            }
            else
            {
                pnlProperties.Visible = false;
            }

            if (ShowPropertiesChanged != null)
            {
                ShowPropertiesChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Raises the AllowBlankPropertyChanged event.
        /// </summary>
        protected virtual void OnAllowBlankPropertyChanged()
        {
            if (AllowBlankPropertyChanged != null)
            {
                AllowBlankPropertyChanged(this, new EventArgs());
            }
        }

        #region Class properties



        private BindingList<KeyValuePair<string, string>> m_oAvailableProperties = new BindingList<KeyValuePair<string, string>>();
        /// <summary>
        /// Gets a binding list of available properties for properties
        /// </summary>
        public BindingList<KeyValuePair<string, string>> AvailableProperties { get { return m_oAvailableProperties; } }

        private BindingList<KeyValuePair<string, string>> m_oFilteredAvailableProperties = new BindingList<KeyValuePair<string, string>>();

        private bool m_bAllowBlankProperty = true;
        /// <summary>
        /// Gets or sets whether nothing can be chosen from the list.
        /// This will allow the blank value to appear.
        /// </summary>
        [DefaultValue(true)]
        public bool AllowBlankProperty
        {
            get { return m_bAllowBlankProperty; }
            set
            {
                // Changing this does not rebuild the filtered list. The blank entry appears or
                // disappears on the next RefreshAvailableProperties.
                if (m_bAllowBlankProperty != value)
                {
                    m_bAllowBlankProperty = value;

                    OnAllowBlankPropertyChanged();
                }
            }
        }

        #endregion

        #region cboMenus UI Events

        private void cbxProperties_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedPropertyChanged();
        }

        #endregion

        #region cboMenus Events

        /// <summary>
        /// Raises the 'SelectedPropertyChanged' event when appropriate.
        /// </summary>
        protected void OnSelectedPropertyChanged()
        {
            // Events are swallowed while the filtered list is being rebuilt.
            if (!m_bReloadingFilteredAvailableProperties && SelectedPropertyChanged != null)
            {
                SelectedPropertyChanged(this, new EventArgs());
            }
        }



        /// <summary>
        ///  Raises when the available Properties has been modified.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void AvailableProperties_ListChanged(object sender, ListChangedEventArgs e)
        {
            OnAvailablePropertiesModified(e);
        }
        #endregion

        #region Public functions

        /// <summary>
        /// Gets or sets whether on an available properties change the internal filtered version will be automatically refreshed.
        /// </summary>
        [DefaultValue(false)]
        public bool AutoRefreshAvailableProperties
        {
            get { return bAutoRefreshAvailableProperties; }
            set
            {
                // Only stores the flag. Turning it on does not refresh the filtered list until the
                // source list next changes.
                if (bAutoRefreshAvailableProperties != value)
                {
                    bAutoRefreshAvailableProperties = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets whether the 'Properties' group box will be shown or not.
        /// </summary>
        [DefaultValue(false)]
        public bool ShowProperties
        {
            get { return m_bShowProperties; }
            set
            {
                if (m_bShowProperties != value)
                {
                    m_bShowProperties = value;
                    // Pushes the new value to the panel and raises ShowPropertiesChanged.
                    OnShowPropertiesChanged();
                }
            }
        }

        /// <summary>
        /// Reloads all available properties from the original, unsorted list of available properties.
        /// </summary>
        public void RefreshAvailableProperties(bool UpdateSelectedProperty)
        {
            //turn off all events to try to minimize the amount changed events raised
            m_bReloadingFilteredAvailableProperties = true;

            //clear the current filtered list
            m_oFilteredAvailableProperties.Clear();

            //if blanks are allowed, add one blank
            if (AllowBlankProperty)
            {
                m_oFilteredAvailableProperties.Add(new KeyValuePair<string, string>(Strings.NA, ""));
            }

            //now fill the list up with all available properties
            foreach (KeyValuePair<string, string> oProperty in AvailableProperties)
            {
                m_oFilteredAvailableProperties.Add(oProperty);
            }

            //all done
            m_bReloadingFilteredAvailableProperties = false;

            //update the selected prop if requested
            if (UpdateSelectedProperty && cbxProperties.SelectedItem != null)
            {
                OnSelectedPropertyChanged();
            }
        }

        /// <summary>
        /// Raises the <see cref="AvailablePropertiesModified"/> event.
        /// </summary>
        protected virtual void OnAvailablePropertiesModified(ListChangedEventArgs SourceArgs)
        {
            //if auto refresh is on, refresh!
            if (AutoRefreshAvailableProperties)
            {
                RefreshAvailableProperties(false);
            }

            if (AvailablePropertiesModified != null)
            {
                AvailablePropertiesModified(this, SourceArgs);
            }

            //if the auto refresh is on and there is only one option available make sure it is selected
            if (AutoRefreshAvailableProperties && m_oFilteredAvailableProperties.Count == 1)
            {
                if (cbxProperties.SelectedItem != null)
                {
                    OnSelectedPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Gets the value of the currently selected property.
        /// </summary>
        public string CurrentProperty {
            
            get
            {
                // When the blank entry is selected, this returns an empty string.
                return cbxProperties.SelectedValue != null ? cbxProperties.SelectedValue.ToString() : String.Empty;

            }
        }
        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(GrilleTargetControl));
            this.pnlGrilleApps = new Panel();
            this.cbxGrilleApp = new ComboBox();
            this.label1 = new Label();
            this.pnlGrillePatterns = new Panel();
            this.cbxGrillePattern = new ComboBox();
            this.label2 = new Label();
            this.panel1 = new Panel();
            this.chkGrillePattern = new CheckBox();
            this.chkGrilleApp = new CheckBox();
            this.cbxProperties = new ComboBox();
            this.lplProperties = new Label();
            this.pnlProperties = new Panel();
            this.pnlGrilleApps.SuspendLayout();
            this.pnlGrillePatterns.SuspendLayout();
            this.panel1.SuspendLayout();
            this.pnlProperties.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlGrilleApps
            // 
            resources.ApplyResources(this.pnlGrilleApps, "pnlGrilleApps");
            this.pnlGrilleApps.Controls.Add(this.cbxGrilleApp);
            this.pnlGrilleApps.Controls.Add(this.label1);
            this.pnlGrilleApps.Name = "pnlGrilleApps";
            // 
            // cbxGrilleApp
            // 
            resources.ApplyResources(this.cbxGrilleApp, "cbxGrilleApp");
            this.cbxGrilleApp.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbxGrilleApp.FormattingEnabled = true;
            this.cbxGrilleApp.Name = "cbxGrilleApp";
            this.cbxGrilleApp.SelectedIndexChanged += new EventHandler(this.cbxGrilleApp_SelectedIndexChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // pnlGrillePatterns
            // 
            resources.ApplyResources(this.pnlGrillePatterns, "pnlGrillePatterns");
            this.pnlGrillePatterns.Controls.Add(this.cbxGrillePattern);
            this.pnlGrillePatterns.Controls.Add(this.label2);
            this.pnlGrillePatterns.Name = "pnlGrillePatterns";
            // 
            // cbxGrillePattern
            // 
            resources.ApplyResources(this.cbxGrillePattern, "cbxGrillePattern");
            this.cbxGrillePattern.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbxGrillePattern.FormattingEnabled = true;
            this.cbxGrillePattern.Name = "cbxGrillePattern";
            this.cbxGrillePattern.SelectedIndexChanged += new EventHandler(this.cbxGrillePattern_SelectedIndexChanged);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.chkGrillePattern);
            this.panel1.Controls.Add(this.chkGrilleApp);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // chkGrillePattern
            // 
            resources.ApplyResources(this.chkGrillePattern, "chkGrillePattern");
            this.chkGrillePattern.Name = "chkGrillePattern";
            this.chkGrillePattern.UseVisualStyleBackColor = true;
            this.chkGrillePattern.CheckedChanged += new EventHandler(this.chkGrillePattern_CheckedChanged);
            // 
            // chkGrilleApp
            // 
            resources.ApplyResources(this.chkGrilleApp, "chkGrilleApp");
            this.chkGrilleApp.Name = "chkGrilleApp";
            this.chkGrilleApp.UseVisualStyleBackColor = true;
            this.chkGrilleApp.CheckedChanged += new EventHandler(this.chkGrilleApp_CheckedChanged);
            // 
            // cbxProperties
            // 
            resources.ApplyResources(this.cbxProperties, "cbxProperties");
            this.cbxProperties.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbxProperties.FormattingEnabled = true;
            this.cbxProperties.Name = "cbxProperties";
            this.cbxProperties.SelectedIndexChanged += new EventHandler(this.cbxProperties_SelectedIndexChanged);
            // 
            // lplProperties
            // 
            resources.ApplyResources(this.lplProperties, "lplProperties");
            this.lplProperties.Name = "lplProperties";
            // 
            // pnlProperties
            // 
            resources.ApplyResources(this.pnlProperties, "pnlProperties");
            this.pnlProperties.Controls.Add(this.cbxProperties);
            this.pnlProperties.Controls.Add(this.lplProperties);
            this.pnlProperties.Name = "pnlProperties";
            // 
            // GrilleTargetControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlProperties);
            this.Controls.Add(this.pnlGrillePatterns);
            this.Controls.Add(this.pnlGrilleApps);
            this.Controls.Add(this.panel1);
            this.Name = "GrilleTargetControl";
            this.Load += new EventHandler(this.GrilleTargetControl_Load);
            this.pnlGrilleApps.ResumeLayout(false);
            this.pnlGrillePatterns.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.pnlProperties.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
