using System;
using System.ComponentModel;
using System.Windows.Forms;

using Disable;

using EditorClassLibrary;


namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// Control for displaying and editing the details of a Rule.
    /// </summary>
    [ErrorOrExceptionStatus(ExceptionStatusEnum.FullyHandled)]
    [ToDo(ToDoEnum.IncompleteExceptionHandling)]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public partial class RuleDetailsControl : BaseControl
    {
        /// <summary>
        /// Stays null until SourceRuleDefinition is set; the designer also starts the inner panel
        /// with a null rule.
        /// </summary>
        RuleDefinition oSourceRuleDef=null;



        /// <summary>
        /// Event raised when SourceRuleDefinition changes.
        /// </summary>
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Data")]
        [Description("Event raised when SourceRuleDefinition changes.")]
        public event EventHandler SourceRuleChanged;

        /// <summary>
        /// Event raised when the user clicks the Add/Edit Table Lookup button.
        /// </summary>
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Action")]
        [Description("Event raised when the user clicks the Add/Edit Table Lookup button.")]
        public event EventHandler AddEditTableLookupClicked;

        /// <summary>
        /// Constructor.
        /// </summary>
        public RuleDetailsControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Initialization routine.
        /// </summary>
        /// <param name="appObject">The application context object.</param>
        public void Initialize(EditorAppObject appObject)
        {
            // Must be called before the inner panel loads, checks or saves details, since it takes
            // the application context only here.
            oTargetActionConditionRuleDetailsControl.Initialize(appObject);
        }

        /// <summary>
        /// The source rule definition.
        /// </summary>
        public RuleDefinition SourceRuleDefinition
        {
            get
            {
                return oSourceRuleDef;
            }
            set
            {
                // The casts to object force a reference comparison, so an overloaded == on
                // RuleDefinition cannot suppress or cause a change. Assigning the same instance
                // again raises nothing, so a rule edited in place does not refresh the inner panel
                // this way.
                if ((object)oSourceRuleDef != (object)value)
                {
                    oSourceRuleDef = value;
                    // Runs after the field is updated, because OnSourceRuleChanged reads the
                    // property rather than the value.
                    OnSourceRuleChanged();
                }
            }
        }

        /// <summary>
        /// Reload the list of custom functions from the configuration file.
        /// </summary>
        public override void ReloadCustomFunctions()
        {
            oTargetActionConditionRuleDetailsControl.ReloadCustomFunctions();
        }

        /// <summary>
        /// Validates the rule details for correctness and stores the results in the validation manager passed in.
        /// </summary>
        /// <param name="SourceRuleDef">The rule definition with the details to be validated.</param>
        /// <param name="ValidationErrors">A reference to the validation errors manager to report errors to.</param>
        /// <returns>True if the rule details are valid.  False otherwise.</returns>
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            // Validation, loading and saving all act on the rule passed in, not on
            // SourceRuleDefinition, so callers may check or save a rule other than the one shown.
            return oTargetActionConditionRuleDetailsControl.AreRuleDetailsValid(SourceRuleDef, ref ValidationErrors);
        }

        /// <summary>
        /// Loads details into controls from details within the specified source rule.
        /// </summary>
        /// <param name="SourceRuleDef">The rule containing the details to be loaded.</param>
        /// <param name="LoadErrors">The load errors manager to report any errors to.</param>
        /// <returns>True if the details were successfully loaded.  False otherwise.</returns>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            return oTargetActionConditionRuleDetailsControl.LoadRuleDetails(SourceRuleDef, ref LoadErrors);
        }

        /// <summary>
        /// Saves the details from the controls into the specified rule.
        /// </summary>
        /// <param name="SourceRuleDef">The rule in which to save the details.</param>
        /// <param name="SaveErrors">The save errors manager to report any errors to.</param>
        /// <returns>True if the details were successfully saved to the rule.  False otherwise.</returns>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            return oTargetActionConditionRuleDetailsControl.SaveDetailsToRule(SourceRuleDef, ref SaveErrors);
        }

        /// <summary>
        /// Raises the SourceRuleChanged event.
        /// </summary>
        protected virtual void OnSourceRuleChanged()
        {
            // The inner panel is handed the new rule before listeners are told, so handlers of
            // SourceRuleChanged see both panels holding the same rule. Setting null is passed on
            // too, and still raises the event.
            oTargetActionConditionRuleDetailsControl.SourceRuleDefinition = this.SourceRuleDefinition;

            // The null check guards against raising with no subscribers; the delegate is read
            // twice, so an unsubscribe from another thread between the check and the call is not
            // covered.
            if (SourceRuleChanged != null)
            {
                SourceRuleChanged(this, new EventArgs());
            }
        }

        protected virtual void OnAddEditTableLookupClicked()
        {
            if (AddEditTableLookupClicked != null)
            {
                AddEditTableLookupClicked(this, new EventArgs());
            }
        }

        /// <summary>
        /// Re-raises the inner panel's click with this control as sender, so listeners only need to
        /// subscribe here and never see the inner panel.
        /// </summary>
        private void oTargetActionConditionRuleDetailsControl_AddEditTableLookupClicked(object sender, EventArgs e)
        {
            OnAddEditTableLookupClicked();
        }
    }
}
