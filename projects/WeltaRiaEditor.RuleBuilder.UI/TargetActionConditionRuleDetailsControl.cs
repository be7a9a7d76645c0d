using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.NameValue;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ConditionControls;
using WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls
{
    /// <summary>
    /// The rule details' inner panel (written from RuleDetailsControl's calls and the hosted controls'
    /// own checks): a rule's type calls for a target control above an action control, and the rule's
    /// conditions below; the panel shows them, joins a target to the action that reads it, and hands
    /// each the load, check and save.
    /// </summary>
    public class TargetActionConditionRuleDetailsControl : BaseControl
    {
        private EditorAppObject _appObject;
        private SimpleRuleTypes? _shownType;
        private readonly List<BaseControl> _shown = new List<BaseControl>();

        public event EventHandler AddEditTableLookupClicked;

        public TargetActionConditionRuleDetailsControl()
        {
            AutoScroll = true;
        }

        public void Initialize(EditorAppObject appObject)
        {
            _appObject = appObject;
        }

        public RuleDefinition SourceRuleDefinition { get; set; }

        public override void ReloadCustomFunctions()
        {
            foreach (BaseControl control in _shown)
                control.ReloadCustomFunctions();
        }

        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool valid = true;
            foreach (BaseControl control in _shown)
                valid &= control.AreRuleDetailsValid(SourceRuleDef, ref ValidationErrors);
            return valid;
        }

        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            if (_shownType != SourceRuleDef.RuleType)
                ShowControlsFor(SourceRuleDef);
            bool loaded = true;
            foreach (BaseControl control in _shown)
                loaded &= control.LoadRuleDetails(SourceRuleDef, ref LoadErrors);
            return loaded;
        }

        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool saved = true;
            foreach (BaseControl control in _shown)
                saved &= control.SaveDetailsToRule(SourceRuleDef, ref SaveErrors);
            return saved;
        }

        protected virtual void OnAddEditTableLookupClicked()
        {
            if (AddEditTableLookupClicked != null)
                AddEditTableLookupClicked(this, EventArgs.Empty);
        }

        private void ShowControlsFor(RuleDefinition rule)
        {
            foreach (BaseControl control in _shown)
            {
                Controls.Remove(control);
                control.Dispose();
            }
            _shown.Clear();
            _shownType = rule.RuleType;
            _shown.AddRange(CreateControls(rule));
            // Each fills its lists (custom functions, detail drawings, models, source types) before
            // a rule loads into it; the Q&A setting control does so in its own load, once it has the rule.
            foreach (BaseControl control in _shown)
                if (!(control is QnASettingActionControl))
                    control.ReloadCustomFunctions();
            // Below them, the rule's conditions (the standard condition control), with the custom condition
            // functions of its rule type.
            var conditions = new StandardConditionControl { PriceBookID = rule.PriceBookID, CustomFunctionType = CustomFunction.GetCustomFunctionConditionType(rule.RuleType) };
            conditions.Initialize(_appObject);
            _shown.Add(conditions);
            foreach (BaseControl control in _shown)
            {
                control.Dock = DockStyle.Top;
                Controls.Add(control);
                control.BringToFront();
            }
        }

        /// <summary>
        /// The controls a rule type calls for, in the order the rule types sort their actions
        /// (RuleDefinition.ReturnNewBlankRuleAction), each matched to the types its own checks name.
        /// </summary>
        private IEnumerable<BaseControl> CreateControls(RuleDefinition rule)
        {
            SimpleRuleTypes type = rule.RuleType;
            if (BOMHelperFunctions.IsBOMSimpleRuleType(type) || type == SimpleRuleTypes.BOMSetValue
                || type == SimpleRuleTypes.BOMSetValueIfBlank || type == SimpleRuleTypes.BOMSetValueIfBlankOrZero)
            {
                var action = new BOMValueActionControl();
                action.Initialize(_appObject.DataAccess);
                action.AddEditTableLookupClicked += (s, e) => OnAddEditTableLookupClicked();
                return new BaseControl[] { new BOMTargetControl(), action };
            }
            if (type == SimpleRuleTypes.NFRC)
            {
                var target = new NFRCTargetControl();
                var action = new NFRCActionControl();
                target.Initialize(_appObject.DataAccess);
                action.Initialize(_appObject.DataAccess);
                target.SelectedNFRCFieldChanged += action.OnNFRCFieldChange;
                return new BaseControl[] { target, action };
            }
            if (type == SimpleRuleTypes.PriceModifier)
                return new BaseControl[] { new GroupNameControl { RuleHasConditions = rule.ConditionInformation != null } };
            if (RuleDefinition.IsPricingRule(type))
            {
                var target = new PricingModifierTargetControl();
                var action = new PricingValueActionControl();
                target.Initialize(_appObject.DataAccess.GetPricingModifiersLimitedInfo(rule.PriceBookID));
                action.Initialize(rule.PriceBookID, _appObject.DataAccess);
                target.SelectedPricingModChanged += (s, e) => action.TargetedPriceModUpdated(target.SelectedPriceMod);
                return new BaseControl[] { target, action };
            }
            if (LimitationRuleHelper.IsLimitationRule(type))
            {
                var action = new LimitationActionControl();
                action.Initialize(_appObject.DataAccess);
                return new BaseControl[] { action };
            }
            if (type == SimpleRuleTypes.SwitchDrawingParametric)
            {
                var action = new SwitchDrawingParametricControl();
                action.Initialize(_appObject.DataAccess);
                return new BaseControl[] { action };
            }
            if (type == SimpleRuleTypes.SetDrawingParameterValue)
            {
                var target = new DrawingParameterTargetControl();
                var action = new DrawingParameterValueActionControl();
                action.Initialize(_appObject.DataAccess);
                target.SelectedDrawingParameterChanged += (s, e) => action.SourceParameter = target.GetSelectedParameter();
                // The parameters of the parametric the rule belongs to, as the rule view reads them.
                target.SetSourceParametric(_appObject.DataAccess.GetDrawingParametric(rule.ParametricID));
                return new BaseControl[] { target, action };
            }
            if (type == SimpleRuleTypes.DetailDrawing)
            {
                var target = new DetailDrawingTargetControl();
                var action = new DetailDrawingActionControl();
                target.Initialize(_appObject.DataAccess);
                action.Initialize(_appObject);
                target.SelectedDetailDrawingChanged += (s, e) => action.SelectedDetailDrawingUpdated(target.SelectedDetailDrawing);
                return new BaseControl[] { target, action };
            }
            // The lists these controls leave to their host are filled before a rule loads into them.
            if (type == SimpleRuleTypes.EntryDoorGlassImageLocation || type == SimpleRuleTypes.SwitchEntryDoorGroup)
            {
                var entryDoor = new EntryDoorActionControl { ShowEntryDoorGroups = type == SimpleRuleTypes.SwitchEntryDoorGroup };
                foreach (KeyValuePair<string, int> group in _appObject.DataAccess.GetEntryDoorGroupNames())
                    entryDoor.AvailableEntryDoorGroupIDs.Add(group);
                return new BaseControl[] { entryDoor };
            }
            if (type == SimpleRuleTypes.WindowTransform)
            {
                // All of the catalog's, inactive ones included, as the drawing offsets form lists them.
                var transform = new TransformActionControl();
                IEditorDataAccess data = _appObject.DataAccess;
                foreach (KeyValuePair<string, ProductTypes> productType in data.GetProductTypes(false))
                    transform.AvailableProductTypes.Add(productType);
                foreach (KeyValuePair<string, WindowTypes> shape in data.GetShapes(false))
                    transform.AvailableShapes.Add(shape);
                foreach (KeyValuePair<string, int> series in data.GetSeries(false))
                    transform.AvailableSeries.Add(series);
                foreach (KeyValuePair<string, ProductConfigurations> productConfig in data.GetProductConfigurations(false))
                    transform.AvailableProductConfig.Add(productConfig);
                return new BaseControl[] { transform };
            }
            if (type == SimpleRuleTypes.SwitchPriceBook)
            {
                var priceBooks = new SwitchPriceBookControl();
                foreach (NameID priceBook in _appObject.DataAccess.GetPriceBookNames())
                    priceBooks.AvailablePriceBookIDs.Add(priceBook);
                return new BaseControl[] { priceBooks };
            }
            if (type == SimpleRuleTypes.Steps)
            {
                var steps = new StepsActionControl();
                foreach (KeyValuePair<string, int> stepSet in _appObject.DataAccess.GetStepSetNames())
                    steps.AvailableSteps.Add(stepSet);
                return new BaseControl[] { steps };
            }

            // The Q&A rules: a grille target for the grille application and pattern rules, else a
            // question target; a setting action for the Q&A setting and display property rules,
            // else the show, enable, hide or disable action, told whether a question or answer is
            // targeted.
            bool grille = DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(type) || type == SimpleRuleTypes.GrilleAppAndPatternFilter
                || type == SimpleRuleTypes.GrilleAppDefault || type == SimpleRuleTypes.GrillePatternDefault;
            BaseControl targetControl = new QnATargetControl();
            if (grille)
            {
                var grilles = new GrilleTargetControl();
                foreach (NameID app in _appObject.DataAccess.GetGrilleAppNames())
                    grilles.AvailableGrilleApps.Add(app);
                foreach (NameID pattern in _appObject.DataAccess.GetGrillePatternNames())
                    grilles.AvailableGrillePatterns.Add(pattern);
                targetControl = grilles;
            }
            var question = targetControl as QnATargetControl;
            if (RuleDefinition.IsQASettingRule(type) || DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(type) || DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(type))
            {
                var setting = new QnASettingActionControl();
                setting.Initialize(_appObject.DataAccess);
                if (question != null)
                    FillQuestions(question, type, setting);
                return new BaseControl[] { targetControl, setting };
            }
            var visibility = new ShowEnableHideDisableActionControl();
            visibility.Initialize(_appObject.DataAccess);
            if (question != null)
            {
                FillQuestions(question, type, null);
                EventHandler tell = (s, e) => visibility.UpdateFilteringOptionsForTarget(question.SelectedQuestion.ID != Guid.Empty, !string.IsNullOrEmpty(question.SelectedAnswer.Key));
                question.SelectedQuestionChanged += tell;
                question.SelectedAnswerChanged += tell;
            }
            return new BaseControl[] { targetControl, visibility };
        }

        /// <summary>
        /// The Q&amp;A target's lists, which it leaves to its host, from the data access at the rule
        /// type's level (the wrapping or grille app rules' questions, else the window's): the
        /// question groups, a group's questions once it is chosen (a grille app's questions have no
        /// group), and a question's answers once it is chosen, also for a setting action.
        /// </summary>
        private void FillQuestions(QnATargetControl target, SimpleRuleTypes type, QnASettingActionControl setting)
        {
            IEditorDataAccess data = _appObject.DataAccess;
            bool wrapping = type == SimpleRuleTypes.WrappingQAFilter || type == SimpleRuleTypes.WrappingQADefault
                || type == SimpleRuleTypes.WrappingQASetting || type == SimpleRuleTypes.WrappingAnswersDisplayPropertyOverride;
            bool grilleApp = type == SimpleRuleTypes.GrilleAppQAFilter || type == SimpleRuleTypes.GrilleAppQADefault
                || type == SimpleRuleTypes.GrilleAppQASetting || type == SimpleRuleTypes.GrilleApplicationAnswersDisplayPropertyOverride;
            target.AutoRefreshAvailableQuestionGroups = target.AutoRefreshAvailableQuestions = target.AutoRefreshAvailableAnswers = true;
            target.SelectedQuestionGroupChanged += (s, e) =>
            {
                Guid group = target.SelectedQuestionGroup.ID;
                target.AvailableQuestions.Clear();
                if (group != Guid.Empty)
                    foreach (NameGUID q in wrapping ? data.GetWrappingQuestionNames(group, false, true) : data.GetWindowQuestionNames(group, false, true))
                        target.AvailableQuestions.Add(q);
            };
            target.SelectedQuestionChanged += (s, e) =>
            {
                Guid q = target.SelectedQuestion.ID;
                target.AvailableAnswers.Clear();
                if (setting != null)
                    setting.AvailableAnswers.Clear();
                if (q == Guid.Empty)
                    return;
                foreach (KeyValuePair<string, string> answer in grilleApp ? data.GetGrilleAppAnswerNamesForQuestion(q)
                    : wrapping ? data.GetWrappingAnswerNamesForQuestion(q) : data.GetWindowAnswerNamesForQuestion(q))
                {
                    target.AvailableAnswers.Add(answer);
                    if (setting != null)
                        setting.AvailableAnswers.Add(answer);
                }
            };
            if (grilleApp)
            {
                target.ShowQuestionGroups = false;
                foreach (NameGUID q in data.GetGrilleAppQuestionNames(false, true))
                    target.AvailableQuestions.Add(q);
            }
            else
                foreach (NameGUID g in wrapping ? data.GetWrappingQuestionGroupNames() : data.GetWindowQuestionGroupNames())
                    target.AvailableQuestionGroups.Add(g);
        }
    }
}
