/*
 * Hosts one category of rules in an editable tree (rvRules) and drives every edit to it. The
 * constructor fills the rule-type combo from the chosen view category, then wires rvRules'
 * callbacks to the handlers here. Picking a rule type runs SetRuleType, which sets the filters
 * (pricebook, parametric, BOM target) on the one RVPKRuleCollection shared with rvRules and
 * reloads it from the database. Edit, new, copy and group handlers take locks, show
 * RuleDetailsForm, regenerate the description, save, log the change, reload and rerun the search.
 * Description and error checks run through ProgressDialog workers that read UI state through the
 * Dispatcher.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using TormeVex;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Shapes;
using PKToolsApplicationObject;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.PKToolsBusinessLogic;
using WeltaRiaEditor.RuleBuilder.UI.Forms;
using TormeVex.NameValue;
using WeltaRiaEditor.TemplatesLogicCore;
using WeltaRiaEditor.ChangeControl;
using System.Windows.Controls.Primitives;
using System.Windows.Threading;
using System.Xml;
using Input = System.Windows.Input;
using Threading = System.Windows.Threading;
using WndFmsIntegration = System.Windows.Forms.Integration;
using System.Windows.Media;


namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// Interaction logic for UCPPRuleView.xaml
    /// </summary>
    public partial class UCPPRuleView : UserControl, IDisposable
    {
        /// <summary>
        /// The ID that BuildParametricSelections pulls to the head of the parametric list and
        /// leaves out of the remaining entries.
        /// </summary>
        private const int m_iAllParametricsID = 0;
        /// <summary>
        /// Minimum height of the search results row while it is shown; HideSearchResults puts it
        /// back to 0 so the collapsed row takes no space.
        /// </summary>
        private const double m_dSearchResultsMinHeight = 75;

        /// <summary>
        /// The constructor seeds this with -2, so the first assignment of any real ID, including 0,
        /// passes the inequality check in CurrentParametricID and triggers a load.
        /// </summary>
        private int m_iCurrentParametricID;
        /// <summary>
        /// Read by SetRuleType only while FinishedInitialization is false, to preselect the
        /// pricebook the control was opened with; later calls keep the user's current selection
        /// instead.
        /// </summary>
        private int InitialPriceBookID { get; set; }

        /// <summary>
        /// Copied from the collection after every load, because the list ID depends on the active
        /// filters. It scopes locks and the next available rule order. A value of 0 or less makes
        /// the error-check and description-check buttons do nothing.
        /// </summary>
        private int m_iRuleListID;
        /// <summary>
        /// Star weights for the search results row and the rule tree row. HideSearchResults saves
        /// the current heights into these two fields and RunRuleSearch reapplies them, so a
        /// splitter position the user set survives hiding and showing. For example, rows at 0.4*
        /// and 0.6* when hidden come back as 0.4* and 0.6* on the next search.
        /// </summary>
        private double m_dSearchResultsProportion = 0.25;
        private double m_dRuleViewProportion = 0.75;

        /// <summary>
        /// Raised by cbxRuleType_SelectionChanged after SetRuleType has already reconfigured the
        /// toolbars and reloaded the list.
        /// </summary>
        public event Action RuleTypeChanged;

        /// <summary>
        /// Rule IDs flagged by the last error check. CheckForAndSetErrors replaces the whole list.
        /// EditRule removes an ID after a successful save and pushes the remaining IDs back onto
        /// the reloaded collection.
        /// </summary>
        List<int> m_oBadRuleIDs = new List<int>();

        private EditorAppObject _appObject;
        /// <summary>
        /// Registered without metadata, so it defaults to false. It is set to true in test-only
        /// mode and when no pricebooks exist. It is passed as the read-only flag when editing from
        /// the search list, and it decides whether the description check offers to save.
        /// </summary>
        public static DependencyProperty ReadOnlyProperty = DependencyProperty.RegisterAttached("ReadOnly", typeof(bool), typeof(UCPPRuleView));
        /// <summary>
        /// Fixed by the constructor. It decides which rule types appear in cbxRuleType, and for
        /// DrawingParametrics it also causes the parametric list to be built.
        /// </summary>
        public ZALDETIARuleViewTypes RuleViewType { get; set;}

        /// <summary>
        /// ID of the currently selected parametric
        /// </summary>
        public int CurrentParametricID
        {
            get { return m_iCurrentParametricID; }
            set
            {
                // The ID is pushed to the collection before RefreshRuleList, so the reload already
                // filters on the new parametric. Assigning the same ID again does nothing.
                if (value != m_iCurrentParametricID)
                {
                    m_iCurrentParametricID = value;
                    (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection).CurrentParametricID = m_iCurrentParametricID;
                    RefreshRuleList();
                }
            }
        }

        public bool ReadOnly
        {
            // Unboxes the attached property; this is safe because the registration type is bool
            // and the default is false.
            get { return (bool) this.GetValue(ReadOnlyProperty); }
            set { this.SetValue(ReadOnlyProperty, value); }
        }

        public bool FinishedInitialization { get; set; }

        /// <summary>
        /// Write-only switch that forwards to rvRules. The null check matters because Dispose sets
        /// rvRules to null.
        /// </summary>
        public bool DisableDragAndDrop
        {
            set
            {
                if (rvRules != null)
                {
                    rvRules.DisableDragAndDrop = value;
                }
            }
        }


        /// <summary>
        /// Constructor for the rule view control
        /// </summary>
        public UCPPRuleView(ZALDETIARuleViewTypes ruleViewType, int priceBookID, EditorAppObject appObject)
        {
            InitializeComponent();
            // The parametric and pricebook combos hold NameID items, so both show each item's
            // Name.
            cbxParametric.DisplayMemberPath = "Name";
            cbxPricebooks.DisplayMemberPath = "Name";
            btnCheckErrors.Content = Strings.CheckForErrors;
            btnRefresh.ToolTip = Strings.RefreshTheRuleList;
            txtParametric.Text = Strings.Parametric;
            btnAddRule.Content = Strings.AddRule;
            btnGenerateDescriptions.Content = Strings.CheckDescriptions;
            btnSearch.Content = Strings.Search;
            txtFontSize.Text = Strings.FontSize;
            btnImport.Content = Strings.Import;

            // -2 never matches a real parametric ID, so the first selection always reaches the
            // collection and loads the list.
            m_iCurrentParametricID = -2;

            RuleViewType = ruleViewType;
            InitialPriceBookID = priceBookID;
            _appObject = appObject;

            // rvRules gets the app object before AllowImportExport and the callbacks are set,
            // because everything below relies on it.
            rvRules.Initialize(_appObject);
            // Import and export are enabled only when both conditions hold: the manager supports
            // this view category and the current user is allowed. Otherwise the import toolbar is
            // collapsed.
            rvRules.AllowImportExport = RuleImportExportManager.IsImplemented(ruleViewType) &&
                RuleImportExportManager.UserMayImportExport(_appObject.UserID);
            tlbImport.Visibility = (rvRules.AllowImportExport ? Visibility.Visible : Visibility.Collapsed);

            // One collection instance serves as both ItemsSource and the attached RuleCollection.
            // Every later RuleView.GetRuleCollection call cast to RVPKRuleCollection depends on
            // this pairing.
            RVPKRuleCollection items = new RVPKRuleCollection(_appObject.DataAccess);
            rvRules.ItemsSource = items;
            RuleView.SetRuleCollection(rvRules, items);
            m_iRuleListID = items.RuleListID;

            // Each view category maps to the simple rule types it may show. A category not listed
            // here leaves the list, and therefore cbxRuleType, empty.
            List<SimpleRuleTypes> oCategorysAllowedRuleTypes = new List<SimpleRuleTypes>();
            switch (RuleViewType)
            {
                case ZALDETIARuleViewTypes.QnAFiltering:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.QuestionFiltering);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.QnAFiltering);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.ComponentVersionFiltering);
                    break;
                case ZALDETIARuleViewTypes.GrilleAppPatternFiltering:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.PatternFiltering);
                    break;
                case ZALDETIARuleViewTypes.QnADefaulting:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.QnADefaulting);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.QuestionDefaulting);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.GrillePatternDefaulting);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.WindowRules);
                    break;
                case ZALDETIARuleViewTypes.WindowTransform:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.QnATransform);
                    break;
                case ZALDETIARuleViewTypes.Pricing:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.Adders);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.Multipliers);
                    break;
                case ZALDETIARuleViewTypes.BOM:
                    oCategorysAllowedRuleTypes.AddRange(BOMHelperFunctions.GetBOMSimpleRuleTypes());
                    break;
                case ZALDETIARuleViewTypes.DrawingParametrics:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.DrawingParametric);
                    break;
                case ZALDETIARuleViewTypes.SwitchDrawingParametric:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.SwitchDrawingParametric);
                    break;
                case ZALDETIARuleViewTypes.DetailDrawing:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.DetailDrawing);
                    break;
                case ZALDETIARuleViewTypes.Limitations:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.WidthLimitation);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.HeightLimitation);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.DCLimitation);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.EstimatedDeliverDateLimitation);
                    break;
                case ZALDETIARuleViewTypes.EntryDoor:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.EntryDoorRouting);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.EntryDoorCustomerArrowEntryDoorMandatory);
                    break;
                case ZALDETIARuleViewTypes.QnASetting:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.QuestionDefaultingOption);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.QuestionFilteringOption);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.ComponentVersionFilteringOption);
                    break;
                case ZALDETIARuleViewTypes.NFRC:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.NFRC);
                    break;                
                case ZALDETIARuleViewTypes.AnswerDisplayPropertyOverrides:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.Short_Label_Answer_Display_Override);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.Long_Label_Answer_Display_Override);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.Instructions_Answer_Display_Override);
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.Sort_Order_Answer_Display_Override);
                    break;                             
                case ZALDETIARuleViewTypes.Steps:
                    oCategorysAllowedRuleTypes.Add(SimpleRuleTypes.StepName);
                    break;
            }
            // Each combo item is a KeyValuePair of localized name and rule type. Every handler
            // that reads cbxRuleType.SelectedItem unboxes exactly this pair type, so the item
            // shape must not change.
            foreach (SimpleRuleTypes oCategoryAllowedRuleType in oCategorysAllowedRuleTypes)
            {
                string desc = oCategoryAllowedRuleType.GetLocalizedName(WeltaRiaEditor.PKToolsBusinessLogic.Strings.ResourceManager);
                cbxRuleType.Items.Add(new KeyValuePair<string, SimpleRuleTypes>(desc,oCategoryAllowedRuleType));
            }

           
            // Only the drawing-parametric category has a parametric selector to fill; other
            // categories leave cbxParametric empty.
            if (RuleViewType == ZALDETIARuleViewTypes.DrawingParametrics)
            {
                BuildParametricSelections();
            }

            // These callbacks are how rvRules asks this control to perform database work and
            // dialogs; Dispose detaches the ones it knows about.
            rvRules.EditRule = rvRules_EditRule;
            rvRules.DeleteRule = rvRules_DeleteRule;
            rvRules.AfterDeleteRule = rvRules_AfterDeleteRule;
            rvRules.NewRule = rvRules_NewRule;
            rvRules.CopyRule = rvRules_CopyRule;
            rvRules.AfterCopyRule = rvRules_AfterCopyRule;
            rvRules.EditNewGroup = rvRules_EditNewGroup;
            rvRules.GetSecondaryTargetInfo = GetSecondaryTargetInfo;
            rvRules.AfterImportRules = rvRules_AfterImportRules;
            rvRules.ViewHistory = rvRules_ViewHistory;
            // Test-only mode can turn ReadOnly on here but never turns it off.
            if (_appObject.IsTestOnlyMode)
                this.ReadOnly = _appObject.IsTestOnlyMode;
        }


        /// <summary>
        /// The resulting order is the "all" entry and a blank separator (when the source has the ID
        /// 0 entry), then every other parametric in source order. For example, source [5 A, 0 All,
        /// 7 B] gives [All, blank, A, B]; source [5 A, 7 B] gives [A, B] with no separator.
        /// </summary>
        private void BuildParametricSelections()
        {
            var parametricLines = new List<NameID>();
            var drawingParametrics = _appObject.DataAccess.GetDrawingParametricNames();
            AddAllParametricsPlusSeperator(parametricLines, drawingParametrics);
            foreach (var ppt in drawingParametrics.Where( p => p.ID != m_iAllParametricsID))
            {
                parametricLines.Add(ppt);
            }
            cbxParametric.ItemsSource = parametricLines;
        }

        /// <summary>
        /// The first parameter is the list being built and the second is the source looked up.
        /// Nothing is added when the source has no entry with the "all" ID, so the separator
        /// appears only together with that entry.
        /// </summary>
        private static void AddAllParametricsPlusSeperator(List<NameID> drawingParametrics,
            List<NameID> parametricsCollection)
        {
            var allParametrics = parametricsCollection.FirstOrDefault(p => p.ID == m_iAllParametricsID);
            if (allParametrics != null)
            {
                drawingParametrics.Add(allParametrics); // ID for "all" drawings
                //separator
                drawingParametrics.Add(new NameID { Name = "" });
            }
        }

        /// <summary>
        /// Setting the index raises cbxRuleType_SelectionChanged, which runs SetRuleType and
        /// performs the first load of the rule list.
        /// </summary>
        public void InitializeColumnWidth()
        {
            cbxRuleType.SelectedIndex = 0;

        }

        /// <summary>
        /// Opens one rule for editing and saves it when the dialog returns OK. When the caller asks
        /// for editable, the rule's freshness is checked and two locks are taken. If either lock is
        /// refused, the dialog still opens, but read-only. After saving, the description is
        /// regenerated, the change is logged with before values, the list is reloaded and error
        /// marks are reapplied.
        /// </summary>
        private void EditRule( int ruleID, bool readOnly)
        {
            Lock oOrderLock = null;
            Lock oDetailLock = null;
            string oldGroupName = string.Empty;
            try
            {
                // A wait cursor covers the database reads. It is cleared before the modal dialog
                // and again in finally.
                Mouse.OverrideCursor = Input.Cursors.Wait;
                if (!readOnly)
                {
                    // The freshness check and the parent group come from rvRules.SelectedItem, not
                    // from ruleID. Callers must therefore have selected the rule being edited,
                    // which the search-list handlers do through SelectAndGoToRule.
                    var ppRule = rvRules.SelectedItem as RVPKRule;
                    // If the stored order or parent differs from the database, the edit stops with
                    // a message. The finally block still runs, but both locks are still null.
                    if (!_appObject.DataAccess.CheckRuleUpToDate(ppRule.ID, ppRule.Order, ppRule.ParentGroupID))
                    {
                        MessageBox.Show(Strings.RuleOutOfDateMsg, Strings.RuleBuilderTitle);
                        return;
                    }

                    // A top-level rule has ParentGroupID -1, and its order lock is taken on group
                    // 0 instead.
                    int parentGroupId = ppRule.ParentGroupID == -1 ? 0 : ppRule.ParentGroupID;

                    // The detail lock guards the rule's contents and the order lock guards its
                    // parent group's ordering. Because of the || short-circuit, the order lock is
                    // not attempted when the detail lock fails. Both lock objects are released in
                    // finally whenever they were created.
                    oDetailLock = LockHelper.CreateDetailLockForSingleRule(_appObject.UserID, _appObject.UserName,
                        m_iRuleListID, ruleID);
                    oOrderLock = LockHelper.CreateOrderLockForSingleGroup(_appObject.UserID, _appObject.UserName,
                        m_iRuleListID, parentGroupId);
                    string ruleDetailLockMsg = ppRule.IsGroup ? Strings.GroupLocked : Strings.RuleLocked;
                    string ruleOrderLockMsg = Strings.DetailFormIsReadOnlyAsParentGroupOrderLocked;
                    if (!oDetailLock.ProcessLock(_appObject.DataAccess, null, ruleDetailLockMsg) ||
                        !oOrderLock.ProcessLock(_appObject.DataAccess, null, ruleOrderLockMsg))
                    {
                        readOnly = true;
                    }
                }

                // The rule is loaded in full and validated up front, so the messages below
                // describe the stored rule the dialog will show.
                RuleDefinition oSourceRuleDef = _appObject.DataAccess.GetFullRule(ruleID, null);
                var oValidationHelper =
                    new WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.RuleValidationDataAccessWrapper(
                        _appObject.DataAccess);
                WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.ValidateRule(oSourceRuleDef, oValidationHelper);
                // For BOM rule types this sets a static flag on PKRuleViewUtility before the
                // dialog opens. The flag is shared, not tied to this dialog.
                if (BOMHelperFunctions.IsBOMSimpleRuleType(oSourceRuleDef.RuleType))
                {
                    PKRuleViewUtility.LockPrimaryBomTarget = true;
                }
                using (RuleDetailsForm oNewRuleDetailsDialog = new RuleDetailsForm(readOnly, _appObject))
                {
                    string[] oValidationMsgs;
                    string sValidationMessage = string.Empty;
                    // Errors and warnings are combined into one message, and the header appears
                    // only once. For example, one error "X" and one warning "Y" give the header,
                    // then "X", then "Y", each on its own line. With warnings only, the header is
                    // added before them.
                    if (!WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.IsRuleValid(oSourceRuleDef,
                        out oValidationMsgs, oValidationHelper))
                    {
                        sValidationMessage = Strings.RuleErrors + Environment.NewLine;
                        foreach (string s in oValidationMsgs)
                        {
                            sValidationMessage = sValidationMessage + s + Environment.NewLine;
                        }
                    }

                    if (WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.RuleHasWarnings(oSourceRuleDef,
                        out oValidationMsgs))
                    {
                        if (sValidationMessage.Length == 0)
                        {
                            sValidationMessage = sValidationMessage + Strings.RuleErrors + Environment.NewLine;
                        }
                        foreach (string s in oValidationMsgs)
                        {
                            sValidationMessage = sValidationMessage + s + Environment.NewLine;
                        }
                    }

                    if (!string.IsNullOrEmpty(sValidationMessage))
                    {
                        // The message is shown before the dialog opens and does not close the host
                        // window.
                        DisplayHostMessage(sValidationMessage, false);
                    }

                    // This is read as the "before" group name for change control; the dialog may
                    // change it.
                    oNewRuleDetailsDialog.SourceRuleDefinition = oSourceRuleDef;
                    oldGroupName = oSourceRuleDef.GroupName;
                    Mouse.OverrideCursor = null;
                    if (oNewRuleDetailsDialog.ShowDialog(GetDialogOwner()) == System.Windows.Forms.DialogResult.OK)
                    {
                        Mouse.OverrideCursor = Input.Cursors.Wait;
                        // The description is captured after the user's edits but before
                        // SetRuleDescription regenerates it, so change control receives the text
                        // that was replaced.
                        string oldDescription = oNewRuleDetailsDialog.SourceRuleDefinition.Description;
                        WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.SetRuleDescription(
                            oNewRuleDetailsDialog.SourceRuleDefinition,
                            new GenerateDescriptionsContextInformation(_appObject.DataAccess));
                        _appObject.DataAccess.SaveRule(oNewRuleDetailsDialog.SourceRuleDefinition);

                        int secondaryTargetID;
                        string secondaryTargetName;
                        // The secondary target is the selected pricebook, or otherwise the
                        // selected BOM primary target (see GetChangeControlSecondaryTarget).
                        GetChangeControlSecondaryTarget(out secondaryTargetID, out secondaryTargetName);

                        _appObject.ChangeControl.SaveRuleModifiedChange(oldDescription, oldGroupName,
                            oNewRuleDetailsDialog.SourceRuleDefinition, secondaryTargetID, secondaryTargetName);
                        // After the reload, the saved rule no longer counts as bad. The remaining
                        // IDs are pushed back onto the collection so their marks still show.
                        RefreshRuleList();
                        if (m_oBadRuleIDs.Contains(ruleID))
                        {
                            m_oBadRuleIDs.Remove(ruleID);
                        }
                        if (m_oBadRuleIDs.Count > 0)
                        {
                            (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection).SetErrorsInCurrentRules(m_oBadRuleIDs);
                        }
                        // Reruns the search with the current text so the results list matches the
                        // saved rule. With empty text this only hides the results row.
                        btnSearch_Click(null, null);
                    }
                }
            }
            finally
            {
                Mouse.OverrideCursor = null;

                // Unlocking happens in the finally block, so both locks are released even when an
                // exception is thrown inside the try.
                if (oOrderLock != null)
                {
                    oOrderLock.ProcessUnLock(_appObject.DataAccess);
                }
                if (oDetailLock != null)
                {
                    oDetailLock.ProcessUnLock(_appObject.DataAccess);
                }
            }
        }

        private void rvRules_CopyRule(object sender, CopyRuleArgs e)
        {
            // Entry point for a user-started copy; it starts a fresh processed-ID list for this
            // copy and any recursion into groups.
            rvRules_CopyRule(sender, e, new List<int>());
        }

        /// <summary>
        /// Copies one rule, or one group with all its descendants through IsGroupCheck.
        /// processedRules is shared across the whole recursive copy, so no rule is copied twice.
        /// The results go back through e: ID, RuleCreated and, for BOM rules, RuleListChange
        /// together with the adjusted destination and order.
        /// </summary>
        private void rvRules_CopyRule(object sender, CopyRuleArgs e, List<int> processedRules)
        {
            try
            {
                Mouse.OverrideCursor = Input.Cursors.Wait;
                RuleDefinition oSourceRuleDef = _appObject.DataAccess.GetFullRule(e.SourceRuleID, null);
                var oValidationHelper =
                    new WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.RuleValidationDataAccessWrapper(
                        _appObject.DataAccess);
                WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.ValidateRule(oSourceRuleDef, oValidationHelper);

                string[] oValidationMsgs;

                // A source rule that fails validation is not copied; e.RuleCreated is left
                // untouched, so the caller sees no new rule.
                if (!WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.IsRuleValid(oSourceRuleDef,
                    out oValidationMsgs, oValidationHelper))
                {
                    string sValidationMessage = Strings.RuleErrorsOnCopy + Environment.NewLine;
                    foreach (string s in oValidationMsgs)
                    {
                        sValidationMessage = sValidationMessage + s + Environment.NewLine;
                    }
                    DisplayHostMessage(sValidationMessage, false);
                    return;
                }

                // A blank rule of the same type receives a deep copy of the source. Every identity
                // copied from the source is then reset to -1 below, so the copy carries none of
                // the source's record IDs.
                RuleDefinition oNewRuleDef = RuleDefinition.ReturnNewBlankRule(oSourceRuleDef.RuleType);
                oNewRuleDef.DeepCopy(oSourceRuleDef);
                oNewRuleDef.ParentID = e.DestinationGroup;

                // Conditions are renumbered 1, 2, 3 and so on in flat-list order. For example,
                // three conditions ordered 2, 5 and 9 in the source become 1, 2 and 3.
                float fOrder = 1;
                foreach (SimpleRule simpleRule in oNewRuleDef.AllConditionsAsFlatList)
                {
                    simpleRule.ID = -1;
                    simpleRule.RuleOrder = fOrder++;
                    if (simpleRule.Source != null)
                    {
                        simpleRule.Source.ID = -1;
                    }
                    simpleRule.ConditionTypes.ID = -1;
                }

                // The base action ID is reset, and then so is the subtype-specific action ID for
                // pricing, BOM and drawing actions. Any other action type keeps only the base
                // reset.
                oNewRuleDef.ActionInformation.RuleActionID = -1;
                if (oNewRuleDef.ActionInformation is PricingRuleAction)
                {
                    ((PricingRuleAction)oNewRuleDef.ActionInformation).PricingRuleActionID = -1;
                }
                else if (oNewRuleDef.ActionInformation is BOMRuleAction)
                {
                    ((BOMRuleAction)oNewRuleDef.ActionInformation).BomRuleActionID = -1;
                }
                else if (oNewRuleDef.ActionInformation is ADrawingRuleAction)
                {
                    ((ADrawingRuleAction)oNewRuleDef.ActionInformation).DrawingActionID = -1;
                }

                oNewRuleDef.RuleID = -1;
                oNewRuleDef.RuleOrder = e.DesiredOrder;
                if (oNewRuleDef.ActionInformation.TargetQuestion != null)
                {
                    oNewRuleDef.ActionInformation.TargetQuestion.ID = -1;
                }

                // BypassEditing saves with no dialog. Recursive child copies always use this path.
                if (e.BypassEditing)
                {                   
                    WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.SetRuleDescription(oNewRuleDef,
                        new GenerateDescriptionsContextInformation(_appObject.DataAccess));
                    _appObject.DataAccess.SaveRule(oNewRuleDef);
                    // IsGroupCheck runs after SaveRule, so the new group's RuleID exists and can
                    // serve as the destination of its children.
                    IsGroupCheck(oNewRuleDef, oSourceRuleDef.RuleID, processedRules, sender);
                    e.ID = oNewRuleDef.RuleID;
                    e.RuleCreated = true;
                }
                else
                {
                    using (RuleDetailsForm oNewRuleDetailsDialog = new RuleDetailsForm(false, _appObject))
                    {
                        oNewRuleDetailsDialog.SourceRuleDefinition = oNewRuleDef;
                        if (oNewRuleDetailsDialog.ShowDialog(GetDialogOwner()) == System.Windows.Forms.DialogResult.OK)
                        {
                            // For BOM rules, a non-group copy's rule list is recomputed from its
                            // action targets after the dialog. If the list changes, the copy moves
                            // to the top level (-1) of the new list at that list's next free
                            // order, and the args are updated to match.
                            if (BOMHelperFunctions.IsBOMSimpleRuleType(oNewRuleDef.RuleType))
                            {
                                BOMRuleAction bomRuleAction = oNewRuleDef.ActionInformation as BOMRuleAction;
                                int? prevRuleListID = oNewRuleDef.RuleListID;
                                if (oNewRuleDef.IsGroup)
                                {
                                    oNewRuleDef.RuleListID = oSourceRuleDef.RuleListID;
                                }
                                else
                                {
                                    oNewRuleDef.RuleListID = _appObject.DataAccess.GetRuleListID(oNewRuleDef.RuleType, -1,
                                        -1, bomRuleAction.TargetAssemblyID, bomRuleAction.TargetPartID,
                                        bomRuleAction.TargetAssmInstrID, bomRuleAction.TargetPartInstrID, bomRuleAction.TargetRoutingCodeID, true);
                                }

                                // Comparing nullable ints: a change from null to a value also
                                // counts as a list change.
                                if(prevRuleListID != oNewRuleDef.RuleListID)
                                {
                                    e.RuleListChange = true;
                                    oNewRuleDef.ParentID = e.DestinationGroup = -1;
                                    oNewRuleDef.RuleOrder = e.DesiredOrder = _appObject.DataAccess.GetNextAvailableRuleOrderForGroup(oNewRuleDef.ParentID, oNewRuleDef.RuleListID.Value);
                                }
                            }

                            WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.SetRuleDescription(
                                oNewRuleDetailsDialog.SourceRuleDefinition,
                                new GenerateDescriptionsContextInformation(_appObject.DataAccess));
                            _appObject.DataAccess.SaveRule(oNewRuleDetailsDialog.SourceRuleDefinition);
                            IsGroupCheck(oNewRuleDetailsDialog.SourceRuleDefinition, oSourceRuleDef.RuleID, processedRules, sender);
                            e.ID = oNewRuleDetailsDialog.SourceRuleDefinition.RuleID;
                            e.RuleCreated = true;
                        }
                    }
                }

                // Only the outermost copy reloads; IsGroupCheck turns this off for child copies so
                // the list is not reloaded once per child.
                if (e.RefreshRulesAfterCreation)
                {
                    RefreshRuleList();
                }
            }
            finally
            {
                Mouse.OverrideCursor = null;
            }
        }
        
        /// <summary>
        /// When the saved copy is a group, this copies each child of the source group into the new
        /// group by calling rvRules_CopyRule recursively with BypassEditing. The new group's own ID
        /// is recorded first. If the copy lands among the source's children, as when a group is
        /// copied into itself, it is then skipped instead of being copied again.
        /// </summary>
        private void IsGroupCheck(RuleDefinition oNewRuleDef, int sourceRuleID, List<int> processedRules, object sender)
        {
            if (!oNewRuleDef.IsGroup) return;
            processedRules.Add(oNewRuleDef.RuleID);
            int index = 1;
            List<int> ccRuleIDs = _appObject.DataAccess.GetChildRuleIDs(sourceRuleID);
            // Each child ID is marked as processed before its copy starts, so a rule reachable
            // twice in the walk is copied only once.
            foreach (int childRuleID in ccRuleIDs.Where((crtc) => !processedRules.Contains(crtc)))
            {
                processedRules.Add(childRuleID);
                var args = new CopyRuleArgs();
                // Children get orders 1, 2, 3 and so on in the order GetChildRuleIDs returns them.
                // For example, source children [12, 15] become copies at orders 1 and 2 under the
                // new group.
                args.DesiredOrder = index++;
                args.SourceRuleID = childRuleID;
                args.BypassEditing = true;
                args.DestinationGroup = oNewRuleDef.RuleID;
                args.RefreshRulesAfterCreation = false;
                args.CopyDepth++;
                rvRules_CopyRule(sender, args, processedRules);
            }
        }

        private void rvRules_AfterCopyRule(AfterCopyArgs e)
        {
            // Unboxes the selected rule-type pair; this requires a rule type to be selected.
            SimpleRuleTypes ruleType = ((KeyValuePair<string, SimpleRuleTypes>)cbxRuleType.SelectedItem).Value;
            int secondaryTargetID;
            string secondaryTargetName;
            GetChangeControlSecondaryTarget(out secondaryTargetID, out secondaryTargetName);
            // Logs the copy as one change covering every source rule in e.SourceRulesToCopy, then
            // reruns the search.
            _appObject.ChangeControl.SaveRuleCopied(e.SourceRulesToCopy, ruleType, secondaryTargetID, secondaryTargetName);
            btnSearch_Click(null, null);
        }

        /// <summary>
        /// Creates a new rule of the selected type at e.DesiredOrder under e.ParentGroupID.
        /// UpdateRuleDefaults fills defaults from the current pricebook, primary target or
        /// parametric selection. If the caller passes ParentOrderLock, no lock is taken or released
        /// here. Otherwise the parent group's order lock must be obtained, or nothing is created
        /// and e.ID keeps its incoming value.
        /// </summary>
        private void rvRules_NewRule(object sender, NewRuleArgs e)
        {
            RuleDefinition oNewRuleDef = RuleDefinition.ReturnNewBlankRule(((KeyValuePair<string, SimpleRuleTypes>)cbxRuleType.SelectedItem).Value);
            oNewRuleDef.RuleID = -1;
            oNewRuleDef.RuleOrder = e.DesiredOrder;
            oNewRuleDef.ParentID = e.ParentGroupID;
            UpdateRuleDefaults(oNewRuleDef);

            // A top-level parent (-1) is locked as group 0, matching EditRule.
            int newParentId = e.ParentGroupID == -1 ? 0 : e.ParentGroupID;
            Lock groupAdditionLock = null;
            if (e.ParentOrderLock == null)
            {
                groupAdditionLock = LockHelper.CreateOrderLockForSingleGroup(_appObject.UserID, _appObject.UserName, m_iRuleListID, newParentId);                
            }

            try
            {
                // With a caller-supplied lock, the || short-circuit skips taking
                // groupAdditionLock, which is then null.
                if (e.ParentOrderLock != null || groupAdditionLock.ProcessLock(_appObject.DataAccess, null, Strings.CouldnotGetOrderLocksForParentGroups))
                {
                    if (BOMHelperFunctions.IsBOMSimpleRuleType(oNewRuleDef.RuleType))
                    {
                        PKRuleViewUtility.LockPrimaryBomTarget = true;
                    }
                    using (RuleDetailsForm oNewRuleDetailsDialog = new RuleDetailsForm(false, _appObject))
                    {
                        oNewRuleDetailsDialog.SourceRuleDefinition = oNewRuleDef;

                        if (oNewRuleDetailsDialog.ShowDialog(GetDialogOwner()) == System.Windows.Forms.DialogResult.OK)
                        {
                            try
                            {
                                Mouse.OverrideCursor = Input.Cursors.Wait;
                                WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.SetRuleDescription(oNewRuleDef,
                                    new GenerateDescriptionsContextInformation(_appObject.DataAccess));

                                _appObject.DataAccess.SaveRule(oNewRuleDef);
                                int secondaryTargetID;
                                string secondaryTargetName;
                                GetChangeControlSecondaryTarget(out secondaryTargetID, out secondaryTargetName);
                                _appObject.ChangeControl.SaveRuleCreated(oNewRuleDef, secondaryTargetID, secondaryTargetName);
                                // btnAddRule_Click decides from e.ID whether to select the new
                                // rule, so it is set only after a successful save.
                                e.ID = oNewRuleDef.RuleID;
                                if (e.RefreshRulesAfterCreation)
                                {
                                    RefreshRuleList();
                                    btnSearch_Click(null, null);
                                }
                            }
                            finally
                            {
                                Mouse.OverrideCursor = null;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (groupAdditionLock != null)
                {
                    groupAdditionLock.ProcessUnLock(_appObject.DataAccess);
                }
            }
        }

        /// <summary>
        /// The pricebook selection takes priority; if no pricebook is selected, the BOM primary
        /// target is used. With neither selected, the outputs are -1 and an empty name. The null
        /// checks cover combos that may not have been created.
        /// </summary>
        private void GetChangeControlSecondaryTarget(out int secondaryTargetID, out string secondaryTargetName)
        {
            secondaryTargetName = string.Empty;
            secondaryTargetID = -1;
            if (cbxPricebooks != null && cbxPricebooks.SelectedItem != null)
            {
                secondaryTargetName = (cbxPricebooks.SelectedItem as NameID).Name;
                secondaryTargetID = (cbxPricebooks.SelectedItem as NameID).ID;
            }
            else if (cbxPrimaryTarget != null && cbxPrimaryTarget.SelectedItem != null)
            {
                KeyValuePair<int, string> currentSelection = (KeyValuePair<int, string>)cbxPrimaryTarget.SelectedItem;
                secondaryTargetName = currentSelection.Value;
                secondaryTargetID = currentSelection.Key;
            }
        }

        /// <summary>
        /// Only deletes. The reload and the change-control record happen in
        /// rvRules_AfterDeleteRule.
        /// </summary>
        private void rvRules_DeleteRule(object sender, DeleteRuleArgs e)
        {
            try
            {
                Mouse.OverrideCursor = Input.Cursors.Wait;
                PKRuleViewUtility.DeleteRules(e.RuleIDs, _appObject.DataAccess);
            }
            finally
            {
                Mouse.OverrideCursor = null;
            }
        }
        
        /// <summary>
        /// SkipReload lets rvRules avoid a reload. The deletion is still logged with the current
        /// rule type and secondary target, and the search is rerun either way.
        /// </summary>
        private void rvRules_AfterDeleteRule(object sender, DeleteRuleArgs e)
        {
            if (!e.SkipReload)
            {
                try
                {
                    Mouse.OverrideCursor = Input.Cursors.Wait;
                    RefreshRuleList();
                }
                finally
                {
                    Mouse.OverrideCursor = null;
                }
            }
            //Get the rule type and secondary target
            SimpleRuleTypes ruleType = ((KeyValuePair<string, SimpleRuleTypes>)cbxRuleType.SelectedItem).Value;
            int secondaryTargetID;
            string secondaryTargetName;
            GetChangeControlSecondaryTarget(out secondaryTargetID, out secondaryTargetName);
            _appObject.ChangeControl.SaveRuleDeleted(e.RuleIDs, e.DeletedGroupIDs, ruleType, secondaryTargetID, secondaryTargetName);
            btnSearch_Click(null, null);
        }

        private void rvRules_EditRule(object sender, EditRuleArgs e)
        {
            EditRule(e.RuleID, e.ReadOnly);
        }

        //deal with the UI and the history form to view history
        private void rvRules_ViewHistory(int ruleID)
        {
            Mouse.OverrideCursor = Input.Cursors.Wait;
            using (FormChangeControlViewHistory form = new FormChangeControlViewHistory())
            {
                SimpleRuleTypes ruleType = ((KeyValuePair<string, SimpleRuleTypes>)cbxRuleType.SelectedItem).Value;
                ChangeControlObjectTypes type = _appObject.ChangeControl.GetChangeControlTypeFromRuleType(ruleType);
                form.Initialize(_appObject.AppIcon, _appObject.ChangeControl, type, ruleID, true);
                form.ShowDialog(GetDialogOwner());
            }
            Mouse.OverrideCursor = null;
        }

        /// <summary>
        /// Opens the details form for a group rvRules has just created (e.ID) and saves it on OK.
        /// Both locks are taken on the group itself. If either is refused, the form opens
        /// read-only. After the locks are released, the creation is logged and the group's name is
        /// copied into e.NewGroupName. The return value is true only when the dialog returned OK.
        /// </summary>
        private bool rvRules_EditNewGroup(NewGroupArgs e)
        {
            RuleDetailsForm oNewRuleDetailsDialog;
            bool success = false;
            bool readOnly = false;

            Lock oOrderLock = null;
            Lock oDetailLock = null;
            int secondaryTargetID;
            string secondaryTargetName;
            try
            {
                Mouse.OverrideCursor = Input.Cursors.Wait;
                oDetailLock = LockHelper.CreateDetailLockForSingleRule(_appObject.UserID, _appObject.UserName,
                    m_iRuleListID, e.ID);
                oOrderLock = LockHelper.CreateOrderLockForSingleGroup(_appObject.UserID, _appObject.UserName,
                    m_iRuleListID, e.ID);
                if (!oDetailLock.ProcessLock(_appObject.DataAccess, null, Strings.GroupLocked) ||
                    !oOrderLock.ProcessLock(_appObject.DataAccess, null,
                        Strings.OrderNewGroupLockedOpeningRuleFormReadonly))
                {
                    readOnly = true;
                }
                RuleDefinition ruleDef = _appObject.DataAccess.GetFullRule(e.ID, null);
                using (oNewRuleDetailsDialog = new RuleDetailsForm(readOnly, _appObject))
                {
                    oNewRuleDetailsDialog.SourceRuleDefinition = ruleDef;

                    Mouse.OverrideCursor = null;
                    if (oNewRuleDetailsDialog.ShowDialog(GetDialogOwner()) == System.Windows.Forms.DialogResult.OK)
                    {
                        success = true;

                        Mouse.OverrideCursor = Input.Cursors.Wait;
                        WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.SetRuleDescription(
                            oNewRuleDetailsDialog.SourceRuleDefinition,
                            new GenerateDescriptionsContextInformation(_appObject.DataAccess));
                        _appObject.DataAccess.SaveRule(oNewRuleDetailsDialog.SourceRuleDefinition);
                        RefreshRuleList();
                        btnSearch_Click(null, null);
                    }
                }
            }
            finally
            {
                Mouse.OverrideCursor = null;
                if (oOrderLock != null)
                {
                    oOrderLock.ProcessUnLock(_appObject.DataAccess);
                }
                if (oDetailLock != null)
                {
                    oDetailLock.ProcessUnLock(_appObject.DataAccess);
                }
            }
            // Runs after finally on every normal exit, so the creation record does not depend on
            // the dialog result.
            GetChangeControlSecondaryTarget(out secondaryTargetID, out secondaryTargetName);
            _appObject.ChangeControl.SaveRuleCreated(oNewRuleDetailsDialog.SourceRuleDefinition, secondaryTargetID, secondaryTargetName);
            e.NewGroupName = oNewRuleDetailsDialog.SourceRuleDefinition.GroupName;

            return success;
        }

        private void rvRules_AfterImportRules()
        {
            btnSearch_Click(null, null);
        }

        /// <summary>
        /// Packs the secondary target as (ID, name) for rvRules, which cannot reach the combos
        /// itself; this gives (-1, "") when nothing is selected.
        /// </summary>
        private KeyValuePair<int, string> GetSecondaryTargetInfo()
        {
            int secondaryTargetID;
            string secondaryTargetName;
            GetChangeControlSecondaryTarget(out secondaryTargetID, out secondaryTargetName);
            return new KeyValuePair<int, string>(secondaryTargetID, secondaryTargetName);
        }

        private void btnExpand_Click(object sender, RoutedEventArgs e)
        {
            (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection).ExpandAll();
        }

        private void btnCollapse_Click(object sender, RoutedEventArgs e)
        {
            (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection).CollapseAll();
        }

        private void btnSearch_Click(object sender, RoutedEventArgs e)
        {
            // The old results grid is removed first, so row 1 of grdMain never holds more than one
            // results grid.
            HideSearchResults();
            RunRuleSearch(txtSearch.Text);
        }

        /// <summary>
        /// When the text is non-empty, this builds a results panel in code and places it in row 1
        /// of grdMain. The panel is a ListView of matching nodes using copies of the tree's
        /// columns, a header text and a close button. The splitter is then shown and the saved row
        /// proportions restored. Empty text only hides the panel.
        /// </summary>
        private void RunRuleSearch(string SearchString)
        {
            if (SearchString.Length > 0)
            {
                List<ARuleNode> matchingRules = (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection).GetMatchingItems(txtSearch.Text);
                // Sorting uses the comparison defined by ARuleNode.
                matchingRules.Sort();

                ListView oLV = new ListView();
                GridView view = new GridView();
                //Add columns
                foreach (GridViewColumn gv_col in RuleView.GetColumnCollection(rvRules))
                {
                    string sHeader = gv_col.Header as string;
                    GridViewColumn col = new GridViewColumn();
                    col.Header = sHeader;
                    col.Width = gv_col.Width;
                    col.CellTemplate = gv_col.CellTemplate;
                    view.Columns.Add(col);
                }
                view.AllowsColumnReorder = false;
                oLV.VerticalAlignment = VerticalAlignment.Stretch;
                oLV.SelectionMode = SelectionMode.Single;
                oLV.View = view;
                // The left margin of 100 leaves room for the 100-wide header TextBlock placed in
                // the same grid cell.
                oLV.Margin = new Thickness(100, 0, 25, 0);
                oLV.ItemsSource = matchingRules;
                oLV.SelectionChanged += new SelectionChangedEventHandler(oLV_SelectionChanged);
                oLV.GotFocus += new RoutedEventHandler(oLV_GotFocus);
                oLV.ContextMenuOpening += new ContextMenuEventHandler(oLV_ContextMenuOpening);
                oLV.MouseDoubleClick += new System.Windows.Input.MouseButtonEventHandler(oLV_MouseDoubleClick);
                oLV.KeyDown += new Input.KeyEventHandler(oLV_KeyDown);

                oLV.SetValue(Canvas.HorizontalAlignmentProperty, HorizontalAlignment.Left);
                oLV.HorizontalAlignment = HorizontalAlignment.Stretch;

                // The ItemContainerStyle setter top-aligns each result row's content, so
                // multi-line cells line up at their tops.
                var style = new Style(typeof(ListView));
                var setter = new Setter(Control.VerticalContentAlignmentProperty, VerticalAlignment.Top);
                var style2 = new Style(typeof(ListViewItem));
                style2.Setters.Add(setter);
                var setter2 = new Setter(ItemsControl.ItemContainerStyleProperty, style2);
                style.Setters.Add(setter2);

                oLV.Style = style;

                Grid oGrid = new Grid();
                oGrid.Children.Add(oLV);

                TextBlock oTextBlock = new TextBlock();
                oTextBlock.Text = Strings.SearchResultsHeader;
                oTextBlock.FontSize = 16.00;
                oTextBlock.TextWrapping = TextWrapping.Wrap;
                oTextBlock.Width = 100;
                oTextBlock.VerticalAlignment = VerticalAlignment.Top;
                oTextBlock.HorizontalAlignment = HorizontalAlignment.Left;
                oGrid.Children.Add(oTextBlock);

                Button btnClose = new Button();
                btnClose.HorizontalAlignment = HorizontalAlignment.Right;
                btnClose.VerticalAlignment = VerticalAlignment.Top;
                var border = new Border();
                border.BorderThickness = new Thickness(2);
                // The close button's glyph is parsed from inline XAML: a Path of two crossing
                // strokes wrapped in a border.
                border.Child = (XamlReader.Load(new XmlTextReader(new StringReader("<Path xmlns=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation\" Stroke=\"Black\" StrokeThickness=\"2\" SnapsToDevicePixels=\"True\" Data=\"M 0,0 L 10,10 M 10,0 L 0,10\"/>"))) as System.Windows.Shapes.Path);
                btnClose.Content = border;
                
                btnClose.Click += new RoutedEventHandler(oBT_Click);
                oGrid.Children.Add(btnClose);

                // HideSearchResults finds this panel by its row index, so the panel must stay in
                // row 1.
                oGrid.SetValue(Grid.RowProperty, 1);
                grdMain.Children.Add(oGrid);

                // The proportions saved by the last hide are reapplied, and the minimum height
                // keeps the results row from being dragged shut.
                splitterResultsAndRules.Visibility = Visibility.Visible;
                rowDefinitionSearchResults.Height = new GridLength(m_dSearchResultsProportion, GridUnitType.Star);
                rowDefinitionRuleView.Height = new GridLength(m_dRuleViewProportion, GridUnitType.Star);
                rowDefinitionSearchResults.MinHeight = m_dSearchResultsMinHeight;
            }
            else
            {
                HideSearchResults();
            }
        }

        /// <summary>
        /// Edits the tree's selected rule, which oLV_SelectionChanged has already synced to the
        /// clicked result. Only double-clicks that originate on a TextBlock count, so clicks on
        /// empty parts of a row do nothing.
        /// </summary>
        private void oLV_MouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            RVPKRule selectedRule = rvRules.SelectedItem as RVPKRule;
            if (selectedRule != null)
            {
                if (e.OriginalSource is TextBlock)
                {
                    EditRule(selectedRule.ID, ReadOnly);
                }
            }
        }

        private void oLV_KeyDown(object sender, Input.KeyEventArgs e)
        {
            // Enter edits the tree's current selection, honouring the control's ReadOnly setting.
            if (e.Key == Input.Key.Return)
            {
                RVPKRule selectedRule = rvRules.SelectedItem as RVPKRule;
                if (selectedRule != null)
                {
                    EditRule(selectedRule.ID, ReadOnly);
                }
            }

        }

        /// <summary>
        /// A new menu with a single Edit item is built each time it opens, and the tree selection
        /// is moved to the result first. The selected node travels to mi_Click on the item through
        /// RuleView.ConetextMenuArgsProperty. With no selected result, no menu is attached.
        /// </summary>
        private void oLV_ContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
            var cm = new ContextMenu();
            cm.StaysOpen = true;
            var rule = (ARuleNode)((ListView) sender).SelectedItem;

            if (rule != null)
            {
                rvRules.SelectAndGoToRule(rule.ID, rule.IsGroup);
                var args = new ContextMenuCheckArgs();
                args.SelectedRules.Add(rule);

                var mi = new MenuItem();
                mi.Header = Strings.Edit;
                mi.SetValue(RuleView.ConetextMenuArgsProperty, args);
                mi.Click += new RoutedEventHandler(mi_Click);
                cm.Items.Add(mi);
                ((FrameworkElement)e.Source).ContextMenu = cm;
            }
        }

        void mi_Click(object sender, RoutedEventArgs e)
        {
            // Reads back the args stored on the menu item by oLV_ContextMenuOpening and edits the
            // first selected rule.
            var args = (ContextMenuCheckArgs)((FrameworkElement)sender).GetValue(RuleView.ConetextMenuArgsProperty);
            if (args.SelectedRules.Count > 0)
            {
                EditRule(args.SelectedRules[0].ID, ReadOnly);
            }
        }

        private void oBT_Click(object sender, RoutedEventArgs e)
        {
            // The search text is cleared, so later btnSearch_Click calls made after edits or
            // deletes only hide the results instead of bringing them back.
            txtSearch.Text = "";
            HideSearchResults();
        }

        /// <summary>
        /// Saves the row proportions only while the results row is visible (height above 0). If
        /// either saved value is 0 or less, it falls back to 0.25 and 0.75. It then collapses the
        /// splitter and row and removes the first child of grdMain in row 1. The loop breaks right
        /// after Remove, so the Children collection is not enumerated after it changes. The element
        /// is cast to Grid, so nothing but the results panel may sit in row 1.
        /// </summary>
        private void HideSearchResults()
        {
            if (rowDefinitionSearchResults.Height.Value > 0)
            {
                m_dSearchResultsProportion = rowDefinitionSearchResults.Height.Value;
                m_dRuleViewProportion = rowDefinitionRuleView.Height.Value;
                if (m_dSearchResultsProportion <= 0 || m_dRuleViewProportion <= 0)
                {
                    m_dSearchResultsProportion = 0.25;
                    m_dRuleViewProportion = 0.75;
                }
            }
            splitterResultsAndRules.Visibility = Visibility.Collapsed;
            rowDefinitionSearchResults.Height = new GridLength(0, GridUnitType.Star);
            rowDefinitionSearchResults.MinHeight = 0;
            foreach (UIElement element in grdMain.Children)
            {
                if ((int)element.GetValue(Grid.RowProperty) == 1)
                {
                    Grid tempGrid = element as Grid;
                    tempGrid.Children.Clear();
                    grdMain.Children.Remove(element);
                    break;
                }
            }
        }

        /// <summary>
        /// Keeps the tree in step with the results list: each new selection scrolls the tree to
        /// that node.
        /// </summary>
        private void oLV_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            var added = e.AddedItems;

            if (added.Count > 0 && added[0] is ARuleNode)
            {
                ARuleNode oSelectedNode = (ARuleNode)added[0];
                rvRules.SelectAndGoToRule(oSelectedNode.ID, oSelectedNode.IsGroup);           
            }
        }

        /// <summary>
        /// Refocusing the list re-syncs the tree to the still-selected result, even when the
        /// selection itself has not changed.
        /// </summary>
        private void oLV_GotFocus(object sender, RoutedEventArgs e)
        {
            if (sender is ListView)
            {
                ListView oLV = (ListView)sender;
                if (oLV.SelectedItem != null && oLV.SelectedItem is ARuleNode)
                {
                    ARuleNode oSelectedNode = (ARuleNode)oLV.SelectedItem;
                    rvRules.SelectAndGoToRule(oSelectedNode.ID, oSelectedNode.IsGroup);
                }
            }
        }

        /// <summary>
        /// Points the shared collection at a rule type and sets up the matching toolbars. Pricing
        /// types get a pricebook, drawing parametrics get a parametric, BOM types get a primary
        /// target, and other types get no extra filter. Non-pricing branches set PricebookID to -2
        /// and detach the pricebook handler. Every branch ends with a reload and hides the search
        /// results.
        /// </summary>
        public void SetRuleType(SimpleRuleTypes ruleType)
        {
            RVPKRuleCollection items = (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection);
            items.PrimaryRuleTypeID = (int)ruleType;

            if (RuleDefinition.IsPricingRule(ruleType))
            {
                tlbPricing.Visibility = Visibility.Visible;
                cbxPrimaryTarget.Visibility = Visibility.Collapsed;
                NameIDList oPB_Names = _appObject.DataAccess.GetPriceBookNames();
                // With no pricebooks, the list cannot be scoped, so PricebookID becomes -2 and the
                // whole control turns read-only.
                if (oPB_Names.Count == 0)
                {
                    cbxPricebooks.ItemsSource = oPB_Names;
                    items.PricebookID = -2;
                    ReadOnly = true;
                }
                else
                {                  
                    // The preferred pricebook is InitialPriceBookID during start-up, or otherwise
                    // the current selection; -1 means there is no preference.
                    int iPBID = -1;
                    if (!FinishedInitialization)
                    {
                        iPBID = InitialPriceBookID;
                    }
                    else if (cbxPricebooks.SelectedItem != null)
                    {
                        iPBID = (int)cbxPricebooks.SelectedValue;
                    }
                    // The handler is detached while the items are replaced and reselected, so
                    // these changes do not each trigger a reload; it is reattached once
                    // PricebookID is set.
                    cbxPricebooks.SelectionChanged -= cbxPricebooks_SelectionChanged;
                    cbxPricebooks.ItemsSource = oPB_Names;
                    // Defaults to the first pricebook and switches only if the preferred ID is
                    // present. For example, with books [3, 8], a preference of 8 selects 8, while
                    // a preference of 9 stays on 3.
                    cbxPricebooks.SelectedIndex = 0;
                    if (iPBID != -1)
                    {
                        foreach (NameID item in cbxPricebooks.Items)
                        {
                            if (item.ID == iPBID)
                            {
                                cbxPricebooks.SelectedValue = iPBID;
                                break;
                            }
                        }
                    }
                    items.PricebookID = (int)cbxPricebooks.SelectedValue;
                    cbxPricebooks.SelectionChanged += cbxPricebooks_SelectionChanged;
                }
                tlbParametric.Visibility = Visibility.Collapsed;
            }
            else if (ruleType == SimpleRuleTypes.DrawingParametric)
            {
                items.PricebookID = -2;
                tlbParametric.Visibility = Visibility.Visible;
                tlbTypeSelection.Visibility = Visibility.Collapsed;
                tlbPricing.Visibility = Visibility.Collapsed;
                cbxPrimaryTarget.Visibility = Visibility.Collapsed;
                cbxPricebooks.SelectionChanged -= cbxPricebooks_SelectionChanged;

                // Selecting the first parametric raises cbxParametric_SelectionChanged and the
                // CurrentParametricID setter. If the index was already 0, no change event fires
                // and the current parametric is kept.
                if (cbxParametric.Items.Count > 0)
                {
                    cbxParametric.SelectedIndex = 0;
                }
            }
            else if (BOMHelperFunctions.IsBOMSimpleRuleType(ruleType))
            {
                items.PricebookID = -2;
                tlbParametric.Visibility = Visibility.Collapsed;
                tlbTypeSelection.Visibility = Visibility.Visible;
                tlbPricing.Visibility = Visibility.Collapsed;
                cbxPrimaryTarget.Visibility = Visibility.Visible;
                cbxPricebooks.SelectionChanged -= cbxPricebooks_SelectionChanged;

                KeyValuePair<string, string>[] targets;
                // The category comes from the combo's selected item, not from the ruleType
                // argument, so the two are expected to agree.
                BOMRuleCategories category = BOMHelperFunctions.GetBOMRuleCategory(((KeyValuePair<string, SimpleRuleTypes>)cbxRuleType.SelectedItem).Value);
                switch (category)
                {
                    case BOMRuleCategories.Assembly:
                        targets = _appObject.DataAccess.GetBOMAssemblyNames();
                        break;
                    case BOMRuleCategories.AssmInstr:
                    case BOMRuleCategories.ProductBOMSubcomponent:
                        targets = _appObject.DataAccess.GetBOMAssemblyInstructions();
                        break;
                    case BOMRuleCategories.Part:
                    case BOMRuleCategories.ProductSubcomponent:
                    case BOMRuleCategories.Nodal:
                    case BOMRuleCategories.ProductNodal:
                        targets = _appObject.DataAccess.GetBOMPartNames();
                        break;
                    case BOMRuleCategories.PartInstr:
                    case BOMRuleCategories.ProductNodalInstr:
                        targets = _appObject.DataAccess.GetBOMPartInstructions();
                        break;
                    case BOMRuleCategories.Routing:
                        targets = _appObject.DataAccess.GetBOMRoutingCodeNames();
                        break;
                    // A BOM category with no target list here throws, so a new BOM category must
                    // be added both here and in UpdateRuleDefaults.
                    default:
                        throw new NotImplementedException("Unrecognized BOM rule type ");
                }

                cbxPrimaryTarget.Items.Clear();
                foreach (KeyValuePair<string, string> kvPair in targets)
                {
                    // Each pair is flipped into (ID, name), with the ID parsed from the string
                    // value. A non-numeric value throws FormatException. DisplayMemberPath "Value"
                    // shows the name.
                    var target = new KeyValuePair<int, string>(int.Parse(kvPair.Value), kvPair.Key);

                    cbxPrimaryTarget.Items.Add(target);
                    cbxPrimaryTarget.DisplayMemberPath = "Value";
                }

                // Selecting the first target raises cbxPrimaryTarget_SelectionChanged, which sets
                // PrimaryTargetID on the collection before the reload at the end of this method.
                if (cbxPrimaryTarget.Items.Count > 0) cbxPrimaryTarget.SelectedIndex = 0;
            }
            else
            {
                items.PricebookID = -2;
                tlbPricing.Visibility = Visibility.Collapsed;
                tlbParametric.Visibility = Visibility.Collapsed;
                cbxPrimaryTarget.Visibility = Visibility.Collapsed;
                cbxPricebooks.SelectionChanged -= cbxPricebooks_SelectionChanged;
            }
            RefreshRuleList();
            HideSearchResults();
        }

        private void cbxRuleType_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Assumes the event reports an added item, which holds when a rule type is selected,
            // not when the selection is cleared.
            SetRuleType(((KeyValuePair<string, SimpleRuleTypes>)e.AddedItems[0]).Value);
            if (RuleTypeChanged != null)
            {
                RuleTypeChanged();
            }
        }

        private void cbxPrimaryTarget_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (e.AddedItems.Count > 0)
            {
                RVPKRuleCollection items = (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection);
                // While PrimaryTargetID is still -2, the ID is stored without a reload; the
                // caller, SetRuleType, reloads at its end. Any later target change reloads
                // immediately.
                if (items.PrimaryTargetID == -2)
                {
                    items.PrimaryTargetID = ((KeyValuePair<int, string>) e.AddedItems[0]).Key;                    
                }
                else
                {
                    items.PrimaryTargetID = ((KeyValuePair<int, string>) e.AddedItems[0]).Key;
                    RefreshRuleList();
                }
            }
            HideSearchResults();
        }

        private void cbxPricebooks_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection).PricebookID =
                ((NameID)e.AddedItems[0]).ID;
            RefreshRuleList();
            HideSearchResults();
        }

        /// <summary>
        /// Fills type-specific defaults into a new rule according to the type selected in
        /// cbxRuleType, then validates the rule. BOM types get an action by category and the
        /// selected primary target. Limitation and display-override types get an empty target
        /// question, with a question type for overrides. Pricing types get the selected pricebook
        /// and an adder of 1.0. Drawing types get the first available parametric or parameter.
        /// </summary>
        public void UpdateRuleDefaults(RuleDefinition SourceRuleDef)
        {
            SimpleRuleTypes ruleType = ((KeyValuePair<string, SimpleRuleTypes>)cbxRuleType.SelectedItem).Value;
            if (BOMHelperFunctions.IsBOMSimpleRuleType(ruleType))
            {
                BOMRuleCategories category = BOMHelperFunctions.GetBOMRuleCategory(ruleType);
                switch (category)
                {
                    case BOMRuleCategories.Assembly:
                    case BOMRuleCategories.AssmInstr:
                    case BOMRuleCategories.Part:
                    case BOMRuleCategories.PartInstr:
                    case BOMRuleCategories.Routing:
                        // The first BOM switch sets the action: DiscardAnswer for the plain
                        // categories and SetValueWithTransform_100 for the product, subcomponent
                        // and nodal categories.
                        SourceRuleDef.ActionInformation.Action = SRActions.DiscardAnswer;
                        break;
                    case BOMRuleCategories.ProductBOMSubcomponent:
                    case BOMRuleCategories.ProductSubcomponent:
                    case BOMRuleCategories.Nodal:
                    case BOMRuleCategories.ProductNodalInstr:
                    case BOMRuleCategories.ProductNodal:
                        SourceRuleDef.ActionInformation.Action = SRActions.SetValueWithTransform_100;
                        break;
                }

                BOMRuleAction ruleAction = SourceRuleDef.ActionInformation as BOMRuleAction;
                // Unboxing the selected target requires a primary target to be selected; a null
                // SelectedItem throws here.
                KeyValuePair<int, string> target = (KeyValuePair<int, string>) cbxPrimaryTarget.SelectedItem;
                // The category is the same value computed above; the second switch stores the
                // target under the ID field and object that match the category.
                category = BOMHelperFunctions.GetBOMRuleCategory(ruleType);
                switch (category)
                {
                    case BOMRuleCategories.Assembly:
                        ruleAction.TargetAssemblyID = target.Key;
                        ruleAction.TargetAssembly = new BOMAssembly(target.Key, target.Value);
                        break;
                    case BOMRuleCategories.AssmInstr:
                    case BOMRuleCategories.ProductBOMSubcomponent:
                        ruleAction.TargetAssmInstrID = target.Key;
                        ruleAction.TargetAssmInstr = new BOMInstruction(target.Key, target.Value);
                        break;
                    case BOMRuleCategories.Part:
                    case BOMRuleCategories.ProductSubcomponent:
                    case BOMRuleCategories.Nodal:
                    case BOMRuleCategories.ProductNodal:
                        ruleAction.TargetPartID = target.Key;
                        ruleAction.TargetPart = new BOMPart(target.Key, target.Value);
                        break;
                    case BOMRuleCategories.PartInstr:
                    case BOMRuleCategories.ProductNodalInstr:
                        ruleAction.TargetPartInstrID = target.Key;
                        ruleAction.TargetPartInstr = new BOMInstruction(target.Key, target.Value);
                        break;
                    case BOMRuleCategories.Routing:
                        ruleAction.TargetRoutingCodeID = target.Key;
                        ruleAction.TargetRoutingCode = new BOMRoutingCode(target.Key, target.Value);
                        break;
                }
            }
            else if (LimitationRuleHelper.IsLimitationRule(ruleType))
            {
                SourceRuleDef.ActionInformation.TargetQuestion = new SimpleRuleQuestion();
            }
            else if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(ruleType))
            {
                SourceRuleDef.ActionInformation.Action = SRActions.SetValueWithTransform_100;
                SourceRuleDef.ActionInformation.TargetQuestion = new SimpleRuleQuestion();
                switch (ruleType)
                {
                    case SimpleRuleTypes.Short_Label_Answer_Display_Override:
                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.Dropdown;
                        break;
                    case SimpleRuleTypes.Long_Label_Answer_Display_Override:
                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.Display_Only_List;
                        break;
                    case SimpleRuleTypes.Sort_Order_Answer_Display_Override:
                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.Integer_Default_Box;
                        break;
                    case SimpleRuleTypes.Instructions_Answer_Display_Override:
                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.Default_Box;
                        break;
                }
            }
            else
            {
                switch (ruleType)
                {
                    case SimpleRuleTypes.QuestionFiltering:
                    case SimpleRuleTypes.QnAFiltering:
                    case SimpleRuleTypes.ComponentVersionFiltering:
                        SourceRuleDef.ActionInformation.Action = SRActions.DiscardAnswer;
                        break;
                    case SimpleRuleTypes.PatternFiltering:
                        SourceRuleDef.ActionInformation.TargetQuestion = new SimpleRuleQuestion();
                        SourceRuleDef.ActionInformation.Action = SRActions.DiscardAnswer;
                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.Default_Box;
                        break;
                    case SimpleRuleTypes.Adders:
                        // The pricebook's first price modifier, if there is one, becomes the
                        // default target. An empty list leaves the target unset, and the pricebook
                        // and adder are still filled.
                        PriceModList prices = _appObject.DataAccess.GetPricingModifiersLimitedInfo((int) cbxPricebooks.SelectedValue);
                        if (prices.Count > 0)
                        {
                            ((PricingRuleAction) SourceRuleDef.ActionInformation).TargetPriceModID = prices[0].ID;
                            ((PricingRuleAction)SourceRuleDef.ActionInformation).TargetPriceMod = prices[0];
                        }
                        ((PricingRuleAction)SourceRuleDef.ActionInformation).PriceBookID = (int) cbxPricebooks.SelectedValue;
                        SourceRuleDef.PriceBookID = (int) cbxPricebooks.SelectedValue;
                        SourceRuleDef.ActionInformation.Action = SRActions.SetValueWithTransform_100;
                        ((PricingRuleAction) SourceRuleDef.ActionInformation).Adder = 1.0d;
                        break;
                    case SimpleRuleTypes.Multipliers:
                        ((PricingRuleAction)SourceRuleDef.ActionInformation).PriceBookID = (int) cbxPricebooks.SelectedValue;
                        SourceRuleDef.PriceBookID = (int) cbxPricebooks.SelectedValue;
                        SourceRuleDef.ActionInformation.Action = SRActions.SetValueWithTransform_100;
                        ((PricingRuleAction)SourceRuleDef.ActionInformation).Adder = 1.0d;
                        break;
                    case SimpleRuleTypes.QuestionDefaulting:
                        SourceRuleDef.ActionInformation.TargetQuestion = new SimpleRuleQuestion();
                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.Default_Box;
                        break;
                    case SimpleRuleTypes.NFRC:
                    case SimpleRuleTypes.QuestionDefaultingOption:
                    case SimpleRuleTypes.QuestionFilteringOption:
                    case SimpleRuleTypes.ComponentVersionFilteringOption:
                        SourceRuleDef.ActionInformation.Action = SRActions.SetValueWithTransform_100;
                        SourceRuleDef.ActionInformation.TargetQuestion = new SimpleRuleQuestion();
                        break;
                    case SimpleRuleTypes.GrillePatternDefaulting:
                        SourceRuleDef.ActionInformation.TargetQuestion = new SimpleRuleQuestion();
                        SourceRuleDef.ActionInformation.TargetQuestion.Type = SimpleRuleQuestionTypes.Grille_Pattern_Default;
                        break;
                    case SimpleRuleTypes.SwitchDrawingParametric:
                        // Uses the first parametric name returned and loads it in full. With none,
                        // the action keeps its blank-rule state.
                        NameID parametricDrawing = _appObject.DataAccess.GetDrawingParametricNames().FirstOrDefault();
                        if (parametricDrawing == null)
                        {
                            break;
                        }
                        ((SetParametricDrawingRuleAction)SourceRuleDef.ActionInformation).DrawingParametric = _appObject.DataAccess.GetDrawingParametric(parametricDrawing.ID);
                        break;
                    case SimpleRuleTypes.DrawingParametric:
                        SourceRuleDef.ActionInformation.Action = SRActions.SetValueWithTransform_100;
                        // The new rule is tied to the parametric chosen in cbxParametric; its
                        // first parameter becomes the default target when the parametric has any.
                        SourceRuleDef.ParametricID = CurrentParametricID;
                        var parameters = _appObject.DataAccess.GetDrawingParametric(CurrentParametricID).Parameters.ToArray();
                        if (parameters.Length == 0)
                            break;
                        ((SetParameterValueDrawingRuleAction) SourceRuleDef.ActionInformation).DrawingParameter = parameters[0];
                        break;
                }
            }
            
            var oValidationHelper =
                new WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.RuleValidationDataAccessWrapper(
                    _appObject.DataAccess);
            // Validation runs on the filled-in defaults, so the details form opens with the new
            // rule's validation state already computed.
            WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.ValidateRule(SourceRuleDef, oValidationHelper);
        }


        /// <summary>
        /// Collects all of the rules in the rule set and then gets checks their current descriptions against the database's
        /// automatically generated descriptions, which will be available for printing later
        /// </summary>
        /// <param name="sender">Parent control</param>
        /// <param name="e">Event info</param>
        private void btnGenerateDescriptions_Click(object sender, RoutedEventArgs e)
        {
            // A rule list ID of 0 or less means no list is loaded, so there is nothing to check.
            if (m_iRuleListID <= 0)
                return;

            try
            {
                // The report name is built from the rule type text plus each filter that is not
                // -2. For example, type "Adders" with pricebook 4 and parametric -2 gives "Check
                // Rule Descriptions Adders PriceBookID 4.csv".
                string outputFilePath = "Check Rule Descriptions " + cbxRuleType.Text;
                int currentPricebookID = (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection).PricebookID;

                if (currentPricebookID != -2)
                {
                    outputFilePath += " PriceBookID " + currentPricebookID;
                }

                if (CurrentParametricID != -2)
                {
                    outputFilePath += " ParametricID " + CurrentParametricID;
                }
                outputFilePath += ".csv";

                int i = 0;
                // Removes every character not allowed in a file name. After a removal at i, the
                // next search restarts at the same i, so adjacent invalid characters are all
                // caught.
                while ((i = outputFilePath.IndexOfAny(System.IO.Path.GetInvalidFileNameChars(), i)) >= 0)
                    outputFilePath = outputFilePath.Remove(i, 1);

                outputFilePath = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, outputFilePath);
                try
                {
                    // Writing the header also checks that the file can be created. On failure, the
                    // user chooses between stopping and continuing with no report file
                    // (OutputFilePath null).
                    File.WriteAllText(outputFilePath,
                        "Rule ID, Rule Order, Old Description, New Description, Errors" + Environment.NewLine);
                }
                catch (Exception ex1)
                {
                    if (MessageBox.Show(
                        string.Format(Strings.FailedToRecreateFileAndWarningDetail, outputFilePath, ex1.Message),
                        Strings.CheckDescriptions, MessageBoxButton.YesNo, MessageBoxImage.None, MessageBoxResult.No) !=
                        MessageBoxResult.Yes)
                    {
                        return;
                    }
                    outputFilePath = null;
                }

                CheckDescriptionsArgs oParams = new CheckDescriptionsArgs();
                oParams.OutputFilePath = outputFilePath;
                this.Opacity = 0.5;
                // The whole rule list is locked for the check and the possible save. If the lock
                // is refused, neither runs.
                var oOrderLock = LockHelper.CreateRuleListLock(_appObject.UserID, _appObject.UserName, m_iRuleListID);
                if (oOrderLock.ProcessLock(_appObject.DataAccess, null, Strings.CannotLockRuleList))
                {
                    // The first worker, GenerateDescriptions, fills oParams.RulesChanged with
                    // rules whose stored description differs from the generated one, writing
                    // report lines when a path is set.
                    var pdiag = new ProgressDialog();
                    pdiag.DialogText = Strings.CheckingDescriptions;
                    var dwh = new DoWorkEventHandler(GenerateDescriptions);
                    pdiag.RunInDialogMode = true;
                    pdiag.DialogModeArgument = oParams;
                    pdiag.DialogModeWorkHandler = dwh;
                    pdiag.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                    pdiag.ShowDialog();
                    bool bSaveDescriptions = false;
                    if (pdiag.Error != null)
                    {
                        MessageBox.Show(string.Format(Strings.ErrorOccurred, pdiag.Error), Strings.CheckDescriptions,
                            MessageBoxButton.OK, MessageBoxImage.Error);
                    }
                    else if (oParams.RulesChanged.Count == 0)
                    {
                        MessageBox.Show(Strings.NoRuleOutOfDateDescription, Strings.CheckDescriptions,
                            MessageBoxButton.OK, MessageBoxImage.None);
                        // With nothing out of date, the report holds only its header and is
                        // deleted, with any failure ignored.
                        if (oParams.OutputFilePath != null)
                        {
                            try
                            {
                                System.IO.File.Delete(oParams.OutputFilePath);
                            }
                            catch { }
                        }
                    }
                    else
                    {
                        string sMsg = string.Empty;
                        var messageButtons = MessageBoxButton.OK;
                        // Only an editable control gets Yes/No buttons. In read-only mode the box
                        // has only OK, so the comparison with Yes is false and nothing is saved.
                        if (!this.ReadOnly)
                        {
                            messageButtons = MessageBoxButton.YesNo;
                            if (!string.IsNullOrEmpty(oParams.OutputFilePath))
                            {
                                sMsg = string.Format(Strings.RulesFoundIsOutofDateIsNotReadOnlyHasFilePath,
                                    oParams.RulesChanged.Count, oParams.OutputFilePath);
                            }
                            else
                            {
                                sMsg = string.Format(Strings.RulesFoundIsOutofDateIsNotReadOnlyHasNoFilePath,
                                    oParams.RulesChanged.Count);
                            }
                        }
                        else
                        {
                            if (!string.IsNullOrEmpty(oParams.OutputFilePath))
                            {
                                sMsg = string.Format(Strings.RulesFoundIsOutofDateIsReadOnlyHasFilePath,
                                    oParams.RulesChanged.Count, oParams.OutputFilePath);
                            }
                            else
                            {
                                sMsg = string.Format(Strings.RulesFoundOutOfDateDescriptions,
                                    oParams.RulesChanged.Count);
                            }
                        }
                        bSaveDescriptions = MessageBoxResult.Yes ==
                                            MessageBox.Show(sMsg, Strings.CheckDescriptions, messageButtons,
                                                MessageBoxImage.None, MessageBoxResult.No);
                    }

                    // The second worker saves the collected RulesChanged through the same oParams
                    // instance, which is then reloaded into the tree.
                    if (bSaveDescriptions)
                    {
                        bSaveDescriptions = true;
                        pdiag = new ProgressDialog();
                        pdiag.DialogText = Strings.SavingDescriptions;
                        dwh = new DoWorkEventHandler(SaveDescriptions);
                        pdiag.RunInDialogMode = true;
                        pdiag.DialogModeArgument = oParams;
                        pdiag.DialogModeWorkHandler = dwh;
                        pdiag.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                        pdiag.ShowDialog();
                    }
                    if (bSaveDescriptions)
                    {
                        RefreshRuleList();
                        rvRules.ScrollFirstSelectedItemIntoView();
                        btnSearch_Click(null, null);
                    }
                }
                oOrderLock.ProcessUnLock(_appObject.DataAccess);
            }
            finally
            {
                this.Opacity = 1;
            }
        }


        /// <summary>
        /// Runs on the ProgressDialog's worker thread. The pricebook and the selected rule type are
        /// UI state, so they are read through a blocking Dispatcher.Invoke before the rules are
        /// fetched. Progress is reported at start+5 and start+100, with the 90 in between added
        /// silently. With ProgressStartValue left at 0, that is 5 and then 100.
        /// </summary>
        private void GenerateDescriptions(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker oWorker = ((BackgroundWorker)sender);
            CheckDescriptionsArgs oParams = (CheckDescriptionsArgs)e.Argument;
            int iProgressValue = oParams.ProgressStartValue;
            double iPiece = 5;

            oWorker.ReportProgress(iProgressValue += (int)iPiece, Strings.CheckingDescriptionsLoadingRuleDetails);
            int iPBID = -1;
            KeyValuePair<string, SimpleRuleTypes> oRuleTypeKVP = new KeyValuePair<string, SimpleRuleTypes>();
            this.Dispatcher.Invoke(DispatcherPriority.Normal,
                (Action)(() =>
                {
                    iPBID = (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection).PricebookID;
                    oRuleTypeKVP = (KeyValuePair<string, SimpleRuleTypes>)cbxRuleType.SelectedItem;
                }));

            var oRuleDefs = _appObject.DataAccess.GetFullRules(oRuleTypeKVP.Value, iPBID, CurrentParametricID, null);
            iProgressValue += 90;
            
            PKRuleViewUtility.GenerateDescriptions(oRuleDefs, oWorker, oParams.OutputFilePath, oParams.RulesChanged, _appObject.DataAccess);
            oWorker.ReportProgress(iProgressValue += (int)iPiece, Strings.CheckingDescriptionsComplete);
        }

        /// <summary>
        /// Uses the same progress steps as GenerateDescriptions (start+5, then start+100) around
        /// the save of the rules collected by the check.
        /// </summary>
        private void SaveDescriptions(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker oWorker = ((BackgroundWorker)sender);
            CheckDescriptionsArgs oParams = (CheckDescriptionsArgs)e.Argument;
            int iProgressValue = oParams.ProgressStartValue;
            double iPiece = 5;

            oWorker.ReportProgress(iProgressValue += (int)iPiece, Strings.SavingDescriptions);
            iProgressValue += 90;
            PKRuleViewUtility.SaveDescriptions(oParams.RulesChanged, oWorker, _appObject.DataAccess);
            oWorker.ReportProgress(iProgressValue += (int)iPiece, Strings.SavingDescriptionsComplete);
        }

        private void btnAddRule_Click(object sender, RoutedEventArgs e)
        {
            NewRuleArgs oArgs = new NewRuleArgs();
            // A button-started rule is added at the end of the top level (group -1) of the current
            // list, and the list is reloaded afterwards.
            oArgs.RefreshRulesAfterCreation = true;
            RVPKRuleCollection oPPRuleView = RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection;

            oArgs.DesiredOrder = _appObject.DataAccess.GetNextAvailableRuleOrderForGroup(-1, m_iRuleListID);

            rvRules_NewRule(rvRules, oArgs);
            // rvRules_NewRule sets ID only after a save, and -2 is treated here as no rule
            // created. Otherwise the new rule is selected and scrolled into view.
            if (oArgs.ID != -2)
            {
                oPPRuleView.SelectItem(oArgs.ID, false);
                rvRules.ScrollFirstSelectedItemIntoView();
            }
        }

        private void btnImport_Click(object sender, RoutedEventArgs e)
        {
            // build up the data on selected rules.
            RuleImportWindow window = new RuleImportWindow();
            var selectedRules = rvRules.GetSelectedRulesOnly();
            bool aRuleIsSelected = selectedRules.Count != 0;
            // Tells the window whether a rule is selected and whether the selection is exactly one
            // non-group rule. InsertNew and ReplaceSingleSelected index selectedRules[0], so the
            // window must offer them only when a rule is selected.
            bool theSelectedRuleIsASingleRule = selectedRules.Count == 1 && selectedRules[0].IsGroup == false;
            window.Initialize(aRuleIsSelected, theSelectedRuleIsASingleRule);

            // Show modally.
            window.Owner = System.Windows.Window.GetWindow(this);
            // Centred on the owning WPF window when there is one, otherwise on screen.
            window.WindowStartupLocation = window.Owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            bool? result = window.ShowDialog();
            if (result == true)
            {
                // Handle the new rule(s) if import data given and user clicked okay.
                switch (window.ChosenAction)
                {
                    case RuleImportWindow.RuleImportActions.AddNew:
                        rvRules.ImportNewRules(window.ChosenFilePaths, null);
                        break;
                    case RuleImportWindow.RuleImportActions.InsertNew:
                        rvRules.ImportNewRules(window.ChosenFilePaths, selectedRules[0]);
                        break;
                    case RuleImportWindow.RuleImportActions.ReplaceSingleSelected:
                        rvRules.ImportReplaceRule(window.ChosenFilePath, selectedRules[0]);
                        break;
                    case RuleImportWindow.RuleImportActions.ReplaceMultipleByID:
                        rvRules.ImportReplaceRulesByID(window.ChosenFilePaths);
                        break;
                }
            }
        }

        private void btnCheckErrors_Click(object sender, RoutedEventArgs e)
        {
            if (m_iRuleListID <= 0)
                return;
            try
            {
                this.Opacity = 0.5;
                var progressDialog = new ProgressDialog();
                progressDialog.Owner = System.Windows.Window.GetWindow(this);
                progressDialog.DialogText = Strings.CheckingForErrors;
                DoWorkEventHandler dwh = CheckForAndSetErrors;
                progressDialog.RunInDialogMode = true;
                // The argument is the starting progress value that CheckForAndSetErrors unboxes as
                // int.
                progressDialog.DialogModeArgument = 0;
                progressDialog.DialogModeWorkHandler = dwh;
                progressDialog.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                progressDialog.ShowDialog();
                if (progressDialog.Error != null)
                {
                    MessageBox.Show(string.Format(Strings.ErrorOccurred, progressDialog.Error),
                        Strings.RuleBuilderTitle, MessageBoxButton.OK, MessageBoxImage.Error);
                }
            }
            finally
            {
                this.Opacity = 1;
            }
        }

        /// <summary>
        /// Integer halving of the remaining progress: starting at 0 gives a chunk of 50, so
        /// progress reads 50 and then 100. All loading and validation runs inside Dispatcher.Invoke
        /// on the UI thread, because it reads the combo and the collection; the worker thread only
        /// reports progress. The selected rule is restored after the error marks are applied, and
        /// the search is rerun.
        /// </summary>
        private void CheckForAndSetErrors(object sender, DoWorkEventArgs e)
        {
            var worker = (BackgroundWorker)sender;
            var iProgress = (int)e.Argument;
            double iChunk = (100 - iProgress) / 2;
            worker.ReportProgress(iProgress += (int)iChunk, Strings.CheckingForErrors);

            this.Dispatcher.Invoke(DispatcherPriority.Normal, (Action)(() =>
                {
                    var items = (RuleView.GetRuleCollection(rvRules) as RVPKRuleCollection);
                    int iSelectedRuleID = items.GetSelectedRuleID();
                    int iPBID = items.PricebookID;
                    var allRules = _appObject.DataAccess.GetFullRules(((KeyValuePair<string, SimpleRuleTypes>)cbxRuleType.SelectedItem).Value, iPBID, CurrentParametricID, null);

                    var oValidationHelper = 
                        new WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.RuleValidationDataAccessWrapper(_appObject.DataAccess);
                    foreach (RuleDefinition rd in allRules)
                    {
                        WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.ValidateRule(rd, oValidationHelper);
                    }                    
                    
                    // Replaces the bad-rule list with every invalid or warning-bearing rule,
                    // including nested sub-rules; EditRule later prunes it as rules are saved.
                    m_oBadRuleIDs = GetRuleIDsWithErrors(allRules, oValidationHelper);
                    items.SetErrorsInCurrentRules(m_oBadRuleIDs);
                    // The selection is restored only when there was one, with -2 treated as no
                    // selection.
                    if (iSelectedRuleID != -2)
                    {
                        items.SelectItem(iSelectedRuleID, false);
                    }
                    rvRules.ScrollFirstSelectedItemIntoView();
                    btnSearch_Click(null, null);
                }));
            worker.ReportProgress(iProgress += (int)iChunk, Strings.CheckingForErrorsComplete);
            this.Dispatcher.Invoke(DispatcherPriority.Normal, (Action)( () =>
                {
                    // Reports the count from the list just built.
                    DisplayHostMessage(string.Format(Strings.ErrorsFound, m_oBadRuleIDs.Count), false);
                }));
        }

        public void DisplayHostMessage(string Message, bool CloseWindow)
        {
            // The control's Tag may hold the hosting form. When it does, messages go to that
            // form's error display, which can also close it. Otherwise a plain message box is used
            // and CloseWindow has no effect.
            FormRuleViewHost oRuleViewHost = this.Tag as FormRuleViewHost;

            if (oRuleViewHost != null)
            {
                oRuleViewHost.DisplayError(Message, CloseWindow);
            }
            else
            {
                MessageBox.Show(Message, Strings.RuleBuilderTitle, MessageBoxButton.OK);
            }
        }

        /// <summary>
        /// WinForms dialogs need an IWin32Window owner. This is the Form held in Tag, or else the
        /// handle of the WPF window containing the control, wrapped. It is null when the control is
        /// in no window.
        /// </summary>
        private System.Windows.Forms.IWin32Window GetDialogOwner()
        {
            System.Windows.Forms.Form owner = this.Tag as System.Windows.Forms.Form;
            if (owner != null)
            {
                return owner;
            }
            else
            {
                System.Windows.Window hostWindow = System.Windows.Window.GetWindow(this);
                if (hostWindow == null)
                {
                    return null;
                }
                else
                {
                    System.Windows.Interop.WindowInteropHelper oHostWinInterop =
                        new System.Windows.Interop.WindowInteropHelper(hostWindow);
                    return new WinFormsWindowHandleWrapper(oHostWinInterop.Handle);
                }
            }
        }

        private void txtSearch_KeyDown(object sender, Input.KeyEventArgs e)
        {
            if (e.Key == Input.Key.Return || e.Key == Input.Key.Return)
                btnSearch_Click(null, null);
        }
        
        private void btnRefresh_Click(object sender, RoutedEventArgs e)
        {
            RefreshRuleList();
            rvRules.ScrollFirstSelectedItemIntoView();
        }

        private void RefreshRuleList()
        {
            // Reloads through the base collection using the filters already set on it. The rule
            // list ID can differ per filter, so it is re-read and given to both this control and
            // rvRules.
            ARuleCollection oCollection = RuleView.GetRuleCollection(rvRules);
            oCollection.LoadRulesAndGroupsFromDB();
            m_iRuleListID = oCollection.RuleListID;
            rvRules.RuleListID = m_iRuleListID;
        }

        #region Utility Functions
        /// <summary>
        /// Walks rules and their SubRules depth-first and collects the ID of every rule that is
        /// invalid or has warnings; the || short-circuit adds each rule at most once. For example,
        /// a valid group 10 with an invalid child 11 gives [11].
        /// </summary>
        private List<int> GetRuleIDsWithErrors(RuleDefinitionList ruleList,
            WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.RuleValidationDataAccessWrapper dataAccess)
        {
            List<int> badRules = new List<int>();
            foreach (RuleDefinition rd in ruleList)
            {
                string[] oValidationMsgs;
                if (!WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.IsRuleValid(rd, out oValidationMsgs,
                    dataAccess) || WeltaRiaEditor.TemplatesLogicCore.CoreRoutines.RuleHasWarnings(rd))
                {
                    badRules.Add(rd.RuleID);
                }
                if (rd.SubRules.Count > 0)
                {
                    badRules.AddRange(GetRuleIDsWithErrors(rd.SubRules, dataAccess));
                }
            }

            return badRules;
        }

        #endregion

        #region Dispose

        /// <summary>
        /// Detaches the rvRules callbacks, then breaks the node tree apart: child lists are cleared
        /// and parent links nulled, after which the grouped list is cleared and the attached
        /// collection removed. rvRules is set to null last, so handlers that use rvRules must not
        /// run after Dispose.
        /// </summary>
        public void Dispose()
        {
            if (rvRules != null)
            {
                rvRules.EditRule = null;
                rvRules.DeleteRule = null;
                rvRules.AfterDeleteRule = null;
                rvRules.NewRule = null;
                rvRules.CopyRule = null;
                rvRules.AfterCopyRule = null;
                rvRules.EditNewGroup = null;
                rvRules.GetSecondaryTargetInfo = null;
                rvRules.AfterImportRules = null;

                ARuleCollection oRuleCollection = rvRules.GetValue(RuleView.RuleCollectionSourceProperty) as ARuleCollection;
                if (oRuleCollection != null)
                {
                    if (oRuleCollection.GroupedRules != null)
                    {
                        UnlinkChildRules(oRuleCollection.GroupedRules);
                        oRuleCollection.GroupedRules.Clear();
                    }
                    oRuleCollection.GroupedRules = null;
                    rvRules.ClearValue(RuleView.RuleCollectionSourceProperty);
                }
                rvRules = null;
            }
        }

        /// <summary>
        /// Unlinks every top-level node and, through the per-node overload, each node's
        /// descendants.
        /// </summary>
        private void UnlinkChildRules(IEnumerable<ARuleNode> children)
        {
            if (children != null)
            {
                foreach (ARuleNode child in children)
                {
                    UnlinkChildRules(child);
                }
            }
        }

        /// <summary>
        /// Recurses into the children before clearing this node's list, so descendants are unlinked
        /// while they can still be reached.
        /// </summary>
        private void UnlinkChildRules(ARuleNode rule)
        {
            if (rule != null)
            {
                foreach (ARuleNode child in rule.ChildRules)
                {
                    UnlinkChildRules(child);
                }
                rule.ChildRules.Clear();
                rule.NodeParent = null;
            }
        }

        #endregion

        private void cbxParametric_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Only a newly added item counts; clearing the selection leaves CurrentParametricID
            // unchanged. The setter reloads the list when the ID differs.
            if (e.AddedItems.Count > 0)
            {
                CurrentParametricID = ((NameID)e.AddedItems[0]).ID;
            }
        }

        /// <summary>
        /// One instance is shared by the check worker and the save worker. RulesChanged is filled
        /// by the first and consumed by the second, and a null OutputFilePath means no report is
        /// written. ProgressStartValue is never assigned, so it stays 0.
        /// </summary>
        private class CheckDescriptionsArgs
        {
            public int ProgressStartValue;
            public string OutputFilePath;
            public RuleDefinitionList RulesChanged = new RuleDefinitionList();
        }
    }
}
