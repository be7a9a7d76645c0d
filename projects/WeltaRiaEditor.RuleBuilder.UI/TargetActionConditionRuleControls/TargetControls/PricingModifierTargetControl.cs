using System;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    /// <summary>
    /// Target control for selecting a pricing modifier, filtered by category.
    /// </summary>
    public class PricingModifierTargetControl : BaseControl
    {
        /// <summary>
        /// Starts as an empty list so that a category change before Initialize, including the one
        /// raised when the constructor binds the category combo, filters to an empty list.
        /// </summary>
        private PriceModList _availablePricingMods = new PriceModList();
        private PriceModCategory _currentCategory;
        private PriceMod _selectedPriceMod;
        #region Component Designer generated code

        private System.ComponentModel.IContainer components = null;
        #endregion

        #region Events

        /// <summary>
        /// The selected price mod has changed.
        /// </summary>
        public event EventHandler SelectedPricingModChanged;
        #endregion

        /// <summary>
        /// Initializes a new instance of the PricingModifierTargetControl class.
        /// </summary>
        public PricingModifierTargetControl()
        {
            InitializeComponent();
            this.comboBoxCategory.DisplayMember = "DisplayName";
            this.comboBoxCategory.ValueMember = "EnumValue";
            this.comboBoxCategory.DataSource = EnumComboBox<PriceModCategory>.CreateDataSourceFor(null, false, false, WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager);
        }

        /// <summary>
        /// Initialization method: sets the available pricing modifiers as the
        /// data source of the pricing modifier combo box.
        /// </summary>
        public void Initialize(PriceModList availablePriceMods)
        {
            _availablePricingMods = availablePriceMods;
            cbxPricingModifier.DisplayMember = "Name";
            cbxPricingModifier.ValueMember = "ID";
            // The full list is bound here and is not filtered by the current category until the
            // category changes or a rule is loaded.
            cbxPricingModifier.DataSource = _availablePricingMods;
        }

        /// <summary>
        /// Getter for the currently selected PriceMod.
        /// </summary>
        public PriceMod SelectedPriceMod
        {
            get { return _selectedPriceMod; }
        }

        #region Property implementations

        /// <summary>
        ///     Property override for Type
        /// </summary>
        public override RuleDetailControlTypes Type
        {
            get { return RuleDetailControlTypes.Target; }
        }
        #endregion

        #region Function implementations

        /// <summary>
        ///     Method to test whether the control contains valid data or not.
        ///     Called before the object's SaveDetailsToRule method and the parent UI's save method
        ///     so that the parent knows whether the save can proceed, and so that the object's
        ///     SaveDetailsToRule method can trust the validity of the data.
        /// </summary>
        /// <param name="SourceRuleDef">An existing RuleDefinition object</param>
        /// <param name="ValidationErrors">An error collection for returning all error messages at once</param>
        /// <returns>False (data is not valid) if problems are found with the control's data</returns>
        public override bool AreRuleDetailsValid(
            RuleDefinition SourceRuleDef,
            ref RuleDetailValidationErrorManager ValidationErrors)
        {
            var wasSuccessful = true;

            // Check to see if the cbx is initialized and filled out (if at all possible).
            if (this.cbxPricingModifier.SelectedValue == null)
            {
                // SelectedValue is null when nothing is selected, including when the chosen
                // category has no modifiers.
                ValidationErrors.AddMessage(Strings.SelectAPricingModifierAsTarget);
                wasSuccessful = false;
            }

            return wasSuccessful;
        }

        /// <summary>
        ///     Method to Load the control with Rule Details - called from
        ///     controls parent RuleDetailUI object.
        /// </summary>
        /// <param name="SourceRuleDef">An existing RuleDefinition object</param>
        /// <param name="LoadErrors">An error collection for returning all error messages at once</param>
        /// <returns>False (load was unsuccessful) if problems are encountered while loading or if the ruleDef has invalid data</returns>
        public override bool LoadRuleDetails(
            RuleDefinition SourceRuleDef,
            ref RuleDetailLoadErrorManager LoadErrors)
        {
            var wasSuccessful = true;

            var pricingModRuleDef = SourceRuleDef.ActionInformation as PricingRuleAction;
            // An ID of zero or less counts as no target, so the load fails and reports it.
            if (pricingModRuleDef.TargetPriceModID > 0)
            {
                cbxPricingModifier.SelectedValue = pricingModRuleDef.TargetPriceModID;
                
                // and also set the category based on the selected item.
                if (cbxPricingModifier.SelectedItem != null)
                {
                    var thisPriceMod = (PriceMod) cbxPricingModifier.SelectedItem;
                    this.comboBoxCategory.SelectedValue = thisPriceMod.Category;
                }

                // By this point, setting the category above has normally run
                // comboBoxCategory_SelectedIndexChanged, which filters and updates
                // _currentCategory. Filtering again here makes sure the list matches
                // _currentCategory, and FilterPriceModsFromCategory selects the loaded modifier
                // again by ID.
                FilterPriceModsFromCategory(this._currentCategory);
            }
            else
            {
                wasSuccessful = false;
                LoadErrors.AddMessage(Strings.NoTargetPriceModSpecifiedForLoadedRule);
            }

            return wasSuccessful;
        }

        /// <summary>
        ///     Method to put values from the current state of the control
        ///     onto a RuleDefinition object — this is where the actual RuleDefinition object
        ///     used for saving gets loaded with data.
        /// </summary>
        /// <param name="SourceRuleDef">An existing RuleDefinition object</param>
        /// <param name="SaveErrors">An error collection for returning all error messages at once</param>
        /// <returns>False (save was unsuccessful) if the SourceRuleDef cannot be modified to contain
        ///     all valid data for this object.</returns>
        public override bool SaveDetailsToRule(
            RuleDefinition SourceRuleDef,
            ref RuleDetailSaveErrorManager SaveErrors)
        {
            var wasSuccessful = true;

            var pricingRuleDef = SourceRuleDef.ActionInformation as PricingRuleAction;
            if (cbxPricingModifier.SelectedValue != null)
            {
                // This cast expects ID to be an int. AreRuleDetailsValid has already rejected a
                // null value.
                pricingRuleDef.TargetPriceModID = (int)cbxPricingModifier.SelectedValue;
                pricingRuleDef.TargetPriceMod = (PriceMod)cbxPricingModifier.SelectedItem;
            }
            else
            {
                wasSuccessful = false;
                SaveErrors.AddMessage(Strings.SelectAPricingModifierAsTarget);
            }

            return wasSuccessful;
        }
        #endregion

        #region Private helper methods

        /// <summary>
        /// Method to take care of notifying outside handlers that the price mod has changed.
        /// </summary>
        protected virtual void OnSelectedPricingModChanged()
        {
            // The selection is cached before handlers run, so SelectedPriceMod matches the combo
            // box. It is null when nothing is selected.
            _selectedPriceMod = (PriceMod)cbxPricingModifier.SelectedItem;
            if (SelectedPricingModChanged != null)
            {
                SelectedPricingModChanged(this, new EventArgs());
            }
        }
        #endregion

        /// <summary>
        /// This runs for every index change, including the ones caused by filtering and loading,
        /// not only user picks.
        /// </summary>
        private void cbxPricingModifier_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedPricingModChanged();
        }

        private void cbxPricingModifier_SelectedValueChanged(object sender, EventArgs e)
        {            
        }

        private void FilterPriceModsFromCategory(PriceModCategory selectedCategory)
        {
            // Save the selected option
            var selectedItem = (PriceMod) cbxPricingModifier.SelectedItem;

            // Builds a new list each time and leaves _availablePricingMods as the full set, so
            // switching back to an earlier category still finds its modifiers.
            var filteredList = new PriceModList(_availablePricingMods.Where(x => x.Category == selectedCategory).ToList());
            
            // Replacing the DataSource resets the selection and raises SelectedIndexChanged, which
            // raises SelectedPricingModChanged. That is why the previous item is saved before this
            // line.
            cbxPricingModifier.DataSource = filteredList;

            // Attempt to find and select the matching price mod by ID in the newly filtered list
            if (selectedItem != null)
                cbxPricingModifier.SelectedValue = selectedItem.ID;
        }

        private void comboBoxCategory_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The items are EnumComboBox wrappers because of the DataSource set in the
            // constructor.
            var enumWrapper = (EnumComboBox<PriceModCategory>) comboBoxCategory.SelectedItem;
            var selectedCategory = enumWrapper.EnumValue;
            
            // check to see if it's a category change.
            if (selectedCategory != this._currentCategory)
            {
                FilterPriceModsFromCategory(selectedCategory);
                _currentCategory = selectedCategory;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PricingModifierTargetControl));
            this.pnlPricingModifier = new System.Windows.Forms.Panel();
            this.cbxPricingModifier = new System.Windows.Forms.ComboBox();
            this.labelMod = new System.Windows.Forms.Label();
            this.panelCategory = new System.Windows.Forms.Panel();
            this.comboBoxCategory = new System.Windows.Forms.ComboBox();
            this.labelCategory = new System.Windows.Forms.Label();
            this.pnlPricingModifier.SuspendLayout();
            this.panelCategory.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPricingModifier
            // 
            resources.ApplyResources(this.pnlPricingModifier, "pnlPricingModifier");
            this.pnlPricingModifier.Controls.Add(this.cbxPricingModifier);
            this.pnlPricingModifier.Controls.Add(this.labelMod);
            this.pnlPricingModifier.Name = "pnlPricingModifier";
            // 
            // cbxPricingModifier
            // 
            resources.ApplyResources(this.cbxPricingModifier, "cbxPricingModifier");
            this.cbxPricingModifier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxPricingModifier.FormattingEnabled = true;
            this.cbxPricingModifier.Name = "cbxPricingModifier";
            this.cbxPricingModifier.SelectedIndexChanged += new System.EventHandler(this.cbxPricingModifier_SelectedIndexChanged);
            this.cbxPricingModifier.SelectedValueChanged += new System.EventHandler(this.cbxPricingModifier_SelectedValueChanged);
            // 
            // labelMod
            // 
            resources.ApplyResources(this.labelMod, "labelMod");
            this.labelMod.Name = "labelMod";
            // 
            // panelCategory
            // 
            this.panelCategory.Controls.Add(this.comboBoxCategory);
            this.panelCategory.Controls.Add(this.labelCategory);
            resources.ApplyResources(this.panelCategory, "panelCategory");
            this.panelCategory.Name = "panelCategory";
            // 
            // comboBoxCategory
            // 
            resources.ApplyResources(this.comboBoxCategory, "comboBoxCategory");
            this.comboBoxCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxCategory.FormattingEnabled = true;
            this.comboBoxCategory.Name = "comboBoxCategory";
            this.comboBoxCategory.SelectedIndexChanged += new System.EventHandler(this.comboBoxCategory_SelectedIndexChanged);
            // 
            // labelCategory
            // 
            resources.ApplyResources(this.labelCategory, "labelCategory");
            this.labelCategory.Name = "labelCategory";
            // 
            // PricingModifierTargetControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPricingModifier);
            this.Controls.Add(this.panelCategory);
            this.Name = "PricingModifierTargetControl";
            this.pnlPricingModifier.ResumeLayout(false);
            this.pnlPricingModifier.PerformLayout();
            this.panelCategory.ResumeLayout(false);
            this.panelCategory.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        private Panel pnlPricingModifier;
        private ComboBox cbxPricingModifier;
        private Label labelMod;
        private Panel panelCategory;
        private ComboBox comboBoxCategory;
        private Label labelCategory;
    }
}
