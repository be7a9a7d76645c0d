/*
 * Lets the user pick one NFRC field as the target of a rule and stores it on the rule's
 * TargetQuestion as a non-rest configuration option. The choices are int-to-string pairs in a
 * BindingList; the Value is shown and the Key is the SelectedValue. The NFRCFields setter swaps in
 * a new list and rebinds the combo box. When the selection changes and there is a subscriber, the
 * key is cast to the NFRCFields enum and the unique values for that field are loaded through the
 * data access object given to Initialize, so Initialize must run before that happens.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using TormeVex;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    public partial class NFRCTargetControl : BaseControl
    {
        #region Member Variables

        private BindingList<KeyValuePair<int, string>> oNFRCFields = new BindingList<KeyValuePair<int, string>>();
        private Data.IEditorDataAccess _dataAccess;
        
        #endregion
        public NFRCTargetControl()
        {
            this.InitializeComponent();
            cboNFRCField.DisplayMember = "Value";
            cboNFRCField.ValueMember = "Key";
            // This binds through the property getter, which at this point returns the list created
            // for oNFRCFields.
            cboNFRCField.DataSource = NFRCFields;
        }

        /// <summary>
        /// Handlers receive the selected field and the unique configuration values loaded for it.
        /// </summary>
        public delegate void NFRCFieldChange(NFRCFields FieldType, NFRCConfigurationValue[] AssociatedValues);
        public event NFRCFieldChange SelectedNFRCFieldChanged;
        
        public void Initialize(Data.IEditorDataAccess dataAccess)
        {
            _dataAccess = dataAccess;
        }
        public BindingList<KeyValuePair<int, string>> NFRCFields
        {
            get
            {
                return oNFRCFields;
            }
            set
            {
                oNFRCFields = value;
                // The combo box keeps a reference to whatever list it was bound to, so a new list
                // is shown only after this rebinding.
                cboNFRCField.DataSource = oNFRCFields;
            }
        }
        
        public override RuleDetailControlTypes Type
        {
            get
            {
                return RuleDetailControlTypes.Target;
            }
        }

        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool bValid = true;
            if (cboNFRCField.SelectedValue == null)
            {
                ValidationErrors.AddMessage(Strings.NeedToSelectFieldAsTarget);
                bValid = false;
            }
            return bValid;
        }

        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bLoaded = true;
            ActionInformation oSelectedInfo = SourceRuleDef.ActionInformation;
            // A negative GenericIntID means no field is stored, which is a load error; zero and
            // above are selected by key, so for example 3 selects the pair whose Key is 3.
            if (oSelectedInfo.TargetQuestion.GenericIntID >= 0)
            {
                cboNFRCField.SelectedValue = oSelectedInfo.TargetQuestion.GenericIntID;
            }
            else
            {
                bLoaded = false;
                LoadErrors.AddMessage(Strings.NoTargetColumnSpecifiedForRule);
            }
            return bLoaded;
        }

        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            // SelectedValue is null when nothing is selected, so the save stops before the rule is
            // touched.
            bool bSaved = (cboNFRCField.SelectedValue != null);
            if (!bSaved)
            {
                SaveErrors.AddMessage(Strings.SelectedNFRCNotAvailableInList);
                return bSaved;
            }

            ActionInformation oSelectedInfo = SourceRuleDef.ActionInformation;
            // This unboxes the pair's int Key; the two type assignments that follow mark the
            // target as a non-rest configuration option rather than an ordinary question.
            oSelectedInfo.TargetQuestion.GenericIntID = (int)cboNFRCField.SelectedValue;
            oSelectedInfo.TargetQuestion.QuestionType = QuestionTypes.NonRestConfigurationOption;
            oSelectedInfo.TargetQuestion.QuestionConditionType = QuestionConditionTypes.NonRestConfigurationOption;
            return bSaved;
        }

        private void cbxNFRCModifier_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (SelectedNFRCFieldChanged != null && cboNFRCField.SelectedValue != null)
            {
                // This cast assumes every key in NFRCFields is a defined NFRCFields value; a null
                // SelectedValue is skipped by the check above.
                TormeVex.NFRCFields lField = (TormeVex.NFRCFields)cboNFRCField.SelectedValue;
                // LoadUniqueNFRCValues runs only when there is a subscriber, and its results are
                // copied into an array for the event.
                SelectedNFRCFieldChanged(lField, WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.LoadUniqueNFRCValues(lField, _dataAccess).ToArray());
            }
        }
    }
}
