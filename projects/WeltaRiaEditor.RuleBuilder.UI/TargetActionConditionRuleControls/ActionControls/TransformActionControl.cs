/*
 * Edits the transform action of a rule: a change-type combo decides which one of five target
 * combos (product type, shape, series, base product type, product configuration) is shown, and
 * each combo is bound to a key/value list where the key is the display text and the value is what
 * gets stored. LoadRuleDetails reads the rule's action targets into the combos.
 * AreRuleDetailsValid checks that a type and its matching target are chosen. SaveDetailsToRule
 * writes exactly one target back and resets the others to their "not set" values. Every combo
 * selection change is forwarded as a public event so an owning form can react.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using WeltaRiaEditor.PKToolsBusinessLogic;
using EditorClassLibrary;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class TransformActionControl : BaseControl
    {
        /// <summary>
        /// Raised after the target rows have been shown or hidden for a new change type, so
        /// subscribers see the updated layout.
        /// </summary>
        public event EventHandler TransformTypeChanged;
        /// <summary>
        /// Filled once by PopulateCbxChangeType and bound to cbxChangeType; unlike the other lists
        /// it is not exposed.
        /// </summary>
        private BindingList<KeyValuePair<string, TemplateTypes>> oAvailableChangeTypes = new BindingList<KeyValuePair<string, TemplateTypes>>();

        public event EventHandler SelectedProductTypeChanged;
        /// <summary>
        /// Bound to both cbxProductType and cbxBaseProductType, so items added here appear in both
        /// combos.
        /// </summary>
        private BindingList<KeyValuePair<string, ProductTypes>> oAvailableProductTypes = new BindingList<KeyValuePair<string, ProductTypes>>();

        public event EventHandler SelectedShapeChanged;
        private BindingList<KeyValuePair<string, WindowTypes>> oAvailableShapes = new BindingList<KeyValuePair<string, WindowTypes>>();

        public event EventHandler SelectedBaseProductChanged;

        public event EventHandler SelectedProductConfigChanged;

        public event EventHandler SelectedSeriesChanged;
        /// <summary>
        /// Series are keyed by plain integers; -1 is the "no series" value that SaveDetailsToRule
        /// writes and LoadRuleDetails skips.
        /// </summary>
        private BindingList<KeyValuePair<string, int>> oAvailableSeries = new BindingList<KeyValuePair<string, int>>();

        private BindingList<KeyValuePair<string, ProductConfigurations>> oAvailableProductConfig = new BindingList<KeyValuePair<string, ProductConfigurations>>();

        #region Constructor

        /// <summary>
        /// InitializeComponent must run first because it creates the combos and wires their
        /// SelectedIndexChanged handlers, which the binding below can already trigger.
        /// </summary>
        public TransformActionControl()
        {
            InitializeComponent();

            PopulateCbxChangeType();

            // DisplayMember and ValueMember are set before DataSource so the combo binds once with
            // the right members; "Key" is the shown text, and "Value" is what SelectedValue
            // returns.
            cbxProductType.DisplayMember = "Key";
            cbxProductType.ValueMember = "Value";
            cbxProductType.DataSource = AvailableProductTypes;

            cbxShape.DisplayMember = "Key";
            cbxShape.ValueMember = "Value";
            cbxShape.DataSource = AvailableShapes;

            cbxSeries.DisplayMember = "Key";
            cbxSeries.ValueMember = "Value";
            cbxSeries.DataSource = AvailableSeries;

            cbxBaseProductType.DisplayMember = "Key";
            cbxBaseProductType.ValueMember = "Value";
            cbxBaseProductType.DataSource = AvailableProductTypes;

            cbxProductConfig.DisplayMember = "Key";
            cbxProductConfig.ValueMember = "Value";
            cbxProductConfig.DataSource = AvailableProductConfig;
        }

        #endregion

        #region Code Region

        private BindingList<KeyValuePair<string, TemplateTypes>> AvailableChangeTypes
        {
            get
            {
                return oAvailableChangeTypes;
            }
        }

        /// <summary>
        /// Callers add entries to the public lists; because they are BindingLists, added items show
        /// up in the bound combos without rebinding.
        /// </summary>
        public BindingList<KeyValuePair<string, ProductTypes>> AvailableProductTypes
        {
            get
            {
                return oAvailableProductTypes;
            }
        }

        public BindingList<KeyValuePair<string, WindowTypes>> AvailableShapes
        {
            get
            {
                return oAvailableShapes;
            }
        }

        public BindingList<KeyValuePair<string, int>> AvailableSeries
        {
            get
            {
                return oAvailableSeries;
            }
        }

        public BindingList<KeyValuePair<string, ProductConfigurations>> AvailableProductConfig
        {
            get
            {
                return oAvailableProductConfig;
            }
        }

        /// <summary>
        /// Identifies this control to the rule builder as an action detail rather than a target or
        /// condition.
        /// </summary>
        public override RuleDetailControlTypes Type
        {
            get { return RuleDetailControlTypes.Action; }
        }

        /// <summary>
        /// Returns true only when a change type is selected and the combo for that type has a
        /// selected value. Every failure adds the same message. For example, choosing Shape while
        /// AvailableShapes is empty leaves cbxShape.SelectedValue null, so the message is added and
        /// false is returned.
        /// </summary>
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool bRetVal = true;

            // Nothing is selected when the change-type list is empty or the selection was cleared,
            // and the casts below would fail on a null value.
            if (cbxChangeType.SelectedItem == null || cbxChangeType.SelectedIndex == -1)
            {
                ValidationErrors.AddMessage(Strings.NeedToSelectTemplateTypeAndTemplate);
                bRetVal = false;
            }
            else if ((TemplateTypes)cbxChangeType.SelectedValue == TemplateTypes.ProductType)
            {
                if (cbxProductType.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.NeedToSelectTemplateTypeAndTemplate);
                    bRetVal = false;
                }
            }
            else if ((TemplateTypes)cbxChangeType.SelectedValue == TemplateTypes.Shape)
            {
                if (cbxShape.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.NeedToSelectTemplateTypeAndTemplate);
                    bRetVal = false;
                }
            }
            else if ((TemplateTypes)cbxChangeType.SelectedValue == TemplateTypes.BaseProductType)
            {
                if (cbxBaseProductType.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.NeedToSelectTemplateTypeAndTemplate);
                    bRetVal = false;
                }
            }
            else if ((TemplateTypes)cbxChangeType.SelectedValue == TemplateTypes.ProductConfiguration)
            {
                if (cbxProductConfig.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.NeedToSelectTemplateTypeAndTemplate);
                    bRetVal = false;
                }
            }
            else if ((TemplateTypes)cbxChangeType.SelectedValue == TemplateTypes.Series)
            {
                if (cbxSeries.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.NeedToSelectTemplateTypeAndTemplate);
                    bRetVal = false;
                }
            }
            else
            {
                ValidationErrors.AddMessage(Strings.NeedToSelectTemplateTypeAndTemplate);
                bRetVal = false;
            }

            return bRetVal;
        }

        /// <summary>
        /// Selects the first target that holds a real value, testing in this order: product type,
        /// shape, base product type, product configuration, series. The change type is set before
        /// its value so the matching row is made visible first. If no target is set, the combos
        /// stay as they are. Always returns true.
        /// </summary>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bRetVal = true;

            if (SourceRuleDef.ActionInformation.TargetProductType != ProductTypes.Undefined)
            {
                cbxChangeType.SelectedValue = TemplateTypes.ProductType;
                cbxProductType.SelectedValue = SourceRuleDef.ActionInformation.TargetProductType;
            }
            else if (SourceRuleDef.ActionInformation.TargetShape != WindowTypes.NotSet)
            {
                cbxChangeType.SelectedValue = TemplateTypes.Shape;
                cbxShape.SelectedValue = SourceRuleDef.ActionInformation.TargetShape;
            }
            else if (SourceRuleDef.ActionInformation.TargetBaseProductType != ProductTypes.Undefined)
            {
                cbxChangeType.SelectedValue = TemplateTypes.BaseProductType;
                cbxBaseProductType.SelectedValue = SourceRuleDef.ActionInformation.TargetBaseProductType;
            }
            else if(SourceRuleDef.ActionInformation.TargetProductConfiguration >= 0)
            {
                cbxChangeType.SelectedValue = TemplateTypes.ProductConfiguration;
                cbxProductConfig.SelectedValue = SourceRuleDef.ActionInformation.TargetProductConfiguration;
            }
            else if (SourceRuleDef.ActionInformation.TargetSeries >= 0)
            {
                cbxChangeType.SelectedValue = TemplateTypes.Series;
                cbxSeries.SelectedValue = SourceRuleDef.ActionInformation.TargetSeries;
            }

            return bRetVal;
        }

        /// <summary>
        /// Requires a selected change type and a selected value in its combo, as
        /// AreRuleDetailsValid checks; a null SelectedValue would make the unboxing casts throw.
        /// </summary>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool bRetVal = true;

            // All five targets are cleared first, so the rule carries only the one just chosen.
            // Without this, a rule first saved with a product type and later saved with a series
            // would keep its product type, and LoadRuleDetails, which tests product type first,
            // would show product type again.
            SourceRuleDef.ActionInformation.TargetProductType = ProductTypes.Undefined;
            SourceRuleDef.ActionInformation.TargetShape = WindowTypes.NotSet;
            SourceRuleDef.ActionInformation.TargetBaseProductType = ProductTypes.Undefined;
            SourceRuleDef.ActionInformation.TargetProductConfiguration = (ProductConfigurations)(-1);
            SourceRuleDef.ActionInformation.TargetSeries = -1;

            TemplateTypes eTemplateTemplateType = (TemplateTypes)cbxChangeType.SelectedValue;
            if (eTemplateTemplateType == TemplateTypes.ProductType)
            {
                SourceRuleDef.ActionInformation.TargetProductType = (ProductTypes)cbxProductType.SelectedValue;
            }
            else if (eTemplateTemplateType == TemplateTypes.Shape)
            {
                SourceRuleDef.ActionInformation.TargetShape = (WindowTypes)cbxShape.SelectedValue;
            }
            else if (eTemplateTemplateType == TemplateTypes.BaseProductType)
            {
                SourceRuleDef.ActionInformation.TargetBaseProductType = (ProductTypes)cbxBaseProductType.SelectedValue;
            }
            else if (eTemplateTemplateType == TemplateTypes.Series)
            {
                SourceRuleDef.ActionInformation.TargetSeries = (int)cbxSeries.SelectedValue;
            }
            else if (eTemplateTemplateType == TemplateTypes.ProductConfiguration)
            {
                SourceRuleDef.ActionInformation.TargetProductConfiguration = (ProductConfigurations)cbxProductConfig.SelectedValue;
            }
            else
            {
                bRetVal = false;
                SaveErrors.AddMessage(Strings.NeedToSelectTemplateTypeAndTemplate);
            }

            return bRetVal;
        }

        #endregion

        #region Event Code Region

        /// <summary>
        /// Hides all five label/combo pairs, then shows only the pair for the selected change type.
        /// With no selection, every pair stays hidden. The public event is raised last, after the
        /// layout has been updated.
        /// </summary>
        protected virtual void OnTransformTypeChanged()
        {
            lblProductType.Visible = false;
            cbxProductType.Visible = false;
            lblShape.Visible = false;
            cbxShape.Visible = false;
            lblSeries.Visible = false;
            cbxSeries.Visible = false;
            lblBaseProductType.Visible = false;
            cbxBaseProductType.Visible = false;
            lblProductConfig.Visible = false;
            cbxProductConfig.Visible = false;

            if (cbxChangeType.SelectedValue != null)
            {
                if ((TemplateTypes)cbxChangeType.SelectedValue == TemplateTypes.ProductType)
                {
                    lblProductType.Visible = true;
                    cbxProductType.Visible = true;
                }
                else if ((TemplateTypes)cbxChangeType.SelectedValue == TemplateTypes.Shape)
                {
                    lblShape.Visible = true;
                    cbxShape.Visible = true;
                }
                else if ((TemplateTypes)cbxChangeType.SelectedValue == TemplateTypes.Series)
                {
                    lblSeries.Visible = true;
                    cbxSeries.Visible = true;
                }
                else if ((TemplateTypes)cbxChangeType.SelectedValue == TemplateTypes.BaseProductType)
                {
                    lblBaseProductType.Visible = true;
                    cbxBaseProductType.Visible = true;
                }
                else if ((TemplateTypes)cbxChangeType.SelectedValue == TemplateTypes.ProductConfiguration)
                {
                    lblProductConfig.Visible = true;
                    cbxProductConfig.Visible = true;
                }
            }

            if (TransformTypeChanged != null)
            {
                TransformTypeChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Like the other selection raisers below, this checks for subscribers before invoking and
        /// passes this control as the sender with empty event arguments.
        /// </summary>
        protected virtual void OnSelectedProductTypeChanged()
        {
            if (SelectedProductTypeChanged != null)
            {
                SelectedProductTypeChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedShapeChanged()
        {
            if (SelectedShapeChanged != null)
            {
                SelectedShapeChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedBaseProductChanged()
        {
            if (SelectedBaseProductChanged != null)
            {
                SelectedBaseProductChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedProductConfigChanged()
        {
            if (SelectedProductConfigChanged != null)
            {
                SelectedProductConfigChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedSeriesChanged()
        {
            if (SelectedSeriesChanged != null)
            {
                SelectedSeriesChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Each combo's SelectedIndexChanged handler, wired in InitializeComponent, only forwards
        /// to the matching protected raiser, so subclasses can override the raiser instead of the
        /// handler.
        /// </summary>
        private void cbxChangeType_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnTransformTypeChanged();
        }

        private void cbxProductType_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedProductTypeChanged();
        }

        private void cbxShape_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedShapeChanged();
        }

        private void cbxBaseProductType_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedBaseProductChanged();
        }

        private void cbxSeries_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedSeriesChanged();
        }

        private void cbxProductConfig_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedProductConfigChanged();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// The order of the entries sets the dropdown order, and display texts come from the
        /// business-logic string resources. Binding a non-empty list selects its first entry, so
        /// the product type row is the one shown when the control is created.
        /// </summary>
        private void PopulateCbxChangeType()
        {
            oAvailableChangeTypes.Add(new KeyValuePair<string, TemplateTypes>(PKToolsBusinessLogic.Strings.TemplateTypes_ProductType, TemplateTypes.ProductType));
            oAvailableChangeTypes.Add(new KeyValuePair<string, TemplateTypes>(PKToolsBusinessLogic.Strings.TemplateTypes_Shape, TemplateTypes.Shape));
            oAvailableChangeTypes.Add(new KeyValuePair<string, TemplateTypes>(PKToolsBusinessLogic.Strings.TemplateTypes_Series, TemplateTypes.Series));
            oAvailableChangeTypes.Add(new KeyValuePair<string, TemplateTypes>(PKToolsBusinessLogic.Strings.TemplateTypes_BaseProductType, TemplateTypes.BaseProductType));
            oAvailableChangeTypes.Add(new KeyValuePair<string, TemplateTypes>(PKToolsBusinessLogic.Strings.TemplateTypes_ProductConfiguration, TemplateTypes.ProductConfiguration));

            cbxChangeType.DisplayMember = "Key";
            cbxChangeType.ValueMember = "Value";
            cbxChangeType.DataSource = AvailableChangeTypes;
        }

        #endregion
    }
}
