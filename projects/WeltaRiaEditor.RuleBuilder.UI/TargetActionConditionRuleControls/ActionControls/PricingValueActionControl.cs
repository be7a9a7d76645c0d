/*
 * Edits one pricing rule action: the user picks a modification type, then either a fixed number or
 * a lookup source, with an optional multiplier, adder and rounding. The public Initialize(int,
 * IEditorDataAccess) stores the price book and data access and loads the custom function lists.
 * LoadRuleDetails maps a PricingRuleAction onto the combos, radios and checkboxes.
 * AreRuleDetailsValid checks the fields, and SaveDetailsToRule clears every value field on the
 * action and writes back only the chosen source. Designer event handlers pass through protected
 * On... methods that show or hide panels and raise the matching public events, while
 * TargetedPriceModUpdated swaps the pricing variable list to suit the targeted price mod.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex.NameValue;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class PricingValueActionControl: BaseControl
    {
        #region Events
        /// <summary>
        /// Each event is raised by its matching protected On... method. Most are raised after that
        /// method has updated panels or enabled states, but ValueModificationTypeChanged is raised
        /// before its panels are rearranged.
        /// </summary>
        public event EventHandler ValueModificationTypeChanged;
        public event EventHandler ValueLookupTypeChanged;
        /// <summary>
        /// Raised when the standard value radio makes its panel visible, and again when the
        /// standard value text box is validated on losing focus.
        /// </summary>
        public event EventHandler StandardValueChanged;
        /// <summary>
        /// Raised from OnValueLookupTypeChanged and at the end of OnPricingValueTypeChanged, so one
        /// lookup type change raises it right after PricingValueTypeChanged.
        /// </summary>
        public event EventHandler PricingValueLookupChanged;
        public event EventHandler PricingValueTypeChanged;
        public event EventHandler MultiplyValueOptionChanged;
        public event EventHandler IncreaseDecreaseValueOptionChanged;
        /// <summary>
        /// The multiplier and adder value events come from the text boxes' Validated handlers, so
        /// they fire when focus leaves the box, not on each keystroke.
        /// </summary>
        public event EventHandler MultiplyValueChanged;
        public event EventHandler IncreaseDecreaseValueChanged;
        /// <summary>
        /// These selection events come from SelectedIndexChanged, which also fires when code sets a
        /// selection, for example while LoadRuleDetails restores a rule.
        /// </summary>
        public event EventHandler SelectedExistingPriceModChanged;
        public event EventHandler SelectedPricingVariableChanged;
        public event EventHandler SelectedCustomPricingVariableChanged;
        public event EventHandler SelectedTableLookupChanged;
        public event EventHandler SelectedCustomFunctionChanged;
        public event EventHandler RoundResultStateChanged;
        public event EventHandler RoundingDirectionChanged;
        /// <summary>
        /// Comes from the precision box's Validated handler, so it fires only once the box loses
        /// focus.
        /// </summary>
        public event EventHandler RoundingPrecisionChanged;
        #endregion

        #region Member Variables and Properties
        /// <summary>
        /// Exposed without a setter, so the owner fills this same instance. The custom variable
        /// combo is bound to it and follows its additions and removals.
        /// </summary>
        BindingList<NameID> oAvailableCustomVariables = new BindingList<NameID>();
        public BindingList<NameID> AvailableCustomVariables
        {
            get { return oAvailableCustomVariables; }
        }

        /// <summary>
        /// Filled by the owner in the same way and bound to cbxTableLookup, whose SelectedItem is
        /// cast back to NameID on save.
        /// </summary>
        BindingList<NameID> oAvailableLookupTables = new BindingList<NameID>();
        public BindingList<NameID> AvailableLookupTables
        {
            get { return oAvailableLookupTables; }
        }

        /// <summary>
        /// Filled only by ReloadCustomFunctions with Pricing functions from the data access. The
        /// key is the display text and the value is the function ID used as SelectedValue.
        /// </summary>
        BindingList<KeyValuePair<string, int>> oAvailableCustomFunctions = new BindingList<KeyValuePair<string, int>>();
        private BindingList<KeyValuePair<string, int>> AvailableCustomFunctions
        {
            get { return oAvailableCustomFunctions; }
        }

        /// <summary>
        /// Filled by ReloadCustomFunctions with PostAddToCart functions and bound to
        /// cboCustActions, the list used when the modification type is RunCustAction.
        /// </summary>
        BindingList<KeyValuePair<string, int>> oAvailableCustomActions = new BindingList<KeyValuePair<string, int>>();
        private BindingList<KeyValuePair<string, int>> AvailableCustomActions
        {
            get { return oAvailableCustomActions; }
        }

        /// <summary>
        /// Holds Nearest, Up and Down only. None is not offered, because on the action None means
        /// that no rounding was saved.
        /// </summary>
        BindingList<KeyValuePair<string, RoundingDirectionsApplication>> oAvailableRoundingDirections =
            new BindingList<KeyValuePair<string, RoundingDirectionsApplication>>();
        private BindingList<KeyValuePair<string, RoundingDirectionsApplication>> AvailableRoundingDirections
        {
            get { return oAvailableRoundingDirections; }
        }

        /// <summary>
        /// Plain discount names filled by the owner. The selected string itself becomes
        /// DiscountName on save and is matched by text on load.
        /// </summary>
        BindingList<string> oAvailableDiscounts = new BindingList<string>();
        public BindingList<string> AvailableDiscounts
        {
            get { return oAvailableDiscounts; }
        }

        /// <summary>
        /// Plain promotion names, handled like AvailableDiscounts but saved as
        /// PromotionDiscountName.
        /// </summary>
        BindingList<string> oAvailablePromotionDiscounts = new BindingList<string>();
        public BindingList<string> AvailablePromotionDiscounts
        {
            get { return oAvailablePromotionDiscounts; }
        }

        /// <summary>
        /// Zero until the public Initialize runs. LoadRuleDetails compares it with the action's
        /// price book to decide whether the function lists must be reloaded.
        /// </summary>
        private int m_iPriceBookID = 0;

        /// <summary>
        /// Null until Initialize(int, IEditorDataAccess) assigns it. ReloadCustomFunctions
        /// dereferences it on every call.
        /// </summary>
        private IEditorDataAccess _dataAccess;

        /// <summary>
        /// Full variable list that includes SumCatalogListPriceMods. It is bound to
        /// cbxPricingVariable only while TargetedPriceModUpdated sees a misc item in the Option or
        /// LineItem category.
        /// </summary>
        BindingList<KeyValuePair<string, StandardCalculations>> _standardVariables = new BindingList<KeyValuePair<string, StandardCalculations>>();
        /// <summary>
        /// The same variables without SumCatalogListPriceMods. It is the initial data source of
        /// cbxPricingVariable.
        /// </summary>
        BindingList<KeyValuePair<string, StandardCalculations>> _filteredStandardVariables = new BindingList<KeyValuePair<string, StandardCalculations>>();
        /// <summary>
        /// Starts as true because the pricing variable combo is first bound to the filtered list.
        /// </summary>
        bool _usingFilteredVariables = true;

        /// <summary>
        /// Bound with Name as display and ID as value, so SelectedValue is the price mod ID that
        /// Save writes as ValuePriceModID and Load selects by.
        /// </summary>
        PriceModList _availablePriceMods = new PriceModList();
        public PriceModList AvailablePriceMods
        {
            get { return _availablePriceMods; }
            // Rebinding replaces the list the combo shows; the current selection is not kept.
            set
            {
                _availablePriceMods = value;
                cbxExistingPriceMods.DataSource = _availablePriceMods;
            }
        }

        /// <summary>
        /// Always reports Action, which marks this control as the action part of a rule detail.
        /// </summary>
        public override RuleDetailControlTypes Type
        {
            get { return RuleDetailControlTypes.Action; }
        }
        #endregion

        /// <summary>
        /// InitializeComponent must run first, because Initialize binds data sources to the combos
        /// that the designer creates.
        /// </summary>
        public PricingValueActionControl()
        {
            InitializeComponent();

            Initialize();
        }

        /// <summary>
        /// Builds the fixed choice lists and binds every combo. The constructor calls it once, and
        /// the public Initialize(int, IEditorDataAccess) overload is a separate method.
        /// </summary>
        private void Initialize()
        {
            // The order of the Add calls below is the order the lookup types appear in
            // cbxValueType.
            BindingList<KeyValuePair<string, PricingValueLookupTypes>> LookUpPricingValueTypes = new BindingList<KeyValuePair<string, PricingValueLookupTypes>>();
            LookUpPricingValueTypes.Add(new KeyValuePair<string, PricingValueLookupTypes>(Strings.CustomPricingVariable, PricingValueLookupTypes.CustomPricingVariable));
            LookUpPricingValueTypes.Add(new KeyValuePair<string, PricingValueLookupTypes>(Strings.CustomValueFunction, PricingValueLookupTypes.CustomValueFunction));
            LookUpPricingValueTypes.Add(new KeyValuePair<string, PricingValueLookupTypes>(Strings.DiscountLookup, PricingValueLookupTypes.Discounts));
            LookUpPricingValueTypes.Add(new KeyValuePair<string, PricingValueLookupTypes>(Strings.ExistingPriceMod, PricingValueLookupTypes.ExistingPriceMod));
            LookUpPricingValueTypes.Add(new KeyValuePair<string, PricingValueLookupTypes>(Strings.PricingVariable, PricingValueLookupTypes.PricingVariable));
            LookUpPricingValueTypes.Add(new KeyValuePair<string, PricingValueLookupTypes>(Strings.PromotionLookup, PricingValueLookupTypes.Promotions));
            LookUpPricingValueTypes.Add(new KeyValuePair<string, PricingValueLookupTypes>(Strings.TableLookup, PricingValueLookupTypes.TableLookup));

            // Two lists are kept: the full one adds the sum of catalog list price mods, and the
            // filtered one omits it. TargetedPriceModUpdated switches between them.
            _standardVariables = GetStandardVariables(true);
            _filteredStandardVariables = GetStandardVariables(false);

            // Clearing first keeps the list at exactly three entries even if this method runs more
            // than once.
            AvailableRoundingDirections.Clear();
            AvailableRoundingDirections.Add(new
                KeyValuePair<string, RoundingDirectionsApplication>(PKToolsBusinessLogic.Strings.RoundingDirectionsApplication_Nearest,
                                                                    RoundingDirectionsApplication.Nearest));
            AvailableRoundingDirections.Add(new
                KeyValuePair<string, RoundingDirectionsApplication>(PKToolsBusinessLogic.Strings.RoundingDirectionsApplication_Up,
                                                                    RoundingDirectionsApplication.Up));
            AvailableRoundingDirections.Add(new
                KeyValuePair<string, RoundingDirectionsApplication>(PKToolsBusinessLogic.Strings.RoundingDirectionsApplication_Down,
                                                                    RoundingDirectionsApplication.Down));

            // Key and Value are the KeyValuePair property names, so SelectedValue is a
            // PricingValueLookupTypes, which the validator, Save and OnPricingValueTypeChanged
            // cast to directly.
            cbxValueType.DisplayMember = "Key";
            cbxValueType.ValueMember = "Value";
            // Binding a non-empty list gives the combo its first selection, so a lookup type is
            // already chosen before any rule is loaded.
            cbxValueType.DataSource = LookUpPricingValueTypes;

            // Bound to the PriceModList instance held at this point; the AvailablePriceMods setter
            // rebinds when a new list is assigned.
            cbxExistingPriceMods.DisplayMember = "Name";
            cbxExistingPriceMods.ValueMember = "ID";
            cbxExistingPriceMods.DataSource = AvailablePriceMods;

            cbxPricingVariable.DisplayMember = "Key";
            cbxPricingVariable.ValueMember = "Value";
            // Starting on the filtered list matches _usingFilteredVariables being true, so
            // TargetedPriceModUpdated's first swap goes to the full list.
            cbxPricingVariable.DataSource = _filteredStandardVariables;

            cbxCustomPricingVariable.DisplayMember = "Name";
            cbxCustomPricingVariable.ValueMember = "ID";
            cbxCustomPricingVariable.DataSource = AvailableCustomVariables;

            cbxTableLookup.DisplayMember = "Name";
            cbxTableLookup.ValueMember = "ID";
            cbxTableLookup.DataSource = AvailableLookupTables;

            cbxCustomFunction.DisplayMember = "Key";
            cbxCustomFunction.ValueMember = "Value";
            // The list is still empty here; ReloadCustomFunctions fills it later through the
            // public Initialize.
            cbxCustomFunction.DataSource = AvailableCustomFunctions;

            cboCustActions.DisplayMember = "Key";
            cboCustActions.ValueMember = "Value";
            // Bound empty as well. The selected KeyValuePair's key becomes the CustomAction name
            // and its value becomes the function ID on save.
            cboCustActions.DataSource = AvailableCustomActions;

            cbxRoundingDirection.DisplayMember = "Key";
            cbxRoundingDirection.ValueMember = "Value";
            // SelectedValue is the RoundingDirectionsApplication enum, which Save casts directly
            // and Load assigns back.
            cbxRoundingDirection.DataSource = AvailableRoundingDirections;

            // These lists hold plain strings, which have no Name member, so the selected item
            // itself is the string name used on save.
            cbxDiscounts.DisplayMember = "Name";
            cbxDiscounts.ValueMember = "Name";
            cbxDiscounts.DataSource = AvailableDiscounts;

            cbxPromotions.DisplayMember = "Name";
            cbxPromotions.ValueMember = "Name";
            cbxPromotions.DataSource = AvailablePromotionDiscounts;

            // The combo uses Items rather than a data source, so SelectedItem is the raw string
            // that Save's if chain and the change handler compare with the ValueModificationTypes
            // values.
            cbModificationType.Items.Clear();
            // Only the "Pricing" group of modification types is offered, and they are plain
            // strings compared by text in Save and in OnValueModificationTypeChanged.
            cbModificationType.Items.AddRange(ValueModificationTypes.Values("Pricing"));
        }

        /// <summary>
        /// Builds the standard variable choices; the sum of catalog list price mods is added last,
        /// and only when asked for.
        /// </summary>
        private BindingList<KeyValuePair<string, StandardCalculations>> GetStandardVariables(bool includeSumCatalogListPrice)
        {
            // A new list is built on each call, so the full and filtered fields never share an
            // instance. The order of the Add calls below is the display order.
            BindingList<KeyValuePair<string, StandardCalculations>> standardVariables = new BindingList<KeyValuePair<string, StandardCalculations>>();
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_CallHeight, StandardCalculations.CallHeight));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_CallWidth, StandardCalculations.CallWidth));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_FrameHeight, StandardCalculations.FrameHeight));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_FrameWidth, StandardCalculations.FrameWidth));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_GlassHeight, StandardCalculations.GlassHeight));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_GlassWidth, StandardCalculations.GlassWidth));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_GothicLites, StandardCalculations.GothicLites));

            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_RadiusLites, StandardCalculations.RadiusLites));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_RectangleLites, StandardCalculations.RectangleLites));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_SpiderLites, StandardCalculations.SpiderLites));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_SpokeLites, StandardCalculations.SpokeLites));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_TotalLites, StandardCalculations.TotalLites));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_MullThickness, StandardCalculations.MullThickness));
            // These two labels come from this namespace's Strings, while the other entries use
            // PKToolsBusinessLogic.Strings.
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(Strings.WrappingHeightAllUnits, StandardCalculations.Wrapping_Height));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(Strings.WrappingWidthAllUnits, StandardCalculations.Wrapping_Width));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_SubUnitFace, StandardCalculations.SubUnitFace));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_SubUnitHeight, StandardCalculations.SubUnitHeight));
            standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_SubUnitWidth, StandardCalculations.SubUnitWidth));

            // With the flag set, the list has 19 entries, ending with SumCatalogListPriceMods.
            // Without it, the list has the first 18.
            if (includeSumCatalogListPrice)
            {
                standardVariables.Add(new KeyValuePair<string, StandardCalculations>(PKToolsBusinessLogic.Strings.StandardCalculations_SumCatalogListPriceMods, StandardCalculations.SumCatalogListPriceMods));
            }

            return standardVariables;
        }

        #region Initialize Function
        /// <summary>
        /// Must be called before ReloadCustomFunctions or LoadRuleDetails, because both use
        /// _dataAccess.
        /// </summary>
        public void Initialize(int PriceBookID, IEditorDataAccess dataAccess)
        {
            // Stored before the reload because GetCustomFunctions is queried with this price book
            // ID.
            m_iPriceBookID = PriceBookID;
            _dataAccess = dataAccess;

            ReloadCustomFunctions();
        }

        /// <summary>
        /// Rebuilds both function lists for the current price book and selects again the item whose
        /// ID was selected before. IDs of zero or below are never selected again. _dataAccess must
        /// be set first through Initialize(int, IEditorDataAccess).
        /// </summary>
        public override void ReloadCustomFunctions()
        {
            // -1 stands for no previous selection. Only IDs above zero are re-selected, so -1
            // never matches a function.
            int iSelectedFuncID = -1;
            if (cbxCustomFunction.SelectedValue != null)
            {
                // The cast holds because ValueMember is Value on KeyValuePair<string, int>, so
                // SelectedValue is the int function ID.
                iSelectedFuncID = (int)cbxCustomFunction.SelectedValue;
            }

            AvailableCustomFunctions.Clear();
            // Clearing the list can reset the selection, so the previous ID is read before the
            // clear.
            KeyValuePair<string, int>[] PricingFuncs = _dataAccess.GetCustomFunctions(CustomFunctionTypes.Pricing, m_iPriceBookID);
            // Example: if ID 7 was selected and the new array contains a pair with value 7, that
            // pair is selected again. If 7 is gone, no explicit selection is made.
            foreach (KeyValuePair<string, int> func in PricingFuncs)
            {
                AvailableCustomFunctions.Add(func);
                if (iSelectedFuncID > 0 && func.Value == iSelectedFuncID)
                {
                    // Assigning SelectedItem finds the added entry because KeyValuePair is a
                    // struct compared by its key and value.
                    cbxCustomFunction.SelectedItem = func;
                }
            }

            // Reload custom functions list for custom actions.
            iSelectedFuncID = -1;
            if (this.cboCustActions.SelectedValue != null)
            {
                iSelectedFuncID = (int)cboCustActions.SelectedValue;
            }

            AvailableCustomActions.Clear();
            // These PostAddToCart functions feed cboCustActions. Save wraps the chosen one as a
            // CustomFunction of type Action.
            KeyValuePair<string, int>[] PostAddToCardFuncs = _dataAccess.GetCustomFunctions(CustomFunctionTypes.PostAddToCart, m_iPriceBookID);
            foreach (KeyValuePair<string, int> func in PostAddToCardFuncs)
            {
                AvailableCustomActions.Add(func);
                if (iSelectedFuncID > 0 && func.Value == iSelectedFuncID)
                {
                    cboCustActions.SelectedItem = func;
                }
            }
        }
        #endregion

        /// <summary>
        /// Every check runs and adds its own message, so the user sees all problems at once; the
        /// result is false if any check failed.
        /// </summary>
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            // Starts true and only ever changes to false, so one failed check makes the result
            // false no matter how many others pass.
            bool ValidationSuccessful = true;

            if (cbModificationType.SelectedItem == null)
            {
                ValidationErrors.AddMessage(Strings.SelectActionOption);
                ValidationSuccessful = false;
            }
            // pnlCustomAction is shown only for RunCustAction, so this requires a custom action in
            // that mode. It reuses the same message as a missing modification type.
            if (pnlCustomAction.Visible && cboCustActions.SelectedItem == null)
            {
                ValidationErrors.AddMessage(Strings.SelectActionOption);
                ValidationSuccessful = false;
            }

            // The direction and precision are required only while rounding is ticked. Save reads
            // them under the same condition.
            if (chkRoundResult.Checked)
            {
                if (cbxRoundingDirection.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.SpecifyRoundingDirection);
                    ValidationSuccessful = false;
                }

                // An empty precision is reported on its own, separately from a non-numeric one.
                if (tbxRoundingPrecision.Text.Length > 0)
                {
                    // Example: "abc" adds the numeric-precision message, while an empty box adds
                    // only the specify-precision message below.
                    double iOutVal = 0;
                    if (!Double.TryParse(tbxRoundingPrecision.Text, out iOutVal))
                    {
                        ValidationErrors.AddMessage(Strings.RoundingPrecisionValueNeedsToBeInNumeric);
                        ValidationSuccessful = false;
                    }
                }
                else
                {
                    ValidationErrors.AddMessage(Strings.SpecifyAPrecisionValueToRoundTo);
                    ValidationSuccessful = false;
                }
            }

            // The value choice is required only while panel5 is visible; the custom action mode
            // hides it because that mode has no value.
            if (!radStandardValue.Checked && !radPricingValueLookup.Checked && panel5.Visible)
            {
                ValidationErrors.AddMessage(Strings.SelectValueOption);
                ValidationSuccessful = false;
            }

            // The standard value is checked whenever its radio is set; neither check here depends
            // on panel visibility.
            if (radStandardValue.Checked)
            {
                if (tbxStandardValue.Text.Length > 0)
                {
                    double dblValue = 0;
                    if (!Double.TryParse(tbxStandardValue.Text, out dblValue))
                    {
                        ValidationErrors.AddMessage(Strings.StandardValueNeedsToBeInNumeric);
                        ValidationSuccessful = false;
                    }
                    else
                    {
                        // Division by a zero standard value is refused. The match is by text: any
                        // modification type whose name contains "divide", in any case, is covered.
                        if (dblValue == 0 && cbModificationType.SelectedItem != null && ((string)cbModificationType.SelectedItem).ToLower().Contains("divide"))
                        {
                            ValidationErrors.AddMessage(Strings.StandardValueNeedsToBeNonZeroOnDivision);
                            ValidationSuccessful = false;
                        }
                    }
                }
                else
                {
                    ValidationErrors.AddMessage(Strings.SpecifyStandardValue);
                    ValidationSuccessful = false;
                }
            }

            // Only the combo for the selected lookup type is checked. Other lookup combos may be
            // empty without failing validation.
            if (radPricingValueLookup.Checked)
            {
                if (cbxValueType.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.SpecifyValueLookupType);
                    ValidationSuccessful = false;
                }
                else
                {
                    // The switch has a case for each of the seven types that Initialize adds to
                    // cbxValueType.
                    switch ((PricingValueLookupTypes)cbxValueType.SelectedValue)
                    {
                        case PricingValueLookupTypes.ExistingPriceMod:
                            if (cbxExistingPriceMods.SelectedValue == null)
                            {
                                ValidationErrors.AddMessage(Strings.SpecifyAnExistingPricemod);
                                ValidationSuccessful = false;
                            }
                            break;
                        case PricingValueLookupTypes.PricingVariable:
                            if (cbxPricingVariable.SelectedValue == null)
                            {
                                ValidationErrors.AddMessage(Strings.SpecifyPricingVariable);
                                ValidationSuccessful = false;
                            }
                            break;
                        case PricingValueLookupTypes.CustomPricingVariable:
                            if (cbxCustomPricingVariable.SelectedValue == null)
                            {
                                ValidationErrors.AddMessage(Strings.SpecifyCustomPricingVariable);
                                ValidationSuccessful = false;
                            }
                            break;
                        case PricingValueLookupTypes.TableLookup:
                            if (cbxTableLookup.SelectedValue == null)
                            {
                                ValidationErrors.AddMessage(Strings.SpecifyTableLookup);
                                ValidationSuccessful = false;
                            }
                            break;
                        case PricingValueLookupTypes.CustomValueFunction:
                            if (cbxCustomFunction.SelectedValue == null)
                            {
                                ValidationErrors.AddMessage(Strings.SpecifyCustomFunction);
                                ValidationSuccessful = false;
                            }
                            break;
                        // The discount name and its default are checked independently, so both
                        // messages can be added together.
                        case PricingValueLookupTypes.Discounts:
                            if (cbxDiscounts.SelectedValue == null)
                            {
                                ValidationErrors.AddMessage(Strings.SpecifyDiscount);
                                ValidationSuccessful = false;
                            }
                            double defaultDiscountValue = 0;
                            // A default of zero is allowed; only a negative, empty or non-numeric
                            // default is rejected. Example: "0" passes and "-1" fails.
                            if (string.IsNullOrWhiteSpace(textBoxDiscountDefaultValue.Text) ||
                                !Double.TryParse(textBoxDiscountDefaultValue.Text, out defaultDiscountValue) ||
                                defaultDiscountValue < 0)
                            {
                                ValidationErrors.AddMessage(Strings.ValidPositiveDefaultValueRequired);
                                ValidationSuccessful = false;
                            }
                            break;
                        case PricingValueLookupTypes.Promotions:
                            if (cbxPromotions.SelectedValue == null)
                            {
                                ValidationErrors.AddMessage(Strings.SpecifyPromotion);
                                ValidationSuccessful = false;
                            }
                            // Same rule as the discount default: zero passes; an empty,
                            // non-numeric or negative default fails.
                            double defaultPromotionValue = 0;
                            if (string.IsNullOrWhiteSpace(textBoxPromotionDefaultValue.Text) ||
                                !Double.TryParse(textBoxPromotionDefaultValue.Text, out defaultPromotionValue) ||
                                defaultPromotionValue < 0)
                            {
                                ValidationErrors.AddMessage(Strings.ValidPositiveDefaultValueRequired);
                                ValidationSuccessful = false;
                            }
                            break;
                    }
                }

                // The multiplier and adder are checked only for lookup values, which matches Save
                // reading them only on that path.
                if (chkMultiplyValue.Checked)
                {
                    // An empty box adds only the specify message and a non-numeric one adds only
                    // the numeric message, never both.
                    if (tbxMultiplyValue.Text.Length > 0)
                    {
                        double dblMultiplyValue = 0;
                        if (!Double.TryParse(tbxMultiplyValue.Text, out dblMultiplyValue))
                        {
                            ValidationErrors.AddMessage(Strings.MultiplyValueNeedsToBeNumeric);
                            ValidationSuccessful = false;
                        }
                    }
                    else
                    {
                        ValidationErrors.AddMessage(Strings.SpecifyMultiplicationValue);
                        ValidationSuccessful = false;
                    }
                }

                if (chkIncreaseDecreaseValue.Checked)
                {
                    // The adder follows the same empty-then-numeric checks as the multiplier
                    // above.
                    if (tbxAdderValue.Text.Length > 0)
                    {
                        double dblAdderValue = 0;
                        if (!Double.TryParse(tbxAdderValue.Text, out dblAdderValue))
                        {
                            ValidationErrors.AddMessage(Strings.AdderNeedsToBeNumeric);
                            ValidationSuccessful = false;
                        }
                    }
                    else
                    {
                        ValidationErrors.AddMessage(Strings.SpecifyAdderValue);
                        ValidationSuccessful = false;
                    }
                }
            }

            // Callers read the collected messages from ValidationErrors; the bool only says
            // whether any were added.
            return ValidationSuccessful;
        }

        /// <summary>
        /// Restores the controls from the action's stored values. Each SelectedItem or
        /// SelectedValue assignment can raise change handlers that show or hide panels, so the
        /// modification type is set before the value controls.
        /// </summary>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            // Nothing below sets this to false, so the method returns true on every path that
            // returns.
            bool LoadSuccessful = true;

            // The rest of the method reads the action's fields directly, so ActionInformation is
            // expected to hold a PricingRuleAction.
            PricingRuleAction action = SourceRuleDef.ActionInformation as PricingRuleAction;
            // The lists depend on the price book, so a rule from another price book reloads the
            // custom functions before any selection is restored; it relies on _dataAccess already
            // being set.
            if (m_iPriceBookID != action.PriceBookID)
            {
                Initialize(action.PriceBookID, _dataAccess);
            }

            // The reverse of Save's if chain. Each assignment raises SelectedIndexChanged, whose
            // handler arranges the panels before the value controls below are filled.
            switch (action.Action)
            {
                case SRActions.SetCatalogListPriceMod:
                    cbModificationType.SelectedItem = ValueModificationTypes.SetValue;
                    break;
                case SRActions.SumCatalogListPriceMods:
                    cbModificationType.SelectedItem = ValueModificationTypes.PlusEquals;
                    break;
                case SRActions.MinusCatalogListPriceMods:
                    cbModificationType.SelectedItem = ValueModificationTypes.MinusEquals;
                    break;
                case SRActions.MultiplyCatalogListPriceMods:
                    cbModificationType.SelectedItem = ValueModificationTypes.TimesEquals;
                    break;
                case SRActions.DivideCatalogListPriceMods:
                    cbModificationType.SelectedItem = ValueModificationTypes.DivideEquals;
                    break;
                case SRActions.SetQuantity:
                    cbModificationType.SelectedItem = ValueModificationTypes.SetQuantity;
                    break;
                case SRActions.SumQuantity:
                    cbModificationType.SelectedItem = ValueModificationTypes.PlusQuantity;
                    break;
                case SRActions.MinusQuantity:
                    cbModificationType.SelectedItem = ValueModificationTypes.MinusQuantity;
                    break;
                case SRActions.MultiplyQuantity:
                    cbModificationType.SelectedItem = ValueModificationTypes.TimesQuantity;
                    break;
                case SRActions.DivideQuantity:
                    cbModificationType.SelectedItem = ValueModificationTypes.DivideQuantity;
                    break;
                case SRActions.SetItemNumber:
                    cbModificationType.SelectedItem = ValueModificationTypes.SetItemNumber;
                    break;
                case SRActions.RunCustomActionFunction:
                    cbModificationType.SelectedItem = ValueModificationTypes.RunCustAction;
                    // The ID finds a match only if it is already in AvailableCustomActions, which
                    // the price book check above reloads when needed.
                    cboCustActions.SelectedValue = action.CustomActionFunctionID;
                    break;
                // An action not listed, such as None, leaves the modification type combo as it
                // was.
                default:
                    break;
            }

            // Custom action rules carry no value, multiplier or rounding, so the value and
            // rounding controls are left untouched for them.
            if (action.Action != SRActions.RunCustomActionFunction)
            {
                // Any one of these stored sources marks the rule as a lookup rule; only when all
                // are absent is it treated as a fixed standard value.
                if (action.MultiplierExists ||
                    action.ValuePriceModID > 0 ||
                    action.ValuePricingLookupID > 0 ||
                    action.ValuePricingVariableID > 0 ||
                    action.ValueStandardPricingVariable != StandardCalculations.Undefined ||
                    (action.CustomValueFunction != null && action.CustomValueFunction.ID > 0) ||
                    !string.IsNullOrWhiteSpace(action.DiscountName) ||
                    !string.IsNullOrWhiteSpace(action.PromotionDiscountName))
                {
                    // Ticking the radio raises CheckedChanged, which runs OnValueLookupTypeChanged
                    // and shows the lookup panel. Example: a rule with table lookup ID 4 and adder
                    // 2 comes here, selects table 4 and ticks the adder with "2".
                    radPricingValueLookup.Checked = true;

                    // The branch order sets the precedence when more than one source is stored:
                    // price mod, then standard variable, custom variable, table, custom function,
                    // discount, promotion.
                    if (action.ValuePriceModID > 0)
                    {
                        // The lookup type is set before its combo, so OnPricingValueTypeChanged
                        // has already shown the matching panel when the source is selected.
                        cbxValueType.SelectedValue = PricingValueLookupTypes.ExistingPriceMod;
                        // Matches against the IDs in AvailablePriceMods, so the owner must assign
                        // that list before loading or nothing is selected.
                        cbxExistingPriceMods.SelectedValue = action.ValuePriceModID;
                        // Set Property
                        SetPropertyComboboxValue(action.ValuePriceModProperty);
                    }
                    else if (action.ValueStandardPricingVariable != StandardCalculations.Undefined)
                    {
                        cbxValueType.SelectedValue = PricingValueLookupTypes.PricingVariable;
                        // Matches against whichever variable list is bound now.
                        // SumCatalogListPriceMods is found only while the full list is bound.
                        cbxPricingVariable.SelectedValue = action.ValueStandardPricingVariable;
                    }
                    else if (action.ValuePricingVariableID > 0)
                    {
                        cbxValueType.SelectedValue = PricingValueLookupTypes.CustomPricingVariable;
                        cbxCustomPricingVariable.SelectedValue = action.ValuePricingVariableID;
                    }
                    else if (action.ValuePricingLookupID > 0)
                    {
                        cbxValueType.SelectedValue = PricingValueLookupTypes.TableLookup;
                        cbxTableLookup.SelectedValue = action.ValuePricingLookupID;
                    }
                    else if (action.CustomValueFunction != null && action.CustomValueFunction.ID >= 0)
                    {
                        cbxValueType.SelectedValue = PricingValueLookupTypes.CustomValueFunction;
                        // Selects by ID among the Pricing functions that ReloadCustomFunctions
                        // loaded for this price book.
                        cbxCustomFunction.SelectedValue = action.CustomValueFunction.ID;
                    }
                    else if (!string.IsNullOrWhiteSpace(action.DiscountName))
                    {
                        cbxValueType.SelectedValue = PricingValueLookupTypes.Discounts;
                        // The stored name is matched by text against the strings in
                        // AvailableDiscounts.
                        cbxDiscounts.SelectedItem = action.DiscountName;
                        // ToString writes the number in the current culture, which the
                        // culture-sensitive parsing in validation and save reads back.
                        textBoxDiscountDefaultValue.Text = action.DiscountDefaultValue.ToString();
                    }
                    else if (!string.IsNullOrWhiteSpace(action.PromotionDiscountName))
                    {
                        cbxValueType.SelectedValue = PricingValueLookupTypes.Promotions;
                        cbxPromotions.SelectedItem = action.PromotionDiscountName;
                        textBoxPromotionDefaultValue.Text = action.PromotionDefaultValue.ToString();
                        // Only Sum is mapped to a control. Any other stored option leaves
                        // radioButtonPromotionSum as it was.
                        if (action.MultipleDiscountOption == PromotionMultipleDiscountOptions.Sum)
                        {
                            radioButtonPromotionSum.Checked = true;
                        }
                    }

                    if (action.MultiplierExists)
                    {
                        chkMultiplyValue.Checked = true;
                        // The multiplier text is filled only when MultiplierExists is set, so a
                        // stored Multiplier without the flag is not shown.
                        tbxMultiplyValue.Text = action.Multiplier.ToString();
                    }
                    // The adder checkbox is ticked only when the lookup path has a non-zero adder;
                    // the second operand can never hold here because line 515 always sets
                    // radPricingValueLookup before this point.
                    if (radPricingValueLookup.Checked && action.Adder != 0 ||
                        // Even if Adder is 0, it gets set to 0 by default so there has to be an exception for it. The reverse.
                        !radPricingValueLookup.Checked)
                    {
                        chkIncreaseDecreaseValue.Checked = true;
                    }
                    // The adder text is filled even when the checkbox stays clear, so ticking it
                    // later shows the stored value rather than an empty box.
                    tbxAdderValue.Text = action.Adder.ToString();

                }
                else
                {
                    // With no lookup source and no multiplier, the fixed value was saved into
                    // Adder, so it is read back from Adder into the standard value box.
                    radStandardValue.Checked = true;
                    // Example: a rule saved with standard value 12.5 has Adder 12.5 and no lookup
                    // source, so the box shows "12.5".
                    tbxStandardValue.Text = action.Adder.ToString();
                }

                // None means no rounding was saved, so the round option stays as it was and its
                // fields are not filled.
                if (action.RoundingDirection != RoundingDirectionsApplication.None)
                {
                    // Configure the Round Result option values.
                    chkRoundResult.Checked = true;
                    // Assigning SelectedValue matches among the three directions bound in
                    // Initialize.
                    cbxRoundingDirection.SelectedValue = action.RoundingDirection;
                    // Example: a precision of 0.05 is shown as "0.05" and ticks the round option
                    // above.
                    tbxRoundingPrecision.Text = action.RoundingPrecision.ToString();
                }
            }

            return LoadSuccessful;
        }

        /// <summary>
        /// Writes the controls into the PricingRuleAction. It expects ActionInformation to be a
        /// PricingRuleAction and the details to have passed validation.
        /// </summary>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool SaveSuccessful = true;

            // The same cast as in LoadRuleDetails; every assignment below writes to this one
            // object.
            PricingRuleAction action = SourceRuleDef.ActionInformation as PricingRuleAction;
            // Set action equal to None so the values aren't confused when actions are changed in the rule.
            action.Action = SRActions.None;
            // Custom action fields are cleared for every type and written again only in the
            // RunCustAction branch.
            action.CustomActionFunctionID = 0;
            action.CustomAction = null;

            // SelectedItem is dereferenced without a null check, so this relies on validation
            // having required a modification type.
            if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.SetValue)
            {
                // Each text match sets both the action and the target property. The five price
                // types target SnapshotPrice.
                action.Action = SRActions.SetCatalogListPriceMod;
                action.TargetPriceModProperty = PriceModProperties.SnapshotPrice;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.PlusEquals)
            {
                action.Action = SRActions.SumCatalogListPriceMods;
                action.TargetPriceModProperty = PriceModProperties.SnapshotPrice;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.MinusEquals)
            {
                action.Action = SRActions.MinusCatalogListPriceMods;
                action.TargetPriceModProperty = PriceModProperties.SnapshotPrice;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.TimesEquals)
            {
                action.Action = SRActions.MultiplyCatalogListPriceMods;
                action.TargetPriceModProperty = PriceModProperties.SnapshotPrice;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.DivideEquals)
            {
                action.Action = SRActions.DivideCatalogListPriceMods;
                action.TargetPriceModProperty = PriceModProperties.SnapshotPrice;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.SetQuantity)
            {
                // The five quantity types target Quantity instead of SnapshotPrice.
                action.Action = SRActions.SetQuantity;
                action.TargetPriceModProperty = PriceModProperties.Quantity;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.PlusQuantity)
            {
                action.Action = SRActions.SumQuantity;
                action.TargetPriceModProperty = PriceModProperties.Quantity;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.MinusQuantity)
            {
                action.Action = SRActions.MinusQuantity;
                action.TargetPriceModProperty = PriceModProperties.Quantity;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.TimesQuantity)
            {
                action.Action = SRActions.MultiplyQuantity;
                action.TargetPriceModProperty = PriceModProperties.Quantity;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.DivideQuantity)
            {
                action.Action = SRActions.DivideQuantity;
                action.TargetPriceModProperty = PriceModProperties.Quantity;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.SetItemNumber)
            {
                // Item number is the only type that targets ItemNumber. Its source property comes
                // from the cboProperty choices of Quantity or SnapshotPrice.
                action.Action = SRActions.SetItemNumber;
                action.TargetPriceModProperty = PriceModProperties.ItemNumber;
            }
            else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.RunCustAction)
            {
                // The selected item supplies the name and the selected value supplies the ID;
                // validation requires a selection while the custom action panel is shown.
                KeyValuePair<string, int> CustAct = (KeyValuePair<string, int>)cboCustActions.SelectedItem;
                action.Action = SRActions.RunCustomActionFunction;
                // SelectedValue is the int ID from the KeyValuePair's Value, so this parse
                // round-trips that number.
                action.CustomActionFunctionID = int.Parse(cboCustActions.SelectedValue.ToString());
                // The function is loaded as PostAddToCart but stored with type Action.
                action.CustomAction = new CustomFunction(action.CustomActionFunctionID, CustAct.Key, CustomFunctionTypes.Action);
            }

            // All value sources are cleared before the selected one is written, so switching the
            // lookup type never leaves an earlier source behind on the rule. The load order at
            // line 517 depends on the unused IDs being -1 or Undefined.
            action.ValuePriceMod = null;
            // -1 marks an ID as unused. LoadRuleDetails tests each ID for being above zero, so -1
            // reads as absent.
            action.ValuePriceModID = -1;
            action.ValuePricingLookup = null;
            action.ValuePricingLookupID = -1;
            action.ValuePricingVariable = null;
            action.ValuePricingVariableID = -1;
            action.ValueStandardPricingVariable = StandardCalculations.Undefined;
            action.CustomValueFunction = null;
            // Adder is reset here because both the standard value and the lookup adder are stored
            // in it.
            action.Adder = 0;
            action.MultiplierExists = false;
            action.RoundingDirection = RoundingDirectionsApplication.None;
            action.RoundingPrecision = 0;
            action.CustomValueFunctionID = null;
            action.DiscountName = null;
            action.DiscountDefaultValue = 0.0;
            action.PromotionDiscountName = null;
            action.PromotionDefaultValue = 0.0;
            // StackAsPercentages is the default. Load ticks the sum radio only for Sum, so this
            // default shows as not ticked.
            action.MultipleDiscountOption = PromotionMultipleDiscountOptions.StackAsPercentages;

            // A custom action keeps the cleared defaults above, with no value and no rounding.
            if (action.Action != SRActions.RunCustomActionFunction)
            {
                // The standard value radio is tested first; if both radios were set, the standard
                // value would win.
                if (radStandardValue.Checked)
                {
                    // A fixed standard value is stored in Adder; the load path reads it back from
                    // there when no lookup source or multiplier exists.
                    action.Adder = double.Parse(tbxStandardValue.Text);
                }
                else if (radPricingValueLookup.Checked)
                {
                    // These casts and parses assume AreRuleDetailsValid passed; an empty or
                    // non-numeric field would throw here.
                    switch ((PricingValueLookupTypes)cbxValueType.SelectedValue)
                    {
                        case PricingValueLookupTypes.ExistingPriceMod:
                            // SelectedValue is the price mod ID because ValueMember is ID.
                            action.ValuePriceModID = (int)cbxExistingPriceMods.SelectedValue;
                            // The property is written only while the combo is shown, so a hidden
                            // combo keeps whatever property the action already held.
                            if (cboProperty.Visible)
                            {
                                action.ValuePriceModProperty = ((EnumComboBox<PriceModProperties>)cboProperty.SelectedItem).EnumValue;
                            }
                            // The selected PriceMod object itself is stored alongside its ID.
                            action.ValuePriceMod = (PriceMod)cbxExistingPriceMods.SelectedItem;
                            break;
                        case PricingValueLookupTypes.PricingVariable:
                            // The selected pair's Value is the StandardCalculations that Load
                            // later matches by SelectedValue.
                            KeyValuePair<string, StandardCalculations> kvp = (KeyValuePair<string, StandardCalculations>)cbxPricingVariable.SelectedItem;
                            action.ValueStandardPricingVariable = (StandardCalculations)kvp.Value;
                            break;
                        case PricingValueLookupTypes.CustomPricingVariable:
                            // The ID is written twice, once on the action and once on the new
                            // CustomCalculation, with the name taken from the selected NameID.
                            action.ValuePricingVariableID = (int)cbxCustomPricingVariable.SelectedValue;
                            action.ValuePricingVariable = new CustomCalculation();
                            action.ValuePricingVariable.ID = action.ValuePricingVariableID;
                            action.ValuePricingVariable.Name = ((NameID)cbxCustomPricingVariable.SelectedItem).Name;
                            break;
                        case PricingValueLookupTypes.TableLookup:
                            // The table's ID and Name both come from the selected NameID.
                            NameID lookupTable = (NameID)cbxTableLookup.SelectedItem;
                            action.ValuePricingLookupID = lookupTable.ID;
                            action.ValuePricingLookup = new RuleLookup();
                            action.ValuePricingLookup.ID = action.ValuePricingLookupID;
                            action.ValuePricingLookup.Name = lookupTable.Name;
                            break;
                        case PricingValueLookupTypes.CustomValueFunction:
                            // The pair's Value is the function ID and its Key is the name,
                            // matching how ReloadCustomFunctions filled the list.
                            action.CustomValueFunction = new CustomFunction(((KeyValuePair<string, int>)cbxCustomFunction.SelectedItem).Value,
                                                                            ((KeyValuePair<string, int>)cbxCustomFunction.SelectedItem).Key,
                                                                            CustomFunctionTypes.Pricing);
                            // The function takes the action's price book so that it resolves
                            // against the same book the list was loaded from.
                            action.CustomValueFunction.PriceBookID = action.PriceBookID;
                            // Storing the ID separately means the ID is present even where only
                            // IDs are read.
                            action.CustomValueFunctionID = action.CustomValueFunction.ID;
                            break;
                        case PricingValueLookupTypes.Discounts:
                            // The combo holds plain strings, so ToString returns the discount name
                            // as listed.
                            action.DiscountName = cbxDiscounts.SelectedItem.ToString();
                            action.DiscountDefaultValue = Convert.ToDouble(textBoxDiscountDefaultValue.Text);
                            break;
                        case PricingValueLookupTypes.Promotions:
                            action.PromotionDiscountName = cbxPromotions.SelectedItem.ToString();
                            action.PromotionDefaultValue = Convert.ToDouble(textBoxPromotionDefaultValue.Text);
                            if (radioButtonPromotionSum.Checked)
                            {
                                action.MultipleDiscountOption = PromotionMultipleDiscountOptions.Sum;
                            }
                            break;
                    }

                    // The adder and multiplier are saved only for lookup values; a standard value
                    // already used Adder for its number.
                    if (chkIncreaseDecreaseValue.Checked)
                    {
                        // Example: adder text "-3" stores -3. An unticked adder stores 0, which
                        // Load reads as no adder on the lookup path.
                        action.Adder = double.Parse(tbxAdderValue.Text);
                    }
                    else
                    {
                        action.Adder = 0;
                    }

                    if (chkMultiplyValue.Checked)
                    {
                        // MultiplierExists marks the multiplier as in use. Multiplier is left
                        // unchanged when unchecked, so the flag alone decides whether it applies.
                        action.MultiplierExists = true;
                        action.Multiplier = double.Parse(tbxMultiplyValue.Text);
                    }
                    else
                    {
                        action.MultiplierExists = false;
                    }
                }

                // Set these so we don't have false edits
                if (chkRoundResult.Checked)
                {
                    // Set the Round Result options.
                    action.RoundingDirection = (RoundingDirectionsApplication)cbxRoundingDirection.SelectedValue;
                    // Parsing relies on validation having rejected an empty or non-numeric
                    // precision.
                    action.RoundingPrecision = double.Parse(tbxRoundingPrecision.Text);
                }
                else
                {
                    // The same values as the reset above, written again for the unticked case.
                    action.RoundingDirection = RoundingDirectionsApplication.None;
                    action.RoundingPrecision = 0;
                }
            }

            // Nothing sets this to false, so save always reports success.
            return SaveSuccessful;
        }

        /// <summary>
        /// Misc item price mods in the Option or LineItem category may use the full variable list;
        /// all others get the filtered list. The data source is swapped only when the target list
        /// changes, and the previous selection is restored. If that selection is missing from the
        /// new list, no item is selected.
        /// </summary>
        public void TargetedPriceModUpdated(PriceMod targetedPriceMod)
        {
            // The selection is read before the data source changes, because rebinding resets it.
            StandardCalculations? existingSelection = (cbxPricingVariable.SelectedValue != null ?
                (StandardCalculations?)cbxPricingVariable.SelectedValue :
            null);

            // Example: a MiscItem in the Option category gets the full list, while a MiscItem in
            // another category or a non-MiscItem in Option gets the filtered list.
            if ((targetedPriceMod.Category == PriceModCategory.Option || targetedPriceMod.Category == PriceModCategory.LineItem) &&
                targetedPriceMod.Type == PriceModTypes.MiscItem)
            {
                // The swap happens only on a real change of list. Repeated calls for the same kind
                // of target leave the binding and the selection alone.
                if (_usingFilteredVariables)
                {
                    cbxPricingVariable.DataSource = _standardVariables;
                    // SelectedValue finds the old variable in the new list when it is there.
                    // Otherwise no item is selected.
                    if (existingSelection.HasValue) cbxPricingVariable.SelectedValue = existingSelection.Value;
                    _usingFilteredVariables = false;
                }
            }
            else
            {
                if (_usingFilteredVariables == false)
                {
                    // Moving back to the filtered list drops SumCatalogListPriceMods. A selection
                    // of it therefore finds no match here.
                    cbxPricingVariable.DataSource = _filteredStandardVariables;
                    if (existingSelection.HasValue) cbxPricingVariable.SelectedValue = existingSelection.Value;
                    _usingFilteredVariables = true;
                }
            }
        }

        #region Helper Functions
        /// <summary>
        /// When no item matches, the previous selection stays as it was.
        /// </summary>
        private void SetPropertyComboboxValue(PriceModProperties PropertyValue)
        {
            // The items are the EnumComboBox wrappers bound in OnValueModificationTypeChanged.
            // Example: with PlusEquals, only ItemNumber is listed, so a stored Quantity finds no
            // match.
            foreach (Object item in cboProperty.Items)
            {
                EnumComboBox<PriceModProperties> iItem = ((EnumComboBox<PriceModProperties>)item);
                // Compares the enum values of the wrappers rather than the wrapper objects
                // themselves.
                if (PropertyValue.Equals(iItem.EnumValue))
                {
                    cboProperty.SelectedItem = iItem;
                    return;
                }
            }
        }
        #endregion

        #region OnEvent Functions
        /// <summary>
        /// Shows the panels that suit the chosen modification type. The property choices exclude
        /// the property that the type itself targets; for example, setting the item number allows
        /// only Quantity and SnapshotPrice as the source property.
        /// </summary>
        protected virtual void OnValueModificationTypeChanged()
        {
            // The event is raised before the panels are rearranged, so handlers see the previous
            // layout.
            if (ValueModificationTypeChanged != null)
            {
                ValueModificationTypeChanged(this, new EventArgs());
            }

            // With no modification type selected, nothing below runs and the panels keep their
            // state.
            if (cbModificationType.SelectedItem != null)
            {
                List<PriceModProperties> availableProperties = new List<PriceModProperties>();

                // The data source is cleared first and rebound last, after the lists of properties
                // and panels are settled.
                cboProperty.DataSource = null;
                // Every panel is reset to shown, and the branches below hide what does not apply,
                // so no earlier type's hiding carries over.
                panel5.Visible = true;
                panel10.Visible = true;
                panel11.Visible = true;
                groupBox2.Visible = true;
                pnlCustomAction.Visible = false;

                bool doRefresh = true;
                if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.SetItemNumber)
                {
                    availableProperties.Add(PriceModProperties.Quantity);
                    availableProperties.Add(PriceModProperties.SnapshotPrice);

                    // For item numbers, panel10, panel11 and the rounding group are hidden.
                    panel10.Visible = false;
                    panel11.Visible = false;

                    // No rounding on item numbers, just reassignment.
                    chkRoundResult.Checked = false;
                    // Both the rounding checkbox and its group are cleared, so Save writes no
                    // rounding for item numbers.
                    this.groupBox2.Visible = false;
                }
                else if (cbModificationType.SelectedItem.ToString() == ValueModificationTypes.RunCustAction)
                {
                    pnlCustomAction.Visible = true;
                    // panel5 is hidden here, which also lifts the value option check in
                    // AreRuleDetailsValid.
                    this.panel5.Visible = false;
                    this.pnlStandardValue.Visible = false;
                    this.pnlPricingValueLookup.Visible = false;
                    // Unticking rounding raises its change handler, which disables the direction
                    // and precision fields.
                    chkRoundResult.Checked = false;
                    groupBox2.Visible = false;

                    // Custom actions have no value to show, so the value panel refresh is skipped
                    // and the value panels stay hidden.
                    doRefresh = false;
                }
                else
                {
                    // Example: SetValue, PlusQuantity and the other price and quantity types offer
                    // only ItemNumber as the source property.
                    availableProperties.Add(PriceModProperties.ItemNumber);
                }

                if (doRefresh)
                {
                    // Shows the standard or lookup panel that matches the radios under the new
                    // type.
                    OnValueLookupTypeChanged();
                }

                // Rebinding last fills cboProperty with only the properties chosen above.
                cboProperty.DataSource = EnumComboBox<PriceModProperties>.CreateDataSourceFor(availableProperties, false, false, PKToolsBusinessLogic.Strings.ResourceManager);
            }
        }

        /// <summary>
        /// Shows only the panel for the selected value option; if neither option is selected, both
        /// panels stay hidden.
        /// </summary>
        protected virtual void OnValueLookupTypeChanged()
        {
            // Both panels are hidden first, so at most one is shown after the checks below.
            pnlStandardValue.Visible = false;
            pnlPricingValueLookup.Visible = false;

            if (radStandardValue.Checked)
            {
                pnlStandardValue.Visible = true;
                OnStandardValueChanged();
            }
            else if (radPricingValueLookup.Checked)
            {
                pnlPricingValueLookup.Visible = true;
                OnPricingValueLookupChanged();
            }
            // Raised after the panels are set, and even when neither radio is ticked.
            if (ValueLookupTypeChanged != null)
            {
                ValueLookupTypeChanged(this, new EventArgs());
            }
        }

        protected virtual void OnStandardValueChanged()
        {
            if (StandardValueChanged != null)
            {
                StandardValueChanged(this, new EventArgs());
            }
        }

        protected virtual void OnPricingValueLookupChanged()
        {
            if (PricingValueLookupChanged != null)
            {
                PricingValueLookupChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// The cast assumes a selection exists; it runs from the combo's index change and from its
        /// first binding.
        /// </summary>
        protected virtual void OnPricingValueTypeChanged()
        {
            // Every source panel and the shared label are hidden first, then the case below shows
            // exactly one panel for a known type.
            pnlExistingPriceMod.Visible = false;
            pnlPricingVariable.Visible = false;
            pnlCustomPricingVariable.Visible = false;
            pnlTableLookup.Visible = false;
            pnlCustomFunctions.Visible = false;
            lblProperty.Visible = false;
            panelDiscounts.Visible = false;
            panelPromotions.Visible = false;
            labelMultipleDiscountOption.Visible = false;

            switch ((PricingValueLookupTypes)cbxValueType.SelectedValue)
            {
                case PricingValueLookupTypes.ExistingPriceMod:
                    pnlExistingPriceMod.Visible = true;
                    lblProperty.Visible = true;
                    // The shared label reads as the property label for price mods and as the
                    // default value label for discounts and promotions.
                    lblProperty.Text = Strings.labelProperty;
                    break;
                case PricingValueLookupTypes.PricingVariable:
                    pnlPricingVariable.Visible = true;
                    break;
                case PricingValueLookupTypes.CustomPricingVariable:
                    pnlCustomPricingVariable.Visible = true;
                    break;
                case PricingValueLookupTypes.TableLookup:
                    pnlTableLookup.Visible = true;
                    break;
                case PricingValueLookupTypes.CustomValueFunction:
                    pnlCustomFunctions.Visible = true;
                    break;
                case PricingValueLookupTypes.Discounts:
                    panelDiscounts.Visible = true;
                    lblProperty.Visible = true;
                    lblProperty.Text = Strings.labelDefaultValue;
                    break;
                case PricingValueLookupTypes.Promotions:
                    panelPromotions.Visible = true;
                    lblProperty.Visible = true;
                    lblProperty.Text = Strings.labelDefaultValue;
                    // The multiple discount option label appears only for promotions, next to the
                    // sum radio that Save reads.
                    labelMultipleDiscountOption.Visible = true;
                    break;
            }
            // Raised after the panels are switched and followed by PricingValueLookupChanged, so
            // subscribers receive both events.
            if (PricingValueTypeChanged != null)
            {
                PricingValueTypeChanged(this, new EventArgs());
            }
            OnPricingValueLookupChanged();
        }

        protected virtual void OnMultiplyValueOptionChanged()
        {
            // Unticking disables the box but keeps its text. Save ignores that text unless the
            // checkbox is ticked.
            if (chkMultiplyValue.Checked)
            {
                tbxMultiplyValue.Enabled = true;
            }
            else
            {
                tbxMultiplyValue.Enabled = false;
            }
            if (MultiplyValueOptionChanged != null)
            {
                MultiplyValueOptionChanged(this, new EventArgs());
            }
        }

        protected virtual void OnIncreaseDecreaseValueOptionChanged()
        {
            // Same rule as the multiplier: the adder text is kept but unused while unticked.
            if (chkIncreaseDecreaseValue.Checked)
            {
                tbxAdderValue.Enabled = true;
            }
            else
            {
                tbxAdderValue.Enabled = false;
            }
            if (IncreaseDecreaseValueOptionChanged != null)
            {
                IncreaseDecreaseValueOptionChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedExistingPriceModChanged()
        {
            if (SelectedExistingPriceModChanged != null)
            {
                SelectedExistingPriceModChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedPricingVariableChanged()
        {
            if (SelectedPricingVariableChanged != null)
            {
                SelectedPricingVariableChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedCustomPricingVariableChanged()
        {
            if (SelectedCustomPricingVariableChanged != null)
            {
                SelectedCustomPricingVariableChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedTableLookupChanged()
        {
            if (SelectedTableLookupChanged != null)
            {
                SelectedTableLookupChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedCustomFunctionChanged()
        {
            if (SelectedCustomFunctionChanged != null)
            {
                SelectedCustomFunctionChanged(this, new EventArgs());
            }
        }

        protected virtual void OnMultiplyValueChanged()
        {
            if (MultiplyValueChanged != null)
            {
                MultiplyValueChanged(this, new EventArgs());
            }
        }

        protected virtual void OnIncreaseDecreaseValueChanged()
        {
            if (IncreaseDecreaseValueChanged != null)
            {
                IncreaseDecreaseValueChanged(this, new EventArgs());
            }
        }

        protected virtual void OnRoundResultStateChanged()
        {
            // Direction and precision are enabled together, following the round checkbox.
            if (chkRoundResult.Checked)
            {
                cbxRoundingDirection.Enabled = true;
                tbxRoundingPrecision.Enabled = true;
            }
            else
            {
                cbxRoundingDirection.Enabled = false;
                tbxRoundingPrecision.Enabled = false;
            }

            if (RoundResultStateChanged != null)
            {
                RoundResultStateChanged(this, new EventArgs());
            }
        }

        protected virtual void OnRoundingDirectionChanged()
        {
            if (RoundingDirectionChanged != null)
            {
                RoundingDirectionChanged(this, new EventArgs());
            }
        }

        protected virtual void OnRoundingPrecisionChanged()
        {
            if (RoundingPrecisionChanged != null)
            {
                RoundingPrecisionChanged(this, new EventArgs());
            }
        }
        #endregion

        #region UI Event Handlers

        /// <summary>
        /// Both radios call the same method; when they share a container, one switch fires both
        /// CheckedChanged events and runs it twice.
        /// </summary>
        private void radStandardValue_CheckedChanged(object sender, EventArgs e)
        {
            OnValueLookupTypeChanged();
        }

        private void radPricingValueLookup_CheckedChanged(object sender, EventArgs e)
        {
            OnValueLookupTypeChanged();
        }

        /// <summary>
        /// Also fires when code unticks rounding in OnValueModificationTypeChanged, keeping the
        /// fields disabled.
        /// </summary>
        private void chkRoundResult_CheckedChanged(object sender, EventArgs e)
        {
            OnRoundResultStateChanged();
        }

        private void cbxRoundingDirection_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnRoundingDirectionChanged();
        }

        /// <summary>
        /// Fires on user choice, on first binding and when LoadRuleDetails sets the lookup type.
        /// </summary>
        private void cbxValueType_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnPricingValueTypeChanged();
        }

        private void chkMultiplyValue_CheckedChanged(object sender, EventArgs e)
        {
            OnMultiplyValueOptionChanged();
        }

        private void chkIncreaseDecreaseValue_CheckedChanged(object sender, EventArgs e)
        {
            OnIncreaseDecreaseValueOptionChanged();
        }

        /// <summary>
        /// Fires when the selected price mod changes, including when LoadRuleDetails restores it.
        /// </summary>
        private void cbxExistingPriceMods_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedExistingPriceModChanged();
        }

        /// <summary>
        /// Fires when the selection changes, including when TargetedPriceModUpdated rebinds the
        /// list.
        /// </summary>
        private void cbxPricingVariable_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedPricingVariableChanged();
        }

        private void cbxCustomPricingVariable_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedCustomPricingVariableChanged();
        }

        private void cbxTableLookup_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedTableLookupChanged();
        }

        /// <summary>
        /// Fires when the selected function changes, including when ReloadCustomFunctions restores
        /// it.
        /// </summary>
        private void cbxCustomFunction_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedCustomFunctionChanged();
        }

        /// <summary>
        /// Validated runs after focus leaves the box, so the change event follows a finished edit.
        /// </summary>
        private void tbxRoundingPrecision_Validated(object sender, EventArgs e)
        {
            OnRoundingPrecisionChanged();
        }

        private void tbxRoundingPrecision_Validating(object sender, CancelEventArgs e)
        {
        }

        private void tbxMultiplyValue_Validated(object sender, EventArgs e)
        {
            OnMultiplyValueChanged();
        }

        private void tbxMultiplyValue_Validating(object sender, CancelEventArgs e)
        {
        }

        private void tbxAdderValue_Validated(object sender, EventArgs e)
        {
            OnIncreaseDecreaseValueChanged();
        }

        private void tbxAdderValue_Validating(object sender, CancelEventArgs e)
        {
        }

        /// <summary>
        /// The standard value event fires here and also when the standard value radio is ticked.
        /// </summary>
        private void tbxStandardValue_Validated(object sender, EventArgs e)
        {
            OnStandardValueChanged();
        }

        private void tbxStandardValue_Validating(object sender, CancelEventArgs e)
        {
        }

        /// <summary>
        /// Fires when the user picks a type and when LoadRuleDetails restores one, so the panels
        /// are arranged on both paths.
        /// </summary>
        private void cbModificationType_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnValueModificationTypeChanged();
        }
        #endregion
    }
}
