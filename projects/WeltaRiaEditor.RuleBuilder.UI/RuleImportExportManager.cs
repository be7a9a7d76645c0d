/*
 * Copies rules between the editor's rule list and PKRules XML, which is held in a file or on the
 * clipboard. Export gathers the selected nodes and all their descendants, locks them, reloads and
 * validates each rule from the database, and writes every public member through the
 * PropertyOrField reflection wrapper, writing support records by name rather than by database ID.
 * Import parses the XML into RuleDefinition objects, turns names back into IDs through the lazily
 * filled caches of RuleImportExportDataAccess, and regenerates descriptions. It then either
 * overwrites matching rules or saves the rules as new ones, records change control, releases locks
 * and reloads the tree. Work that must run on the UI thread goes through UIDispatcher, progress
 * and cancellation use the optional BackgroundWorker, and each public operation releases its locks
 * in a finally block.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Threading;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using System.Collections;
using System.Reflection;
using System.Globalization;
using TormeVex;
using WeltaRiaEditor.TemplatesLogicCore;
using WeltaRiaEditor.TemplatesLogicCore.Technology;

using Strings = WeltaRiaEditor.RuleBuilder.UI.Strings;
using PKToolsBusinessLogicStrings = WeltaRiaEditor.PKToolsBusinessLogic.Strings;
using WeltaRiaEditor.Data;
using System.Windows.Input;
using System.Xml.Schema;

#endregion

namespace WeltaRiaEditor.RuleBuilder.UI
{
    /// <summary>
    /// Implements the functionality related to importing and exporting rules.
    /// </summary>
    public class RuleImportExportManager
    {
        #region Members & Properties

        /// <summary>
        /// Reference to the top level rule collection.
        /// </summary>
        private ARuleCollection AllRuleNodes
        {
            // The UI-side rule tree. Import looks up matching nodes in it with GetItem, reloads it
            // from the database after saving, moves new rules into place in it and selects the
            // imported items; the reload and the moves are dispatched to the UI thread.
            get;
            set;
        }

        /// <summary>
        /// Rule list ID of the rules.
        /// </summary>
        private int RuleListID
        {
            // Scopes every lock and the data access wrapper; LoadExportedRules refuses any import
            // while this is zero or below, because the rule list has not been created yet.
            get;
            set;
        }

        /// <summary>
        /// Used to record the details about the rules import.
        /// </summary>
        private PKChangeControl ChangeControl
        {
            // Used only inside FireChangeControl, on the UI thread, to record which exported rule
            // IDs were saved as which database rule IDs.
            get;
            set;
        }

        /// <summary>
        /// Guid for the user currently logged in.
        /// </summary>
        private Guid UserID
        {
            // The user ID and name are copied into each order lock and details lock that
            // AcquireLocks creates.
            get;
            set;
        }

        /// <summary>
        /// Name of the user currently logged in.
        /// </summary>
        private string UserName
        {
            get;
            set;
        }

        /// <summary>
        /// Locks.
        /// </summary>
        private List<Lock> Locks
        {
            // Every lock acquired during the current operation. ReleaseAllLocks removes each entry
            // that unlocks, so any entry that fails to unlock stays here for the next release
            // attempt.
            get;
            set;
        }

        /// <summary>
        /// Data access wrapper.
        /// </summary>
        private RuleImportExportDataAccess DataAccess
        {
            // Wraps the editor data access for this rule list and caches the list details and name
            // lookups for the lifetime of this manager.
            get;
            set;
        }

        /// <summary>
        /// Reference to worker thread (if this is used by a background thread)
        /// </summary>
        private BackgroundWorker BackgroundWorker
        {
            // Null unless SetWorker was called; in that case IsCanceled always returns false and
            // no progress is reported.
            get;
            set;
        }

        /// <summary>
        /// Dispatcher for the UI thread.
        /// </summary>
        private Dispatcher UIDispatcher
        {
            // Clipboard access, tree reloads, rule moves and change-control recording all run
            // through Invoke on this dispatcher, which blocks the calling thread until the
            // delegate finishes.
            get;
            set;
        }

        /// <summary>
        /// A brand new rule.
        /// </summary>
        private RuleDefinition DefaultRule
        {
            // A blank rule of the list's rule type that serves as the baseline for default
            // comparisons. Export skips members whose values equal this rule's values, and import
            // uses it when interpreting empty strings; SetDefaultRule rebuilds it before every
            // load or write.
            get;
            set;
        }

        /// <summary>
        /// A brand new simple rule.
        /// </summary>
        private SimpleRule DefaultCondition
        {
            // The baseline condition, with default condition types, used for the same default
            // comparisons on conditions and on their ConditionTypes.
            get;
            set;
        }

        /// <summary>
        /// A brand new simple rule question.
        /// </summary>
        private SimpleRuleQuestion DefaultQuestion
        {
            // The baseline question used for default comparisons when writing and reading
            // SimpleRuleQuestion elements.
            get;
            set;
        }

        #endregion

        #region Initialization

        /// <summary>
        /// Constructor.
        /// </summary>
        public RuleImportExportManager(ARuleCollection rules, int ruleListID, PKChangeControl changeControl, Guid userID, string userName, IEditorDataAccess dataAccess, Dispatcher dispatcher)
        {
            // Only references are stored here; rule list details and support records are loaded
            // lazily by the data access wrapper on first use.
            AllRuleNodes = rules;
            RuleListID = ruleListID;
            ChangeControl = changeControl;
            UserID = userID;
            UserName = userName;
            UIDispatcher = dispatcher;
            // Starts empty; AcquireLocks adds to it and ReleaseAllLocks drains it.
            Locks = new List<Lock>();
            DataAccess = new RuleImportExportDataAccess(dataAccess, ruleListID);
        }

        /// <summary>
        /// Sets the background worker that is executing actions on this object.
        /// </summary>
        /// <param name="worker"></param>
        public void SetWorker(BackgroundWorker worker)
        {
            // Must be called before the work starts on the worker thread, otherwise cancellation
            // is never seen and progress is not reported. ReportProgress throws when the worker
            // does not have WorkerReportsProgress enabled.
            BackgroundWorker = worker;
        }

        #endregion

        #region Utility functions

        /// <summary>
        /// Checks if the background worker has been cancelled.
        /// </summary>
        /// <returns></returns>
        private bool IsCanceled()
        {
            // Returns true only when a worker is attached and cancellation has been requested;
            // callers poll this between units of work and then return or break, and each caller
            // decides how much finished work to keep.
            if (BackgroundWorker != null && BackgroundWorker.CancellationPending)
                return true;
            return false;
        }

        /// <summary>
        /// ProgressCounter, ProgressMax and ProgressStageLabel hold the state of the current stage;
        /// StartProgressStage resets them, and IncreaseProgress turns them into a percentage.
        /// </summary>
        private int ProgressCounter { get; set; }

        private int ProgressMax { get; set; }

        private string ProgressStageLabel { get; set; }

        private void StartProgressStage(String stageLabel, int max)
        {
            // Each stage restarts from zero, so percentages are per stage, not for the whole
            // operation; the worker receives 0 together with the new label right away.
            ProgressCounter = 0;
            ProgressMax = max;
            ProgressStageLabel = stageLabel;

            if (BackgroundWorker != null)
                BackgroundWorker.ReportProgress(0, ProgressStageLabel);
        }

        private void IncreaseProgress()
        {
            // The counter grows on every call, even when no worker is attached, so the stage state
            // stays consistent.
            ProgressCounter += 1;

            if (BackgroundWorker != null)
            {
                int progress = 0;

                // The counter is clamped to 0..100 before any division. For example, 3 of 8 gives
                // 300 / 8 = 37 with integer division. A max of 0 takes the 100 branch on the first
                // call, so there is never a division by zero, and extra increments beyond the max
                // also report 100.
                if (ProgressCounter <= 0)
                    progress = 0;
                else if (ProgressCounter >= ProgressMax)
                    progress = 100;
                else
                    progress = (ProgressCounter * 100) / ProgressMax;

                BackgroundWorker.ReportProgress(progress, ProgressStageLabel);
            }
        }

        /// <summary>
        /// Determines whether or not import/export is implemented for a non-BOM RuleViewType.
        /// </summary>
        /// <param name="ruleViewType"></param>
        /// <returns></returns>
        public static bool IsImplemented(ZALDETIARuleViewTypes ruleViewType)
        {
            // Whitelist used by the UI; any view type not listed returns false, so import and
            // export are offered only for these views.
            switch (ruleViewType)
            {
                case ZALDETIARuleViewTypes.AccuratePricing:
                case ZALDETIARuleViewTypes.AccessoryPricing:
                case ZALDETIARuleViewTypes.BarPricing:
                case ZALDETIARuleViewTypes.ExtensibleMullPricing:
                case ZALDETIARuleViewTypes.GlassPricing:
                case ZALDETIARuleViewTypes.GrillePricing:
                case ZALDETIARuleViewTypes.LinealPricing:
                case ZALDETIARuleViewTypes.ScreenPricing:
                case ZALDETIARuleViewTypes.SubUnitPricing:
                case ZALDETIARuleViewTypes.UnitPricing:
                case ZALDETIARuleViewTypes.WindowCalc:
                case ZALDETIARuleViewTypes.QuickWindowDetails:
                case ZALDETIARuleViewTypes.QuickWindowProperties:
                case ZALDETIARuleViewTypes.WindowDrawing:
                case ZALDETIARuleViewTypes.PMI_Rules_BOM:
                case ZALDETIARuleViewTypes.EntryDoor_BOM:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Determines whether or not import/export is implemented for a SimpleRuleType.
        /// </summary>
        /// <param name="ruleType"></param>
        /// <returns></returns>
        private static bool IsImplemented(SimpleRuleTypes ruleType)
        {
            // Whitelist of rule types accepted in a PKRules RuleType attribute and checked against
            // the first exported node. Adding a type here also requires that its action subclass
            // be handled in SaveReplacedImportedRule and GetNewRuleForCurrentList, which throw for
            // unknown subclasses.
            switch (ruleType)
            {
                case SimpleRuleTypes.AccuratePricing:
                case SimpleRuleTypes.AccessoryPricing:
                case SimpleRuleTypes.BarPricing:
                case SimpleRuleTypes.ExtensibleMullPricing:
                case SimpleRuleTypes.GlassPricing:
                case SimpleRuleTypes.GrillePricing:
                case SimpleRuleTypes.LinealPricing:
                case SimpleRuleTypes.ScreenPricing:
                case SimpleRuleTypes.SubUnitPricing:
                case SimpleRuleTypes.UnitPrice:
                case SimpleRuleTypes.WindowCalc:

                case SimpleRuleTypes.QuickWindowDetails:
                case SimpleRuleTypes.QuickWindowProperties:

                case SimpleRuleTypes.WindowDrawing:
                case SimpleRuleTypes.WindowDrawingParametric:
                case SimpleRuleTypes.WindowDrawingParameters:

                case SimpleRuleTypes.PMIRulesCabinet:
                case SimpleRuleTypes.PMIRulesDrawerAssembly:
                case SimpleRuleTypes.PMIRulesDrawerBox:
                case SimpleRuleTypes.PMIRulesDrawerFronts:
                case SimpleRuleTypes.PMIRulesFaceFrame:
                case SimpleRuleTypes.PMIRulesFinishEnd:
                case SimpleRuleTypes.PMIRulesGlassDoor:
                case SimpleRuleTypes.PMIRulesMFG:
                case SimpleRuleTypes.PMIRulesShelf:
                case SimpleRuleTypes.PMIRulesToeKick:
                case SimpleRuleTypes.PMIRulesCabinetDoor:
                case SimpleRuleTypes.PMIRulesCabinetPanel:
                case SimpleRuleTypes.PMIRulesOpenings:

                case SimpleRuleTypes.EntryDoorBuildOut:
                case SimpleRuleTypes.EntryDoorCylinderViewing:
                case SimpleRuleTypes.EntryDoorDeadbolt:
                case SimpleRuleTypes.EntryDoorHinge:
                case SimpleRuleTypes.EntryDoorSetColor:
                case SimpleRuleTypes.EntryDoorThreshold:
                case SimpleRuleTypes.EntryDoorLite:
                case SimpleRuleTypes.EntryDoorPanel:
                case SimpleRuleTypes.EntryDoorInsultation:
                case SimpleRuleTypes.EntryDoorCTLImpact:
                case SimpleRuleTypes.EntryDoorInnerMetal:
                case SimpleRuleTypes.EntryDoorExtrudedSteel:
                case SimpleRuleTypes.EntryDoorTempGuard:
                case SimpleRuleTypes.EntryDoorHardware:
                case SimpleRuleTypes.EntryDoorKick:
                case SimpleRuleTypes.EntryDoorMullion:
                case SimpleRuleTypes.EntryDoorAutoCalcs:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Determines whether or not the user is allowed to use the functions provided by this class.
        /// </summary>
        /// <param name="userID"></param>
        /// <returns></returns>
        public static bool UserMayImportExport(Guid userID)
        {
            // Returns true for every user ID; the argument is not consulted.
            return true;
        }

        #endregion

        #region Export

        /// <summary>
        /// Exports the nodes.
        /// </summary>
        /// <param name="nodes"></param>
        /// <param name="filePath">File to save. If null, the resulting string is placed in the clipboard.</param>
        /// <returns></returns>
        public string ExportRules(List<ARuleNode> nodes, string filePath)
        {
            // Returns null on success or on cancellation, and a localized message on a handled
            // failure. The nodes list must be non-empty, because its first element decides the
            // rule type checked for the whole export.
            try
            {
                // Only allow exporting of the current Type implemented for this
                // rule type (for non BOM OR rulelist type for bom.)
                if (!IsImplemented(nodes[0].RuleType))
                {
                    // An unsupported rule type is reported as a message, but a type that differs
                    // from the rule list's type throws, and the finally block still releases
                    // locks.
                    return string.Format(Strings.ExportRuleNotImplemented,
                        nodes[0].RuleType.GetLocalizedName(PKToolsBusinessLogicStrings.ResourceManager));
                }
                else if (nodes[0].RuleType != DataAccess.GetListRuleType())
                {
                    throw new InvalidOperationException("Rule type mismatch between the nodes to export and the rule list.");
                }

                // Analyze all rules and subrules for export.
                Stack<ARuleNode> nodesToLoad = new Stack<ARuleNode>(nodes);
                List<ARuleNode> allNodes = new List<ARuleNode>();
                while (nodesToLoad.Count > 0)
                {
                    ARuleNode node = nodesToLoad.Pop();
                    allNodes.Add(node);
                    foreach (ARuleNode child in node.ChildRules)
                    {
                        nodesToLoad.Push(child);
                    }
                }

                // We lock all rules that we are exporting.
                StartProgressStage(TemplatesLogicCore.Strings.AcquiringLocks, allNodes.Count);
                // Each node gets an order lock on its parent group (reused for siblings) and a
                // details lock on itself. An early return on failure still releases whatever was
                // already acquired, through the finally block.
                foreach (ARuleNode node in allNodes)
                {
                    string failureMsg;
                    failureMsg = AcquireLocks(node, false, true);
                    if (failureMsg != null)
                        return failureMsg;

                    // The cancel check comes after the progress tick, so the bar reflects every
                    // lock taken before stopping.
                    IncreaseProgress();
                    if (IsCanceled())
                        return null;
                }

                // Perform the actual export.
                StartProgressStage(TemplatesLogicCore.Strings.GeneratingXml, allNodes.Count);
                if (filePath == null)
                {
                    // No export filename passed in, so put the output in the Windows clipboard buffer.
                    StringBuilder sb = new StringBuilder();
                    // Only the top-level nodes are passed on; WriteRuleXML recurses into
                    // ChildRules itself, so allNodes is used only for locking and progress.
                    using (XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings()))
                    {
                        try
                        {
                            WriteRulesXML(writer, nodes);
                        }
                        catch (Exception ex)
                        {
                            // Validation errors and unsupported members make WriteRuleXML throw;
                            // here they become the returned message and nothing is put on the
                            // clipboard.
                            return string.Format(Strings.ExportRulesFailed, ex.Message);
                        }
                    }

                    // Cancelling after generation discards the XML instead of placing a possibly
                    // truncated document on the clipboard.
                    if (IsCanceled())
                        return null;

                    try
                    {
                        // The clipboard is set through the UI dispatcher. After an
                        // ExternalException the same text is set once more, and a second failure
                        // propagates to the catch blocks below.
                        UIDispatcher.Invoke(new Action<string>(xml =>
                            {
                                try
                                {
                                    System.Windows.Clipboard.SetText(xml);
                                }
                                catch (System.Runtime.InteropServices.ExternalException)
                                {
                                    System.Windows.Clipboard.SetText(xml);
                                }
                            }),
                            new object[] { sb.ToString() });
                    }
                    catch (System.Reflection.TargetInvocationException ex)
                    {
                        // A TargetInvocationException is unwrapped so that the returned message
                        // shows the clipboard error rather than the wrapper's text.
                        return string.Format(Strings.ExportRulesFailed, ex.InnerException.Message);
                    }
                    catch (Exception ex)
                    {
                        return string.Format(Strings.ExportRulesFailed, ex.Message);
                    }
                }
                else
                {
                    // Export to a file...

                    try
                    {
                        // Create the directory if it doesn't exist yet. 
                        // Apparently the .NET framework does not automatically create the directory path if it doesn't exist.
                        string dir = Path.GetDirectoryName(filePath);
                        if (!string.IsNullOrEmpty(dir) && !Directory.Exists(dir))
                            Directory.CreateDirectory(dir);

                        // The using block closes the file before the cancel check, which lets
                        // File.Delete remove it.
                        using (XmlWriter writer = XmlWriter.Create(filePath, XmlSettingHelper.GetSettings()))
                        {
                            WriteRulesXML(writer, nodes);
                        }

                        if (IsCanceled())
                        {
                            // A cancelled export removes the file it just wrote, because
                            // WriteRulesXML may have stopped after only part of the rules.
                            File.Delete(filePath);
                            return null;
                        }
                    }
                    catch (Exception ex)
                    {
                        return string.Format(Strings.ExportRulesFailed, ex.Message);
                    }
                }

                return null;
            }
            finally
            {
                // Runs on every exit path, including exceptions and early returns, so no lock
                // outlives the call.
                ReleaseAllLocks();
            }
        }

        /// <summary>
        /// Gets the default file name for the export target based on the nodes being exported.
        /// </summary>
        /// <param name="nodes"></param>
        /// <returns></returns>
        public static string GetDefaultExportFileName(List<ARuleNode> nodes)
        {
            string format;
            // One of four formats is chosen, by whether the first node is a group and by whether
            // more than one node was selected. The list must not be empty.
            if (nodes[0].IsGroup)
            {
                if (nodes.Count == 1)
                    format = Strings.RuleExportDefaultFileNameSingleGroup;
                else
                    format = Strings.RuleExportDefaultFileNameMultipleGroup;
            }
            else
            {
                if (nodes.Count == 1)
                    format = Strings.RuleExportDefaultFileNameSingleRule;
                else
                    format = Strings.RuleExportDefaultFileNameMultipleRule;
            }

            // Filename in the format {FirstRuleIDSelected}+{#OfChildRulesSelected}

            format = string.Format(format, nodes[0].ID, nodes.Count - 1);

            return format;
        }

        #endregion

        #region Import

        /// <summary>
        /// Imports the specified files into the current rule list, replacing existing rules or
        /// creating new ones in the list depending on whatever IDs the XML rules might request.
        /// </summary>
        /// <param name="filePaths"></param>
        public string ImportReplaceRulesByID(string[] filePaths)
        {
            // The order matters: files are loaded and checked before any lock is taken, and every
            // lock is held before the first save, so a missing rule or a lock conflict aborts the
            // import with nothing written.
            try
            {
                string failureMsg = null;

                // Step 1: Load and validate the import files.
                RuleDefinitionList importedRules = LoadExportedRules(filePaths, out failureMsg);
                if (failureMsg != null)
                    return failureMsg;

                if (IsCanceled())
                    return null;

                // Step 2: Get locks and match up exported rules to database rules.
                HashSet<int> ruleIDs = new HashSet<int>();
                // The flattened list includes subrules, so each rule at any depth must match an
                // existing rule.
                RuleDefinitionList flattened = importedRules.GetFlatList(false);
                List<ARuleNode> databaseRuleNodes = new List<ARuleNode>(flattened.Count);
                StartProgressStage(TemplatesLogicCore.Strings.AcquiringLocks, flattened.Count);
                foreach (RuleDefinition r in flattened)
                {
                    if (!ruleIDs.Add(r.RuleID))
                    {
                        return string.Format(Strings.AddRuleDuplicateFound, r.RuleID);
                    }

                    // The match uses both the ID and the group flag against the current tree;
                    // there is no fallback to creating a rule when no match exists.
                    ARuleNode node = AllRuleNodes.GetItem(r.RuleID, r.IsGroup);
                    if (node == null)
                    {
                        return string.Format(Strings.RuleIdNotFound, r.RuleID);
                    }
                    // Kept parallel to flattened, so that index i pairs each imported rule with
                    // its database node in the save loop.
                    databaseRuleNodes.Add(node);

                    // Groups are rejected, whether the XML marks the rule as a group or the
                    // matching tree node is one, so this path can only overwrite plain rules.
                    if (r.IsGroup || node.IsGroup)
                    {
                        return string.Format(Strings.RuleCannotBeImportedAsItIsAGroup, r.RuleID);
                    }

                    // Sibling rules share one order lock, through AlreadyHasLock, and each rule
                    // adds its own details lock.
                    failureMsg = AcquireLocks(node, false, false);
                    if (failureMsg != null)
                        return failureMsg;

                    if (IsCanceled())
                        return null;

                    IncreaseProgress();
                }

                // Step 3: Save updated rules.
                StartProgressStage(Strings.SavingUpdatedRules, flattened.Count);
                // Maps each exported rule ID to the database rule ID it was saved as; an entry is
                // added only after a successful save, and both change control and the cancel
                // message rely on that.
                Dictionary<int, int> exportedIDToImportedID = new Dictionary<int, int>();
                for (int i = 0; i < flattened.Count; i++)
                {
                    try
                    {
                        // A failure stops the loop, but earlier saves are already committed. The
                        // failure message is kept and the method still records change control and
                        // reloads the tree, so the partially applied import appears in history.
                        SaveReplacedImportedRule(flattened[i], databaseRuleNodes[i], exportedIDToImportedID);

                        IncreaseProgress();
                        if (IsCanceled())
                            break;
                    }
                    catch (Exception ex)
                    {
                        failureMsg = string.Format(Strings.SaveRuleEncounteredError, ex.Message);
                        break;
                    }
                }

                // Step 4: Record change control events and clean up lock on UI.

                FireChangeControl(exportedIDToImportedID, false, true);

                ReleaseAllLocks();   // So the next load off the database doesn't show as locked.

                // Step 5: Reload rules and select the imported items.

                ReloadRuleNodesFromDB();

                // For a replace by ID the imported IDs equal the matched database IDs, so they can
                // be selected in the reloaded tree.
                SelectRules(importedRules);

                // Step 6: Ensure there is a failure message if the task was interrupted.

                HandleCancelAfterSave(ref failureMsg, exportedIDToImportedID);

                return failureMsg;
            }
            finally
            {
                ReleaseAllLocks();   // This should be a no-op in most cases.
            }
        }

        /// <summary>
        /// Imports and replaces a rule in the current rule list.
        /// </summary>
        /// <param name="filePath"></param>
        /// <param name="ruleToReplace"></param>
        public string ImportReplaceRule(string filePath, ARuleNode ruleToReplace)
        {
            // The single target is already known, so its locks are taken before the file is read,
            // the opposite order to ImportReplaceRulesByID. A null filePath reads the XML from the
            // clipboard instead.
            try
            {
                string failureMsg = null;

                // Step 1: Get locks.
                StartProgressStage(TemplatesLogicCore.Strings.AcquiringLocks, 1);
                failureMsg = AcquireLocks(ruleToReplace, false, false);
                if (failureMsg != null)
                    return failureMsg;

                // Only one lock stage tick is needed, because only one target rule is locked.
                IncreaseProgress();
                if (IsCanceled())
                    return null;

                // Step 2: Load and validate the import file.
                RuleDefinitionList importedRules = LoadExportedRules(filePath != null ? new string[] { filePath } : null, out failureMsg);
                if (failureMsg != null)
                    return failureMsg;

                if (IsCanceled())
                    return null;

                // Only the top-level count is checked; a non-group rule with subrules was already
                // rejected while loading.
                if (importedRules.Count != 1)
                {
                    return Strings.ReplaceRuleFailedasXmlContainsMultipleRules;
                }
                else if (importedRules[0].IsGroup)
                {
                    return Strings.ReplaceRuleFailedasXmlContainsGroup;
                }

                // Step 3: Save the updated rule.
                StartProgressStage(Strings.SavingUpdatedRule, 1);
                Dictionary<int, int> exportedIDToImportedID = new Dictionary<int, int>();
                try
                {
                    // The exported rule ID is ignored; the target's ID, parent and order are
                    // copied onto the imported rule, so the replaced rule keeps its place.
                    SaveReplacedImportedRule(importedRules[0], ruleToReplace, exportedIDToImportedID);
                    IncreaseProgress();
                }
                catch (Exception ex)
                {
                    // An error is captured instead of returned, so that the finishing steps still
                    // run; with nothing saved, the map is empty and FireChangeControl records
                    // nothing.
                    failureMsg = string.Format(Strings.SaveRuleEncounteredError, ex.Message);
                }

                // Step 4: Record change control events and clean up lock on UI.

                FireChangeControl(exportedIDToImportedID, false, false);

                ReleaseAllLocks();   // So the next load off the database doesn't show as locked.

                // Step 5: Reload rules.

                ReloadRuleNodesFromDB();

                // Step 6: Ensure there is a failure message if the task was interrupted.

                HandleCancelAfterSave(ref failureMsg, exportedIDToImportedID);

                return failureMsg;
            }
            finally
            {
                ReleaseAllLocks();   // This should be a no-op in most cases.
            }
        }

        /// <summary>
        /// Imports rules as new rules into the current rule list.
        /// </summary>
        /// <param name="filePaths"></param>
        /// <param name="insertionPoint"></param>
        public string ImportNewRules(string[] filePaths, ARuleNode insertionPoint)
        {
            try
            {
                string failureMsg = null;

                // Step 1: Get locks.
                StartProgressStage(TemplatesLogicCore.Strings.AcquiringLocks, 1);
                // Only the order lock of the insertion point's parent group is taken, or of the
                // root when the insertion point is null, because new rules change that group's
                // ordering but not an existing rule's details.
                failureMsg = AcquireLocks(insertionPoint, true, false); // don't lock the insertion point rule details because we want to import a sub-rule.
                if (failureMsg != null)
                    return failureMsg;

                if (IsCanceled())
                    return null;

                IncreaseProgress();

                // Step 2: Load and validate the import file.
                RuleDefinitionList importedRules = LoadExportedRules(filePaths, out failureMsg);
                if (failureMsg != null)
                    return failureMsg;

                if (IsCanceled())
                    return null;

                // Step 3: Save the updated rule.
                int idToUse;
                int ruleOrderToUse;
                // The new rules go into the insertion point's parent group. For example, an
                // insertion point at Order 3 gives a target order of 4.
                if (insertionPoint != null)
                {
                    idToUse = insertionPoint.ParentGroupID;
                    ruleOrderToUse = insertionPoint.Order + 1; // Insertion point is in terms of visuals, so add one for backend sorting.
                }
                else
                {
                    // Without an insertion point the rules go to the root, and a target order of 0
                    // later turns off the move step.
                    idToUse = -1;
                    ruleOrderToUse = 0;
                }

                // The maximum counts subrules, because SaveNewImportedRules ticks once for each
                // saved rule at every depth.
                StartProgressStage(Strings.SavingUpdatedRules, importedRules.GetFlatList(false).Count);
                Dictionary<int, int> exportedIDToImportedID = new Dictionary<int, int>();
                try
                {
                    // Each save assigns a new database ID, so the map translates exported IDs into
                    // new IDs and the rule objects now carry the new IDs.
                    SaveNewImportedRules(importedRules, idToUse, exportedIDToImportedID);
                }
                catch (Exception ex)
                {
                    failureMsg = string.Format(Strings.SaveRuleEncounteredError, ex.Message);
                }

                // Runs even after a save error, so that the rules saved before the error are still
                // recorded.
                FireChangeControl(exportedIDToImportedID, true, false);

                // Step 4: Perform move into insertion point (the database may have placed the imported rule somewhere else).

                if (failureMsg == null
                    && !IsCanceled()
                    && insertionPoint != null 
                    && ruleOrderToUse > 0 
                    && importedRules[0].RuleOrder != ruleOrderToUse)
                {
                    StartProgressStage(Strings.MovingRulesToInsertionPoint, importedRules.Count);
                    // Each top-level rule is moved on its own, to consecutive orders; for example,
                    // three rules with a target of 4 land at 4, 5 and 6.
                    int orderNext = ruleOrderToUse;
                    foreach (RuleDefinition rule in importedRules)
                    {
                        ItemsMovedArgs args = new ItemsMovedArgs();
                        args.DestinationGroupID = insertionPoint.ParentGroupID;
                        // The rule being moved carries its new database ID; the destination is
                        // given by the group ID and an Order on a placeholder rule whose ID is -1.
                        args.RulesMoving.Add(new RVPKRule() { ID = rule.RuleID, RuleType = rule.RuleType });
                        args.DestinationRule = new RVPKRule() { ID = -1, RuleType = rule.RuleType, Order = orderNext };

                        // The move handler belongs to the UI-side collection, so it runs on the UI
                        // thread, with Invoke waiting for each move before the next starts.
                        UIDispatcher.Invoke(new Action(() =>
                            {
                                AllRuleNodes.RuleView_ItemsMoved(this, args);
                            }));
                        orderNext += 1;

                        IncreaseProgress();
                    }
                }

                // Step 5: Clean up lock on UI.

                ReleaseAllLocks();   // So the next load off the database doesn't show as locked.

                // Step 6: Reload rules and select the imported items.

                ReloadRuleNodesFromDB();

                // Selection is attempted only when every save succeeded, because the IDs come from
                // the saved objects.
                if (failureMsg == null)
                {
                    SelectRules(importedRules);
                }

                // Step 7: Ensure there is a failure message if the task was interrupted.

                HandleCancelAfterSave(ref failureMsg, exportedIDToImportedID);

                return failureMsg;
            }
            finally
            {
                ReleaseAllLocks();   // This should be a no-op in most cases.
            }
        }

        /// <summary>
        /// Checks if the specified object is one of the known subclasses of ActionInformation.
        /// This function must be maintained when a new subclass is added.
        /// </summary>
        /// <param name="action"></param>
        /// <returns></returns>
        private bool IsActionSubclass(ActionInformation action)
        {
            // Returns true for any non-null action whose runtime type derives from
            // ActionInformation, without listing the subclasses; the callers do the per-subclass
            // dispatch and throw for subclasses they do not recognise.
            return action != null && action.GetType() != typeof(ActionInformation);
        }

        /// <summary>
        /// Sets the default rule, default condition, and default question.
        /// </summary>
        private void SetDefaultRule()
        {
            // The baseline comes from the list's rule type, so DefaultRule.ActionInformation has
            // the action subclass used by that list and shares its members with the actions being
            // read or written.
            DefaultRule = RuleDefinition.ReturnNewBlankRule(DataAccess.GetListRuleType());
            DefaultCondition = new SimpleRule();
            DefaultCondition.ConditionTypes = SimpleRuleConditionDesignations.GetDefault();
            DefaultQuestion = new SimpleRuleQuestion();
        }

        /// <summary>
        /// Returns the top-level rules, each with its subrules, or null when failureMessage is set
        /// or the work was cancelled. A null filePaths reads the XML from the clipboard instead of
        /// from files.
        /// </summary>
        private RuleDefinitionList LoadExportedRules(string[] filePaths, out string failureMessage)
        {
            failureMessage = null;

            if (RuleListID <= 0)
            {
                failureMessage = Strings.CurrentRuleListNotCreatedYet;
                return null;
            }

            // Pre-load all support records.

            SetDefaultRule();

            // Load exported XMLs into business layer rule info.
            // Just validation at this point.

            RuleDefinitionList allRules;
            try
            {
                if (filePaths != null)
                {
                    allRules = new RuleDefinitionList();
                    foreach (string filePath in filePaths)
                    {
                        StartProgressStage(string.Format(TemplatesLogicCore.Strings.LoadingFile, Path.GetFileName(filePath)), 1);

                        XmlDocument loadedXml = new XmlDocument();
                        // Whitespace is kept, so InnerText values such as names keep their leading
                        // and trailing spaces exactly as exported.
                        loadedXml.PreserveWhitespace = true;
                        loadedXml.Load(filePath);

                        IncreaseProgress();
                        if (IsCanceled())
                            return null;

                        // The stage is sized by GetRuleCount, because LoadRulesOrSubRuleFromXML
                        // ticks once for each PKRule it keeps.
                        StartProgressStage(string.Format(TemplatesLogicCore.Strings.LoadingMapingRuleFromFile, Path.GetFileName(filePath)),
                            GetRuleCount(loadedXml.DocumentElement));
                        // Rules from several files are appended in file order; duplicate rule IDs
                        // across files are caught later, and only on the replace-by-ID path.
                        allRules.AddRange(LoadRulesFromXML(loadedXml.DocumentElement));

                        if (IsCanceled())
                            return null;
                    }
                }
                else
                {
                    StartProgressStage(TemplatesLogicCore.Strings.LoadingXmlFromClipboard, 1);
                    string xml = null;
                    try
                    {
                        // Use the UI thread to get the clipboard text since Windows COM won'y play well with threads otherwise.
                        UIDispatcher.Invoke(new Action(() =>
                            {
                                try
                                {
                                    // The clipboard is read on the UI thread; after an
                                    // ExternalException it is read once more, and a second failure
                                    // is handled by the catch below.
                                    xml = System.Windows.Clipboard.GetText();
                                }
                                catch (System.Runtime.InteropServices.ExternalException)
                                {
                                    xml = System.Windows.Clipboard.GetText();
                                }
                            }));
                    }
                    catch
                    {
                        // Wasn't XML.
                        xml = null;
                    }

                    // A cheap check for the root tag before parsing. Text that contains the tag
                    // but is not well-formed fails in LoadXml and is reported through the outer
                    // catch instead.
                    if (string.IsNullOrEmpty(xml) || !xml.Contains("<PKRules"))
                    {
                        failureMessage = Strings.ClipBoardDoesNotContainPKRuleXml;
                        return null;
                    }

                    XmlDocument loadedXml = new XmlDocument();
                    loadedXml.PreserveWhitespace = true;
                    loadedXml.LoadXml(xml);

                    IncreaseProgress();
                    if (IsCanceled())
                        return null;

                    StartProgressStage(Strings.LoadingMapingRulesFromXml, GetRuleCount(loadedXml.DocumentElement));
                    allRules = LoadRulesFromXML(loadedXml.DocumentElement);

                    if (IsCanceled())
                        return null;
                }
            }
            catch (Exception ex)
            {
                // Any exception from parsing, validating attributes, or resolving names to records
                // ends the load here, so one bad element rejects every file in the call.
                failureMessage = string.Format(Strings.FailedLoadingRules, Environment.NewLine, Environment.NewLine, ex.Message);
                return null;
            }

            // Ensure that we have data.

            if (allRules.Count == 0)
            {
                failureMessage = Strings.ImportXmlContainsNoRules;
                return null;
            }

            // Flatten the groups and rules.

            RuleDefinitionList allRulesFlattened = allRules.GetFlatList(false);

            // Generate and check descriptions.

            StartProgressStage(Strings.GeneratingDescriptions, allRulesFlattened.Count);
            // One context is shared by all rules in this load.
            var context = new GenerateDescriptionsContextInformation(DataAccess.EditorDataAccess);
            foreach (RuleDefinition loadedRule in allRulesFlattened)
            {
                try
                {
                    // Descriptions are never exported, so they are rebuilt from the imported data;
                    // a failure names the offending rule ID and aborts the whole load.
                    CoreRoutines.SetRuleDescription(loadedRule, context);
                    IncreaseProgress();
                }
                catch (Exception ex)
                {
                    failureMessage = string.Format(Strings.FailedToGenerateDescriptionForImportXmlRuleORGroup,
                        loadedRule.RuleID, ex.Message);
                    return null;
                }

                if (IsCanceled())
                    return null;
            }

            failureMessage = null;
            // The hierarchy is returned rather than the flattened list; callers flatten it again
            // where they need per-rule work.
            return allRules;
        }

        /// <summary>
        /// Counts PKRule elements at every depth. For example, a PKRules element holding two PKRule
        /// elements, one of which contains a SubRules element with three more, gives 5. Groups that
        /// loading later drops are counted too.
        /// </summary>
        private int GetRuleCount(XmlElement parentNode)
        {
            int count = 0;
            foreach (XmlElement childXML in GetChildElements(parentNode))
            {
                if (childXML.Name == "PKRule")
                {
                    count += 1;
                }
                count += GetRuleCount(childXML);
            }

            return count;
        }

        /// <summary>
        /// Save the specified updated rule, copying the necessary ID's from the rule to replace
        /// in the database so the IDs of the save rule won't change.
        /// </summary>
        /// <param name="updatedRule"></param>
        /// <param name="ruleToReplace"></param>
        private void SaveReplacedImportedRule(RuleDefinition updatedRule, ARuleNode ruleToReplace, Dictionary<int, int> exportedIDToImportedID)
        {
            // The current database version supplies the identity fields that must survive the
            // replace.
            RuleDefinition existingRule = DataAccess.LoadRuleFromDBFull(ruleToReplace.ID);

            // The map is filled only after saving, so a rule whose save throws is not counted in
            // change history or in the cancel count.
            int exportedRuleID = updatedRule.RuleID;

            // ID, parent and order are copied, so the saved rule keeps its place in the tree
            // whatever the exported values were.
            updatedRule.RuleID = existingRule.RuleID;
            updatedRule.ParentID = existingRule.ParentID;
            updatedRule.RuleOrder = existingRule.RuleOrder;

            // Copy key ID fields from action information.

            if (existingRule.ActionInformation != null
                && updatedRule.ActionInformation != null)
            {
                // The base action ID is copied even if the type check below then throws; in that
                // case nothing is saved.
                updatedRule.ActionInformation.RuleActionID = existingRule.ActionInformation.RuleActionID;

                if (updatedRule.ActionInformation.GetType() != existingRule.ActionInformation.GetType())
                {
                    // Replacing a rule whose action is of a different subclass is refused, because
                    // the subclass-specific action IDs could not be carried over.
                    throw new ApplicationException("Type mismatch between ActionInformation for the original rule and the updated rule.");
                }

                // Each recognised subclass copies its own key ID; the three drawing action types
                // share ADrawingRuleAction.DrawingActionID.
                if (IsActionSubclass(updatedRule.ActionInformation))
                {
                    if (updatedRule.ActionInformation is PricingRuleAction)
                    {
                        ((PricingRuleAction)updatedRule.ActionInformation).PricingRuleActionID = ((PricingRuleAction)existingRule.ActionInformation).PricingRuleActionID;
                    }
                    else if (updatedRule.ActionInformation is SetParameterValueDrawingRuleAction
                             || updatedRule.ActionInformation is SetParametricDrawingRuleAction
                             || updatedRule.ActionInformation is DetailDrawingDrawingRuleAction)
                    {
                        ((ADrawingRuleAction)updatedRule.ActionInformation).DrawingActionID = ((ADrawingRuleAction)existingRule.ActionInformation).DrawingActionID;
                    }
                    else if (updatedRule.ActionInformation is EntryDoorRuleAction)
                    {
                        ((EntryDoorRuleAction)updatedRule.ActionInformation).EntryDoorRuleActionID = ((EntryDoorRuleAction)existingRule.ActionInformation).EntryDoorRuleActionID;
                    }
                    else if (updatedRule.ActionInformation is BOMRuleAction bom2)
                    {
                        bom2.BomRuleActionID = ((BOMRuleAction)existingRule.ActionInformation).BomRuleActionID;
                    }
                    else
                    {
                        // Any other subclass throws before the save, so a new action subclass must
                        // be added to this chain.
                        ThrowUnimplementedActionSubclassException(updatedRule.ActionInformation);
                    }
                }
            }

            // Save.

            DataAccess.EditorDataAccess.SaveRule(updatedRule);
            // Added only after the save succeeds, keyed by the exported ID; a repeated exported ID
            // makes Add throw.
            exportedIDToImportedID.Add(exportedRuleID, existingRule.RuleID);
        }

        /// <summary>
        /// Saves each rule, then recurses into groups, so a group's new ID becomes the parent of
        /// its subrules. After SaveRule the code reads r.RuleID as the new ID.
        /// </summary>
        private void SaveNewImportedRules(RuleDefinitionList rules, int parentGroupID, Dictionary<int, int> exportedIDToImportedID)
        {
            foreach (RuleDefinition r in rules)
            {
                // Checked before every rule at every depth; returning leaves the remaining rules,
                // and the subrules of an unsaved group, unsaved.
                if (IsCanceled())
                    return;

                int exportedRuleID = r.RuleID;

                // Setting RuleID to -1 before the save marks the rule as new; the exported ID
                // survives only as the key in the map.
                r.RuleID = -1;
                r.ParentID = parentGroupID;
                // The data layer is asked for the next available order in the target group before
                // each save; ImportNewRules compares the first rule's order with the insertion
                // target to decide whether to move the rules.
                r.RuleOrder = DataAccess.EditorDataAccess.GetNextAvailableRuleOrderForGroup(parentGroupID, RuleListID);
                DataAccess.EditorDataAccess.SaveRule(r);
                exportedIDToImportedID.Add(exportedRuleID, r.RuleID);

                IncreaseProgress();

                if (r.IsGroup)
                {
                    SaveNewImportedRules(r.SubRules, r.RuleID, exportedIDToImportedID);
                }
            }
        }

        /// <summary>
        /// Reloads the whole tree on the UI thread and waits for it; callers release their locks
        /// first, so the reloaded nodes do not show as locked.
        /// </summary>
        private void ReloadRuleNodesFromDB()
        {
            // Reload rules.
            StartProgressStage(Strings.RefreshingRuleList, 1);
            UIDispatcher.Invoke(new Action(() =>
                {
                    AllRuleNodes.LoadRulesAndGroupsFromDB();
                }));
            IncreaseProgress();
        }

        private void SelectRules(RuleDefinitionList rules)
        {
            // The first rule becomes the normal selection, and with more than one rule each rule,
            // the first included, is added as a multi-range selection. Rules not found in the
            // reloaded tree are skipped, and only top-level rules are selected.
            if (rules.Count > 0)
            {
                AllRuleNodes.SelectItem(rules[0].RuleID, rules[0].IsGroup);
                if (rules.Count > 1)
                {
                    foreach (RuleDefinition rule in rules)
                    {
                        var node = AllRuleNodes.GetItem(rule.RuleID, rule.IsGroup);
                        if (node != null)
                            node.MultiSelect(SelectionTypes.MultiRange, true);
                    }
                }
            }
        }

        /// <summary>
        /// Only fills the message when nothing else set one, so a save error takes precedence over
        /// cancellation. For example, cancelling after three successful saves formats
        /// ImportCanceled with 3.
        /// </summary>
        private void HandleCancelAfterSave(ref string failureMessage, Dictionary<int, int> exportedIDToImportedID)
        {
            // Cancels are possible and allowed after the save operations, but the action must still provide a failure
            // message so the operation does not get recorded as Success.
            // Always check for this condition.

            if (IsCanceled() && failureMessage == null)
            {
                failureMessage = string.Format(Strings.ImportCanceled, exportedIDToImportedID.Count);
            }
        }

        private void FireChangeControl(Dictionary<int, int> exportedIDToImportedID, bool importAsNew, bool replaceByID)
        {
            // Nothing is recorded when no rule was saved.
            if (exportedIDToImportedID.Count > 0)
            {
                StartProgressStage(TemplatesLogicCore.Strings.RecordingChangeHistory, 1);

                // The secondary target and the rule type are read before the Invoke, so any lazy
                // loading of rule list details runs on the calling thread rather than on the UI
                // thread.
                var secondaryTarget = DataAccess.GetChangeControlSecondaryTarget();
                var eRuleType = DataAccess.GetListRuleType();
                UIDispatcher.Invoke(new Action(() =>
                    {
                        ChangeControl.SaveRulesImported(
                            exportedIDToImportedID, importAsNew, replaceByID,
                            eRuleType,
                            secondaryTarget.Key, secondaryTarget.Value);
                    }));
                IncreaseProgress();
            }
        }

        /// <summary>
        /// Builds the blank rule that each imported PKRule starts from. It has the list's type,
        /// price book, parametric and list ID, and its action is of that type's subclass, so
        /// elements read later can set subclass members directly.
        /// </summary>
        private RuleDefinition GetNewRuleForCurrentList()
        {
            SimpleRuleTypes ruleType = DataAccess.GetListRuleType();

            RuleDefinition rule = RuleDefinition.ReturnNewBlankRule(ruleType);
            rule.RuleType = ruleType;
            rule.PriceBookID = DataAccess.GetListPriceBookID();
            rule.ParametricID = DataAccess.GetListParametricID();
            rule.RuleListID = RuleListID;

            // Each recognised action subclass gets its list-level setup; any other subclass
            // throws, so a new subclass must be added here as well as in SaveReplacedImportedRule.
            if (IsActionSubclass(rule.ActionInformation))
            {
                if (rule.ActionInformation is PricingRuleAction)
                {
                    ((PricingRuleAction)rule.ActionInformation).PriceBookID = rule.PriceBookID;
                }
                else if (rule.ActionInformation is SetParameterValueDrawingRuleAction
                         || rule.ActionInformation is SetParametricDrawingRuleAction
                         || rule.ActionInformation is DetailDrawingDrawingRuleAction
                         || rule.ActionInformation is LimitationRuleAction
                         || rule.ActionInformation is EntryDoorRuleAction)
                {
                    // No initialization is needed.
                }
                else if (rule.ActionInformation is BOMRuleAction bom)
                {
                    BOMRuleAction updatedAction = rule.ActionInformation as BOMRuleAction;
                    // BOM actions take their target from the rule list, and the target ID then
                    // picks the support record that matches the rule type's category.
                    updatedAction.TrueTargetID = DataAccess.GetBomTargetID();
                    updatedAction.TrueTargetName = DataAccess.GetBomTargetName();
                    // A category that is not listed leaves the target record fields at their blank
                    // values.
                    switch (BOMHelperFunctions.GetBOMRuleCategory(rule.RuleType))
                    {
                        case BOMRuleCategories.Assembly:
                            updatedAction.TargetAssembly = DataAccess.GetBomAssembly(updatedAction.TrueTargetID);
                            updatedAction.TargetAssemblyID = updatedAction.TargetAssembly.ID;
                            break;

                        case BOMRuleCategories.AssemblyInstruction:
                        case BOMRuleCategories.PMIPartMainRule:
                            updatedAction.TargetAssmInstr = DataAccess.GetBomInstruction(updatedAction.TrueTargetID);
                            updatedAction.TargetAssmInstrID = updatedAction.TargetAssmInstr.ID;
                            break;

                        case BOMRuleCategories.PartOrReference:
                        case BOMRuleCategories.PMIPartSubRule:
                        case BOMRuleCategories.PMIPartPrepRule:
                        case BOMRuleCategories.EntryDoors:
                            updatedAction.TargetPart = DataAccess.GetBomPart(updatedAction.TrueTargetID);
                            updatedAction.TargetPartID = updatedAction.TargetPart.ID;
                            break;

                        case BOMRuleCategories.PartInstruction:
                        case BOMRuleCategories.PMIPartRuleInstruction:
                            updatedAction.TargetPartInstr = DataAccess.GetBomInstruction(updatedAction.TrueTargetID);
                            updatedAction.TargetPartInstrID = updatedAction.TargetPartInstr.ID;
                            break;

                        case BOMRuleCategories.RoutingCode:
                            updatedAction.TargetRoutingCode = DataAccess.GetBomRoutingCode(updatedAction.TrueTargetID);
                            updatedAction.TargetRoutingCodeID = updatedAction.TargetRoutingCode.ID;
                            break;
                    };
                }
                else
                {
                    ThrowUnimplementedActionSubclassException(rule.ActionInformation);
                }
            }

            return rule;
        }

        #endregion

        #region Exporting

        /// <summary>
        /// Write the root element for the rules selected, validating the rules along the way.
        /// </summary>
        private void WriteRulesXML(XmlWriter writer, List<ARuleNode> rules)
        {
            // Pre-load all support records.

            SetDefaultRule();

            // Loop through rule definitions.
            writer.WriteStartElement("PKRules");

            // Import reads only RuleType from the root and ignores the other attributes written
            // below, which accompany the list's own price book, BOM target or parametric.
            writer.WriteAttributeString("RuleType", DataAccess.GetListRuleType().ToString());

            if (RuleDefinition.IsPricingRule(DataAccess.GetListRuleType()))
            {
                writer.WriteAttributeString("PriceBookName", DataAccess.GetListPriceBookName());
            }
            else if (BOMHelperFunctions.IsBOMSimpleRuleType(DataAccess.GetListRuleType()))
            {
                writer.WriteAttributeString("TargetName", DataAccess.GetBomTargetName());
                writer.WriteAttributeString("TargetID", DataAccess.GetBomTargetID().ToString());
            }
            else if (DataAccess.GetListRuleType() == SimpleRuleTypes.WindowDrawingParameters)
            {
                writer.WriteAttributeString("DrawingParametricName", DataAccess.GetListParametricName());
            }

            // Stops after the current rule when cancelled, leaving a partial document, which
            // ExportRules throws away.
            foreach (ARuleNode node in rules)
            {
                WriteRuleXML(writer, node);

                if (IsCanceled())
                    break;
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// Write the detailed rule data for a rule, validating it in the process.
        /// </summary>
        private void WriteRuleXML(XmlWriter writer, ARuleNode rule)
        {
            // Each rule is read fresh from the database, not from the tree node, then validated;
            // only the node's children and ID come from the tree.
            RuleDefinition ruleInfo = DataAccess.LoadRuleFromDBFull(rule.ID);
            CoreRoutines.ValidateRule(ruleInfo, DataAccess.RuleValidationDataAccess);

            // Returns before writing anything, so a cancelled rule adds no element and no progress
            // tick.
            if (IsCanceled())
                return;

            bool hasWarnings;
            // Warnings are ignored; only an error report stops the export, and the whole export
            // then fails with the rule's ID and the errors.
            string errors = CoreRoutines.GenerateErrorReport(ruleInfo, false, DataAccess.RuleValidationDataAccess,
                out hasWarnings);
            if (!string.IsNullOrEmpty(errors))
            {
                throw new ApplicationException(string.Format(Strings.RuleCannotExportDueToErrors, rule.ID)
                    + Environment.NewLine + errors);
            }

            writer.WriteStartElement("PKRule");

            // The ID is always written, because replace-by-ID import matches on it; IsGroup
            // appears only for groups.
            writer.WriteAttributeString("RuleID", rule.ID.ToString());
            if (rule.IsGroup)
                writer.WriteAttributeString("IsGroup", rule.IsGroup.ToString());

            // Write all data in the rule.
            foreach (var prop in PropertyOrField.GetPublicInstancePropertiesAndFields(ruleInfo, DefaultRule))
            {
                switch (prop.Name)
                {
                    // Identity, placement, hierarchy and list-derived values are not written;
                    // import takes them from the blank rule or from the target, and the
                    // Description is regenerated.
                    case "RuleID":
                    case "RuleType":
                    case "IsGroup":
                    case "SubRules":
                    case "AllConditionsAsFlatList":
                    case "Description":      // Recovered on save and import.
                    case "ItemMasterPartNumbers":
                    case "SplitPoint":
                    case "ParentID":
                    case "RuleListID":
                    case "RuleOrder":

                    case "PriceBookID":
                    case "PriceModTypeForGroupOrAction":

                    case "HasActionForScripting":
                    case "ParametricID":
                        break;

                    // Written only when different from DefaultRule, so an element that is absent
                    // on import means the blank rule's value.
                    case "GroupName":
                    case "Disabled":
                    case "PriceModType":
                    case "ValidateFullPartNumber":
                        // Don't set if default value specified.
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;
                        writer.WriteElementString(prop.Name, prop.GetCurrentValueExportString());
                        break;

                    // Groups are never given an action element, even when they hold an action
                    // object.
                    case "ActionInformation":
                        // Groups might return an action, since they might be a placeholder for the priceModType.
                        if (ruleInfo.ActionInformation == null || ruleInfo.IsGroup)
                            break;
                        WriteActionXML(writer, ruleInfo.ActionInformation, rule.ID);
                        break;

                    case "ConditionInformation":
                        if (ruleInfo.ConditionInformation == null)
                            break;
                        // The OrRules cases are written first and the main condition last, each as
                        // a Case. Import rebuilds the rule from the last Case, so OrRules [A, B]
                        // with main C writes A, B, C and reads back as main C with OrRules A, B.
                        writer.WriteStartElement("ConditionInformation");
                        if (ruleInfo.ConditionInformation.OrRules != null)
                        {
                            foreach (var ccase in ruleInfo.ConditionInformation.OrRules)
                            {
                                WriteConditionCaseXML(writer, ccase, rule.ID);
                            }
                        }
                        WriteConditionCaseXML(writer, ruleInfo.ConditionInformation, rule.ID);

                        writer.WriteEndElement();
                        break;
                    default:
                        prop.ThrowNotImplementedForRuleExport(rule.ID);
                        break;
                }
            }

            // Children come from the tree node's ChildRules, and each is loaded again from the
            // database when it is written.
            if (rule.ChildRules != null && rule.ChildRules.Count > 0)
            {
                writer.WriteStartElement("SubRules");

                foreach (ARuleNode childRule in rule.ChildRules)
                {
                    WriteRuleXML(writer, childRule);
                }

                writer.WriteEndElement();   // SubRules
            }

            writer.WriteEndElement();   // PKRule

            // Ticks once for every rule written at any depth, which matches the count used for the
            // stage.
            IncreaseProgress();
        }

        /// <summary>
        /// Write the detailed action data.
        /// </summary>
        /// <param name="writer"></param>
        /// <param name="action"></param>
        private void WriteActionXML(XmlWriter writer, ActionInformation action, int ruleID)
        {
            // As with the rule, every public member of the action must be named in this switch, or
            // export throws.
            writer.WriteStartElement("ActionInformation");

            // Write all data in the action.
            foreach (var prop in PropertyOrField.GetPublicInstancePropertiesAndFields(action, DefaultRule.ActionInformation))
            {
                switch (prop.Name)
                {
                    case "Action":
                    case "TargetPropertyName":
                    case "TargetPropertyValue":
                    case "TargetPriceModProperty":
                    case "ValuePriceModProperty":
                    case "ValueStandardPricingVariable":
                    case "Adder":
                    case "RoundingDirection":
                    case "RoundingPrecision":

                    case "DiscountName":
                    case "DiscountDefaultValue":
                    case "PromotionDiscountName":
                    case "PromotionDefaultValue":
                    case "MultipleDiscountOption":

                    case "IsWeb3D":
                    case "Is3D":
                    case "ImageName":
                    case "RunParametric":
                    case "EDMLModelName":

                    case "StringValue":
                    case "FloatValue":

                    case "DisplayInLimitationPreview":
                    case "DisplayMessage":
                    case "LimitationLevel":

                    case "GlassLocation":
                    case "StandardValue":
                        // Plain values are written as strings only when they differ from the blank
                        // action's values.
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        writer.WriteElementString(prop.Name, prop.GetCurrentValueExportString());
                        break;

                    // Properties handled through other elements or not exported.
                    case "CustomAction":
                    case "RuleLookup":
                    case "TargetPriceMod":
                    case "ValuePriceMod":
                    case "CustomValueFunction":
                    case "ValuePricingLookup":
                    case "ValuePricingVariable":
                    case "StepSet":
                    case "MultiplierExists":
                    case "ParameterLookupTable":
                    case "RuleActionID":
                    case "Conditions":
                    case "PriceBookID":
                    case "PricingRuleActionID":
                    case "DrawingActionID":
                    case "DrawingRuleType":
                    case "LimitationRuleActionID":
                    case "oLimitationMessageTranslations":
                    case "EntryDoorRuleActionID":
                    case "BomRuleActionID":
                    case "VirtualFunctionID":
                    case "VirtualFunctionArgs":
                    case "LookupTable":
                    case "TrueTargetID":
                    case "TrueTargetName":
                    case "TargetAssembly":
                    case "TargetAssemblyID":
                    case "TargetAssmInstr":
                    case "TargetAssmInstrID":
                    case "TargetPart":
                    case "TargetPartID":
                    case "TargetPartInstr":
                    case "TargetPartInstrID":
                    case "TargetRoutingCode":
                    case "TargetRoutingCodeID":
                        break;

                    case "TargetProductType":
                    case "TargetBaseProductType":
                    case "TargetShape":
                    case "TargetProductConfiguration":
                        // Values outside the enum's defined names, such as an arbitrary integer
                        // cast to the enum, stop the export with the rule ID, member and value.
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;
                        if (!Enum.IsDefined(prop.PropertyType, prop.GetCurrentValue()))
                        {
                            throw new ApplicationException(string.Format(Strings.RuleExportFailedBadEnum,
                                ruleID, prop.Name, prop.GetCurrentValue().ToString()));
                        }

                        writer.WriteElementString(prop.Name, prop.GetCurrentValueExportString());
                        break;

                    case "TargetSeries":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        // The series goes out by backend name instead of ID, and import maps the
                        // name back to the ID in the target database; an unknown ID stops the
                        // export.
                        string seriesBackendName = DataAccess.GetSeriesBackendName(action.TargetSeries);
                        if (string.IsNullOrEmpty(seriesBackendName))
                        {
                            throw new ApplicationException(string.Format(
                                Strings.RuleExportFailedBadSeriesID, ruleID, action.TargetSeries));
                        }
                        writer.WriteElementString("TargetSeriesBackendName", seriesBackendName);
                        break;

                    case "TargetQuestion":
                        // Needs additional info.

                        if (action.TargetQuestion == null || action.TargetQuestion.Type == SimpleRuleQuestionTypes.None || action.TargetQuestion.ID <= 0)
                            break;

                        WriteSimpleRuleQuestionXML(writer, "TargetQuestion", action.TargetQuestion, ruleID);
                        break;

                    case "CustomActionFunctionID":
                        // The record object here is named CustomAction rather than
                        // CustomActionFunction, so it is passed explicitly; the element is still
                        // named CustomActionFunctionName.
                        WriteNameForSupportRecord(writer, prop, "CustomAction", ruleID);
                        break;
                    case "RuleLookupTableID":
                        WriteNameForSupportRecord(writer, prop, "RuleLookup", ruleID);
                        break;
                    case "TargetPriceModID":
                        // A null record name means the name is derived from the ID member; for
                        // example, TargetPriceModID reads TargetPriceMod.Name and writes
                        // TargetPriceModName.
                        WriteNameForSupportRecord(writer, prop, null, ruleID);
                        break;
                    case "ValuePriceModID":
                        WriteNameForSupportRecord(writer, prop, null, ruleID);
                        break;
                    case "CustomValueFunctionID":
                        WriteNameForSupportRecord(writer, prop, null, ruleID);
                        break;
                    case "ValuePricingLookupID":
                        WriteNameForSupportRecord(writer, prop, null, ruleID);
                        break;
                    case "ValuePricingVariableID":
                        WriteNameForSupportRecord(writer, prop, null, ruleID);
                        break;
                    case "StepSetID":
                        WriteNameForSupportRecord(writer, prop, null, ruleID);
                        break;
                    case "TargetPriceBookID":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        // The price book goes out by name; import maps it back with
                        // GetPriceBookIDs and requires exactly one match.
                        string priceBookName = DataAccess.GetPriceBookName((int)prop.GetCurrentValue());
                        if (string.IsNullOrEmpty(priceBookName))
                        {
                            throw new ApplicationException(string.Format(
                                Strings.RuleExportFailedBadPriceBookID, ruleID, prop.GetCurrentValue().ToString()));
                        }
                        writer.WriteElementString("TargetPriceBookName", priceBookName);
                        break;

                    case "Multiplier":
                        // Multiplier is valid only for pricing lists; any other list type stops
                        // the export.
                        if (RuleDefinition.IsPricingRule(DataAccess.GetListRuleType()))
                        {
                            // Exists bool must be exported so we
                            // know if the pricelevel is set ot
                            // null or to 0

                            if (!((PricingRuleAction)action).MultiplierExists)
                                break;

                            writer.WriteElementString(prop.Name, prop.GetCurrentValueExportString());
                        }
                        else
                        {
                            prop.ThrowNotImplementedForRuleExport(ruleID);
                        }
                        break;

                    case "ParameterLookupTableID":
                        WriteNameForSupportRecord(writer, prop, null, ruleID);
                        break;

                    // A detail drawing is written by name only for WindowDrawing lists, and
                    // drawings with no positive ID are omitted.
                    case "DetailDrawing":
                        if (DataAccess.GetListRuleType() == SimpleRuleTypes.WindowDrawing)
                        {
                            DetailDrawingDrawingRuleAction cast = action as DetailDrawingDrawingRuleAction;
                            if (cast.DetailDrawing == null || cast.DetailDrawing.ID <= 0)
                                break;

                            if (string.IsNullOrEmpty(cast.DetailDrawing.Name))
                            {
                                throw new ApplicationException(string.Format(
                                    Strings.RuleExportFailedBadDetailDrawingID, ruleID, cast.DetailDrawing.ID));
                            }

                            writer.WriteElementString("DetailDrawingName", cast.DetailDrawing.Name);
                        }
                        else
                        {
                            prop.ThrowNotImplementedForRuleExport(ruleID);
                        }

                        break;

                    // A drawing parametric is written by backend name only for
                    // WindowDrawingParametric lists; only a negative ID skips it.
                    case "DrawingParametric":
                        if (DataAccess.GetListRuleType() == SimpleRuleTypes.WindowDrawingParametric)
                        {
                            SetParametricDrawingRuleAction cast = action as SetParametricDrawingRuleAction;
                            if (cast.DrawingParametric == null || cast.DrawingParametric.ID < 0)
                                break;

                            if (string.IsNullOrEmpty(cast.DrawingParametric.BackendName))
                            {
                                throw new ApplicationException(string.Format(
                                    Strings.RuleExportFailedBadParametricID, ruleID, cast.DrawingParametric.ID));
                            }

                            writer.WriteElementString("DrawingParametricName", cast.DrawingParametric.BackendName);
                        }
                        else
                        {
                            prop.ThrowNotImplementedForRuleExport(ruleID);
                        }

                        break;

                    // A drawing parameter is written by backend name only for
                    // WindowDrawingParameters lists; import resolves it among the parameters of
                    // the list's own parametric.
                    case "DrawingParameter":
                        if (DataAccess.GetListRuleType() == SimpleRuleTypes.WindowDrawingParameters)
                        {
                            SetParameterValueDrawingRuleAction cast = action as SetParameterValueDrawingRuleAction;
                            if (cast.DrawingParameter == null || cast.DrawingParameter.ID <= 0)
                                break;

                            if (string.IsNullOrEmpty(cast.DrawingParameter.BackendName))
                            {
                                throw new ApplicationException(string.Format(
                                    Strings.RuleExportFailedBadDrawingParameterID, ruleID, cast.DrawingParameter.ID));
                            }

                            writer.WriteElementString("DrawingParameterName", cast.DrawingParameter.BackendName);
                        }
                        else
                        {
                            prop.ThrowNotImplementedForRuleExport(ruleID);
                        }

                        break;

                    case "TargetEntryDoorGroupID":
                        if (action is EntryDoorRuleAction cast1)
                        {
                            if (cast1.TargetEntryDoorGroupID <= 0)
                                break;

                            // The group's name is looked up in the support records; a positive ID
                            // without a named record stops the export.
                            EntryDoorGroup record = DataAccess.GetEntryDoorGroup(cast1.TargetEntryDoorGroupID);
                            if (record != null && !string.IsNullOrEmpty(record.Name))
                            {
                                writer.WriteElementString("TargetEntryDoorGroupName", record.Name);
                            }
                            else
                            {
                                throw new ApplicationException(string.Format(
                                    Strings.RuleExportFailedBadEntryDoorGroupID, ruleID, cast1.TargetEntryDoorGroupID));
                            }
                        }
                        else
                        {
                            prop.ThrowNotImplementedForRuleExport(ruleID);
                        }

                        break;

                    case "LookupTableID":
                        WriteNameForSupportRecord(writer, prop, null, ruleID);
                        break;

                    case "VirtualFunction":
                        // Writes the function name, name, ID and any arguments; import looks the
                        // function up by FunctionName alone and reads the arguments back from Arg
                        // elements.
                        if (action is BOMRuleAction BomAction && !prop.CurrentValueEqualsDefaultValue())
                        {
                            writer.WriteStartElement("BomVirtualFunction");
                            writer.WriteElementString("FunctionName", BomAction.VirtualFunction.FunctionName);
                            writer.WriteElementString("Name", BomAction.VirtualFunction.Name);
                            writer.WriteElementString("ID", BomAction.VirtualFunction.ID.ToString());
                            if (BomAction.VirtualFunctionArgs != null)
                            {
                                writer.WriteStartElement("Arguments");
                                foreach (var arg in BomAction.VirtualFunctionArgs)
                                {
                                    writer.WriteElementString("Arg", arg);
                                }
                                writer.WriteEndElement();
                            }
                            writer.WriteEndElement();
                        }
                        break;

                    default:
                        prop.ThrowNotImplementedForRuleExport(ruleID);
                        break;
                }
            }

            writer.WriteEndElement();   // ActionInformation
        }

        /// <summary>
        /// Write the name element for a support record passed in.
        /// </summary>
        /// <param name="prop"></param>
        private void WriteNameForSupportRecord(
            XmlWriter writer,
            PropertyOrField recordIDProp,
            string recordProp,
            int ruleID)
        {
            // Default IDs produce no element, so a missing element on import leaves the blank
            // value.
            if (recordIDProp.CurrentValueEqualsDefaultValue())
                return;

            // Convention is to prefix the support record prefix before the 2-character suffix
            // of "ID".

            string specificRecordPropName = recordIDProp.Name.Substring(0, recordIDProp.Name.Length - "ID".Length);
            string specificRecordNameName = specificRecordPropName + "Name";

            if (recordProp == null)
                recordProp = specificRecordPropName;

            string specName = null;

            // The name is read through reflection from the record object already on the instance,
            // not from the database, so the loaded rule must have that object filled in.
            var spec = PropertyOrField.GetPublicInstancePropertyOrField(recordIDProp.Instance, null, recordProp);
            var specValue = spec.GetCurrentValue();
            if (specValue != null)
                specName = (string)PropertyOrField.GetPublicInstancePropertyOrField(specValue, null, "Name").GetCurrentValue();

            // A non-default ID without a record name stops the export, naming the ID member and
            // its value.
            if (string.IsNullOrEmpty(specName))
            {
                throw new ApplicationException(string.Format(Strings.RuleExportFailedBadSupportRecordID,
                    ruleID, recordIDProp.Name, recordIDProp.GetCurrentValue().ToString()));
            }

            writer.WriteElementString(specificRecordNameName, specName);
        }

        /// <summary>
        /// Writes the XML for a condition case to the specified writer.
        /// </summary>
        /// <param name="writer"></param>
        /// <param name="ccase"></param>
        private void WriteConditionCaseXML(XmlWriter writer, SimpleRule ccase, int ruleID)
        {
            // The ANDed conditions are written first and the case itself last, so conditions X and
            // Y ANDed into case Z become Condition X, Y, Z; import makes the last Condition the
            // case again.
            writer.WriteStartElement("Case");

            if (ccase.AndedRules != null)
            {
                foreach (var cond in ccase.AndedRules)
                {
                    WriteConditionXML(writer, cond, ruleID, "Condition");
                }
            }

            WriteConditionXML(writer, ccase, ruleID, "Condition");

            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes the XML for a condition to the specified writer.
        /// </summary>
        /// <param name="writer"></param>
        /// <param name="ccase"></param>
        private void WriteConditionXML(XmlWriter writer, SimpleRule cond, int ruleID, string elementName)
        {
            // The element name is a parameter, so a ConditionTargetFilterRule nested inside a
            // condition can be written by the same method.
            writer.WriteStartElement(elementName);

            // Write all data in the action.
            foreach (var prop in PropertyOrField.GetPublicInstancePropertiesAndFields(cond, DefaultCondition))
            {
                switch (prop.Name)
                {
                    case "WindowLocation":
                    case "ShapeGroup":
                    case "CustomSizing":
                    case "LookRow":
                    case "MullType":
                    case "MullOrientation":
                    case "SubUnitName":
                    case "MullThickness":
                    case "MullLength":
                    case "WrappingWidth":
                    case "WrappingHeight":
                    case "WindowGroupWidth":
                    case "WindowGroupHeight":
                    case "TemplateForWindowSet":
                    case "CheckManufacturerUser":
                    case "ConfiguratorContext":
                    case "ParentCulture":
                    case "RuleConditionSearchType":
                    case "RuleConditionSearchString":
                    case "ConditionTarget":
                    case "CustomCalculationValue":
                    case "ActionCode":
                    case "DiscountForCondition":
                    case "PromotionDiscountForCondition":

                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        writer.WriteElementString(prop.Name, prop.GetCurrentValueExportString());
                        break;

                    case "ProductType":
                    case "BaseProductType":
                    case "Shape":
                    case "ProductConfiguration":
                    case "SubUnitType":
                    {
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;
                        // Undefined enum values stop the export, just as they do for actions.
                        if (!Enum.IsDefined(prop.PropertyType, prop.GetCurrentValue()))
                        {
                            throw new ApplicationException(string.Format(Strings.RuleExportFailedBadEnum,
                                ruleID, prop.Name, prop.GetCurrentValue().ToString()));
                        }

                        writer.WriteElementString(prop.Name, prop.GetCurrentValueExportString());
                        break;
                    }

                    case "SeriesID":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        // Series IDs are exported as backend names and resolved back on import.
                        string seriesBackendName = DataAccess.GetSeriesBackendName(cond.SeriesID);
                        if (string.IsNullOrEmpty(seriesBackendName))
                        {
                            throw new ApplicationException(string.Format(
                                Strings.RuleExportFailedBadSeriesID, ruleID, cond.SeriesID));
                        }
                        writer.WriteElementString("SeriesBackendName", seriesBackendName);
                        break;

                    case "MullOption":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        writer.WriteElementString(prop.Name, prop.GetCurrentValueExportString());
                        break;

                    case "Source":
                        // Needs additional info.

                        if (cond.Source == null || cond.Source.Type == SimpleRuleQuestionTypes.None)
                            break;

                        WriteSimpleRuleQuestionXML(writer, "Question", cond.Source, ruleID);
                        break;

                    case "CustomConditionFunctionID":
                        WriteNameForSupportRecord(writer, prop, null, ruleID);
                        break;

                    case "CustomCalculation":
                        if (cond.CustomCalculation == null || cond.CustomCalculation.ID <= 0)
                            break;

                        // A custom calculation with a positive ID must have a name, because import
                        // resolves it by name alone.
                        if (string.IsNullOrEmpty(cond.CustomCalculation.Name))
                        {
                            throw new ApplicationException(string.Format(
                                Strings.RuleExportFailedBadCustomCalculationID, ruleID, cond.CustomCalculation.ID));
                        }

                        writer.WriteElementString("CustomCalculationName", cond.CustomCalculation.Name);
                        break;

                    case "ProductGroupID":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        // The name already on the condition is exported; import resolves it with
                        // GetProductGroupIDs and stores both the name and the ID.
                        if (string.IsNullOrEmpty(cond.ProductGroupName))
                        {
                            throw new ApplicationException(string.Format(
                                Strings.RuleExportFailedBadProductGroupID, ruleID, cond.ProductGroupID));
                        }

                        writer.WriteElementString("ProductGroupName", cond.ProductGroupName);
                        break;

                    case "PKClientGroupingID":
                    {
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        // The grouping is exported as its type and backend name, which import
                        // needs together to find a single match.
                        ClientInfoForRule oBasic = DataAccess.GetPKClientGrouping(cond.PKClientGroupingID);
                        if (oBasic == null || string.IsNullOrEmpty(oBasic.ClientGroupingType) || string.IsNullOrEmpty(oBasic.Name))
                        {
                            throw new ApplicationException(string.Format(
                                Strings.RuleExportFailedBadPKClientGroupID, ruleID, cond.ProductGroupID));
                        }

                        writer.WriteStartElement("PKClientGrouping");
                        writer.WriteElementString("GroupType", oBasic.ClientGroupingType);
                        writer.WriteElementString("GroupBackendName", oBasic.Name);
                        writer.WriteEndElement();
                        break;
                    }
                    case "Client":
                    case "ClientGrouping":
                    {
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        // Clients and client groupings keep their GUID ID and any integration IDs;
                        // import fills in the display name again by matching these values.
                        ClientInfoForRule clientForRule = (ClientInfoForRule)prop.GetCurrentValue();
                        writer.WriteStartElement(prop.Name);
                        writer.WriteElementString("ID", clientForRule.ID.ToString());
                        if (!string.IsNullOrEmpty(clientForRule.IntegrationID))
                            writer.WriteElementString("IntegrationID", clientForRule.IntegrationID);
                        if (!string.IsNullOrEmpty(clientForRule.IntegrationID2))
                            writer.WriteElementString("IntegrationID2", clientForRule.IntegrationID2);
                        writer.WriteEndElement();
                        break;
                    }
                    case "ConditionTypes":
                        // Only non-default condition types are written.
                        if (cond.ConditionTypes.IsDefault)
                            break;

                        WriteConditionTypesXML(writer, cond.ConditionTypes, ruleID);
                        break;

                    case "ConditionTargetFilterRule":
                        if (cond.ConditionTargetFilterRule == null)
                            break;

                        // The filter rule is written recursively with the same member rules, under
                        // its own element name.
                        WriteConditionXML(writer, cond.ConditionTargetFilterRule, ruleID, "ConditionTargetFilterRule");
                        break;

                    case "QuoteEffectiveDate":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        // A fixed invariant pattern, so the value round-trips through the
                        // TryParseExact with the same pattern in LoadConditionFromXML whatever the
                        // machine's culture.
                        writer.WriteElementString(prop.Name, cond.QuoteEffectiveDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
                        break;

                    case "TargetBaseUnitID":
                    case "TargetAssemblyID":
                    case "TargetPartID":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        // Written through the ID-suffix convention, for example TargetPartID
                        // becomes TargetPartName.
                        WriteNameForSupportRecord(writer, prop, null, ruleID);
                        break;

                    case "DetailDrawingID":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        // The name comes from the data access layer rather than from an object on
                        // the condition.
                        string detDrawingName = DataAccess.GetDetailDrawingName(cond.DetailDrawingID);
                        if (string.IsNullOrEmpty(detDrawingName))
                        {
                            throw new ApplicationException(string.Format(
                                Strings.RuleExportFailedBadDetailDrawingID, ruleID, cond.DetailDrawingID));
                        }
                        writer.WriteElementString("DetailDrawingName", detDrawingName);
                        break;

                    // Properties we handled and don't intend to export.
                    case "CustomConditionFunction":
                    case "ProductGroupName":
                    case "TargetBaseUnit":
                    case "TargetAssembly":
                    case "TargetPart":
                        break;

                    // Properties we are unsure if we should export or not.
                    case "ID":
                    case "RuleType":
                    case "RuleOrder":
                    case "Action":
                    case "Description":
                    case "AndedRules":
                    case "OrRules":
                    case "ErrorOnLookup":
                    case "LookupErrorMessage":
                    case "UsesCustomCondition":
                        break;

                    case "Target":
                    case "TargetProductType":
                    case "TargetShape":
                    case "CustomActionFunctionID":
                    case "CustomActionFunction":
                        break;
                    default:
                        prop.ThrowNotImplementedForRuleExport(ruleID);
                        break;
                }
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes the XML for a condition types to the specified writer.
        /// </summary>
        /// <param name="writer"></param>
        /// <param name="cond"></param>
        private void WriteConditionTypesXML(XmlWriter writer, SimpleRuleConditionDesignations cond, int ruleID)
        {
            writer.WriteStartElement("ConditionTypes");

            // Write all data in the action.
            foreach (var prop in PropertyOrField.GetPublicInstancePropertiesAndFields(cond, DefaultCondition.ConditionTypes))
            {
                // Every member typed as ConditionTypes is written by name when it differs from the
                // default; ID and IsDefault are skipped, and any other member stops the export.
                if (prop.PropertyType == typeof(ConditionTypes))
                {
                    if (prop.CurrentValueEqualsDefaultValue())
                        continue;

                    writer.WriteElementString(prop.Name, prop.GetCurrentValueExportString());
                }
                else
                {
                    switch (prop.Name)
                    {
                        case "ID":
                        case "IsDefault":
                            break;

                        default:
                            prop.ThrowNotImplementedForRuleExport(ruleID);
                            break;
                    }
                }
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes the XML for a simple rule question to the specified writer.
        /// </summary>
        private void WriteSimpleRuleQuestionXML(XmlWriter writer, string elementName, SimpleRuleQuestion srq, int ruleID)
        {
            writer.WriteStartElement(elementName);

            // The type is an attribute, because import must know it before it can decide which
            // name lookups apply.
            writer.WriteAttributeString("Type", srq.Type.ToString());

            // Add the rule answer name into xml if is grille pattern / app
            if ((srq.Type == SimpleRuleQuestionTypes.GrillePatternValue ||
                srq.Type == SimpleRuleQuestionTypes.GrilleAppValue) &&
                srq.AnswerValue != "-1" &&
                string.IsNullOrEmpty(srq.AnswerName))
            {
                srq.AnswerName = DataAccess.GetGrilleDisplayName(srq.Type, srq.AnswerValue);

                if (string.IsNullOrEmpty(srq.AnswerName))
                {
                    throw new ApplicationException(string.Format(
                        Strings.RuleExportFailedBadGrilleAppOrPatternID, ruleID, srq.AnswerValue));
                }
            }

            // Write all data in the action.
            foreach (var prop in PropertyOrField.GetPublicInstancePropertiesAndFields(srq, DefaultQuestion))
            {
                switch (prop.Name)
                {
                    // IDs and lookup flags are not exported; import derives the IDs from the names
                    // written below.
                    case "Type":
                    case "ID":
                    case "SourceMissing":
                    case "ErrorOnLookup":
                    case "LookupErrorMessage":
                    case "WarningOnLookup":
                    case "LookupWarningMessage":

                    case "AnswerOnWindowQuestionCount":
                    case "AnswerOnWrappingQuestionCount":
                    case "AnswerOnGrilleAppQuestionCount":
                    case "AnswerOnGrillePatternQuestionCount":
                    case "AnswerOnLayoutQuestionCount":

                    case "GrilleAppID":
                    case "GrillePatternID":
                        break;

                    case "AnswerName":
                    case "AnswerValue":
                    case "CheckVisibility":
                    case "QuestionConditionType":
                    case "QuestionGroupOnly":
                    case "QuestionName":
                    case "QuestionType":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        writer.WriteElementString(prop.Name, prop.GetCurrentValueExportString());
                        break;

                    case "DimensionName":
                    case "GroupName":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        writer.WriteElementString(prop.Name, prop.GetCurrentValueExportString());
                        break;

                    case "GenericIntID":
                        if (prop.CurrentValueEqualsDefaultValue())
                            break;

                        // GenericIntID is exported only for NFRC questions, as the NFRCFields name
                        // under NfrcField, which import turns back into the integer.
                        if (srq.Type == SimpleRuleQuestionTypes.NFRCFieldValue)
                        {
                            // Special case.

                            writer.WriteElementString("NfrcField", ((NFRCFields)prop.GetCurrentValue()).ToString());
                        }
                        else
                        {
                            prop.ThrowNotImplementedForRuleExport(ruleID);
                        }
                        break;

                    case "DimensionID":
                        // An ID is exported only through its name; a non-default ID without a name
                        // stops the export rather than writing an ID that import could not
                        // resolve.
                        if (prop.CurrentValueEqualsDefaultValue() || !string.IsNullOrEmpty(srq.DimensionName))
                            break;

                        throw new ApplicationException(string.Format(Strings.RuleExportFailedBadSupportRecordID,
                            ruleID, prop.Name, prop.GetCurrentValue().ToString()));

                    case "GroupID":
                        if (prop.CurrentValueEqualsDefaultValue() || !string.IsNullOrEmpty(srq.GroupName))
                            break;

                        throw new ApplicationException(string.Format(Strings.RuleExportFailedBadSupportRecordID,
                            ruleID, prop.Name, prop.GetCurrentValue().ToString()));

                    case "ExtensibleMullQuestionID":
                    case "LayoutQuestionId":
                    case "QuestionID":
                        if (prop.CurrentValueEqualsDefaultValue() || !string.IsNullOrEmpty(srq.QuestionName))
                            break;

                        throw new ApplicationException(string.Format(Strings.RuleExportFailedBadSupportRecordID,
                            ruleID, prop.Name, prop.GetCurrentValue().ToString()));

                    default:
                        prop.ThrowNotImplementedForRuleExport(ruleID);
                        break;
                }
            }

            writer.WriteEndElement();
        }

        #endregion

        #region Importing

        /// <summary>
        /// Load rules from a PKRules node.
        /// </summary>
        /// <param name="rulesNode"></param>
        /// <returns></returns>
        private RuleDefinitionList LoadRulesFromXML(XmlElement rulesNode)
        {
            // PKRules, RuleType= required, PriceBookName= optional required for pricing rules, only valid for pricing rules.

            SimpleRuleTypes ruleType = 0;

            // RuleType is the only root attribute used; the other known attributes are accepted
            // and ignored, and an unknown one throws.
            foreach (XmlAttribute attr in rulesNode.Attributes)
            {
                if (attr.Name == "RuleType")
                {
                    // Enum.Parse throws on an unknown name, and LoadExportedRules reports that as
                    // a failed load.
                    ruleType = (SimpleRuleTypes)Enum.Parse(typeof(SimpleRuleTypes), attr.Value);
                }
                else if (attr.Name == "PriceBookName")
                {
                    // ignore
                }
                else if (attr.Name == "DrawingParametricName")
                {
                    // ignore
                }
                else if (attr.Name == "TargetName")
                {
                    // ignore
                }
                else if (attr.Name == "TargetID")
                {
                    // ignore
                }
                else
                {
                    ThrowUnexpectedAttributeException(attr, rulesNode, -1);
                }
            }

            // The variable stays 0 only when no RuleType attribute was present.
            if (ruleType == 0)
            {
                throw new ApplicationException(string.Format(Strings.RuleImportFailedMissingAttribute,
                    "RuleType", rulesNode.Name));
            }

            if (!IsImplemented(ruleType))
            {
                throw new NotImplementedException(string.Format(Strings.RuleImportFailedInvalidRuleType,
                    ruleType.ToString()));
            }
            // A file exported from a list of another rule type is refused, because its action
            // members would not match this list's blank rule.
            if (ruleType != DataAccess.GetListRuleType())
            {
                throw new ApplicationException(string.Format(Strings.RuleImportFailedMismatchedRuleType,
                    DataAccess.GetListRuleType().ToString(), ruleType.ToString()));
            }

            return LoadRulesOrSubRuleFromXML(rulesNode);
        }

        /// <summary>
        /// Load rules or a sub rule from a PKRules or SubRules node.
        /// </summary>
        /// <param name="rulesNode"></param>
        /// <returns></returns>
        private RuleDefinitionList LoadRulesOrSubRuleFromXML(XmlElement rulesNode)
        {
            RuleDefinitionList rules = new RuleDefinitionList();

            // Only PKRule children are allowed; anything else throws, naming the parent element.
            foreach (XmlElement childXML in GetChildElements(rulesNode))
            {
                if (childXML.Name == "PKRule")
                {
                    // Always initialize rule to have non-null ActionInformation so that all 
                    // elements read in can safely initialize the ActionInformation sub-types
                    // they need.

                    RuleDefinition rule = GetNewRuleForCurrentList();

                    // Import rule level attributes, being safe about only importing rule level
                    // attributes.

                    foreach (XmlAttribute attr in childXML.Attributes)
                    {
                        switch (attr.Name)
                        {
                            case "RuleID":
                                // int.Parse throws on non-numeric text; an unknown attribute
                                // throws with whatever rule ID has been read so far, which depends
                                // on attribute order.
                                rule.RuleID = int.Parse(attr.Value);
                                break;

                            case "IsGroup":
                                // bool.Parse accepts the True or False text written by export, in
                                // any letter case.
                                rule.IsGroup = bool.Parse(attr.Value);
                                break;

                            default:
                                ThrowUnexpectedAttributeException(attr, childXML, rule.RuleID);
                                break;
                        }
                    }
                    // Read through rule level elements.

                    bool hasActionInfo = false;
                    // Elements can appear in any order; each is dispatched by name, and any
                    // unrecognised name must match a public member of RuleDefinition.
                    foreach (XmlElement ruleChildXML in GetChildElements(childXML))
                    {
                        switch (ruleChildXML.Name)
                        {
                            case "ActionInformation":
                                LoadActionFromXML(ruleChildXML, rule);
                                hasActionInfo = true;
                                break;

                            case "ConditionInformation":
                            {
                                List<SimpleRule> cases = new List<SimpleRule>();
                                foreach (XmlElement caseXML in GetChildElements(ruleChildXML))
                                {
                                    if (caseXML.Name == "Case")
                                    {
                                        cases.Add(LoadConditionCaseFromXML(caseXML, rule.RuleID));
                                    }
                                    else
                                    {
                                        ThrowUnexpectedElementException(caseXML, ruleChildXML, rule.RuleID);
                                    }
                                }

                                // An empty ConditionInformation leaves the blank rule's condition
                                // in place.
                                if (cases.Count > 0)
                                {
                                    // The last Case becomes the main condition with action None,
                                    // and the earlier cases become its OrRules with GoToElseIf.
                                    // For example, cases A, B, C give main C with OrRules A, B, in
                                    // that order.
                                    rule.ConditionInformation = cases[cases.Count - 1];
                                    rule.ConditionInformation.Action = SRActions.None;
                                    rule.ConditionInformation.OrRules = new SimpleRuleList();
                                    if (cases.Count > 1)
                                    {
                                        for (int i = 0; i < cases.Count - 1; ++i)
                                        {
                                            cases[i].Action = SRActions.GoToElseIf;
                                            rule.ConditionInformation.OrRules.Add(cases[i]);
                                        }
                                    }

                                    // Update RuleOrder since SimpleRule does not serialize this member.
                                    int idx = 1;
                                    // Condition order is numbered from 1 across the flattened
                                    // conditions of the whole rule.
                                    foreach (var c in rule.AllConditionsAsFlatList)
                                    {
                                        c.RuleOrder = idx;
                                        idx += 1;
                                    }
                                }

                                break;
                            }

                            case "SubRules":
                                // Subrules are read recursively; groups without subrules are
                                // already dropped from the returned list.
                                rule.SubRules = LoadRulesOrSubRuleFromXML(ruleChildXML);
                                break;

                            default:
                                // Elements not named above are set by reflection from their text,
                                // using DefaultRule for empty-string handling; a name that matches
                                // no member throws.
                                PropertyOrField prop = PropertyOrField.GetPublicInstancePropertyOrField(rule, DefaultRule, ruleChildXML.Name);
                                if (prop != null)
                                {
                                    prop.SetCurrentValueFromExportString(ruleChildXML.InnerText);
                                    break;
                                }
                                else
                                {
                                    ThrowUnexpectedElementException(ruleChildXML, childXML, rule.RuleID);
                                }
                                break;
                        }
                    }

                    // Run validations to ensure that the rule is proper, and if not, throw an exception in a general place.

                    bool hasChildRule = rule.SubRules != null && rule.SubRules.Count > 0;

                    // If rule is a group and has no subrules, then it is skipped.
                    // If rule is a group and has subrules, then ensure that they have no actioninformation either:

                    if (rule.IsGroup && !hasChildRule)
                    {
                        // Empty groups are dropped silently; continue also skips this iteration's
                        // progress tick and cancel check.
                        continue;
                    }
                    else if (!rule.IsGroup && hasChildRule)
                    {
                        // Only groups may hold subrules.
                        throw new ApplicationException(string.Format(Strings.RuleImportFailedRuleHasChildren,
                            rule.RuleID));
                    }
                    else if (!rule.IsGroup && !hasActionInfo)
                    {
                        // A plain rule must carry an action element; groups are refused one
                        // earlier, in LoadActionFromXML.
                        ThrowMissingElementException("ActionInformation", childXML, rule.RuleID);
                    }

                    rules.Add(rule);

                    IncreaseProgress();
                }
                else
                {
                    ThrowUnexpectedElementException(childXML, rulesNode, -1);
                }

                // Cancelling stops reading further siblings, and LoadExportedRules then discards
                // the result.
                if (IsCanceled())
                    break;
            }

            return rules;
        }

        /// <summary>
        /// Load an Action from the XML import file.
        /// </summary>
        /// <param name="actNode"></param>
        /// <param name="rule"></param>
        private void LoadActionFromXML(XmlElement actNode, RuleDefinition rule)
        {
            // Groups may not carry an action; the check throws on the first ActionInformation
            // element of a group.
            if (rule.IsGroup)
            {
                throw new ApplicationException(string.Format(Strings.RuleImportFailedGroupHasAction, rule.RuleID));
            }

            // The blank rule supplies the action object, so reaching this means the list's rule
            // type gave no action.
            if (rule.ActionInformation == null)
            {
                throw new NotImplementedException(string.Format(
                    "Rule {0} has an ActionInformation node yet has no ActionInformation object.", rule.RuleID));
            }

            foreach (XmlElement xml in GetChildElements(actNode))
            {
                switch (xml.Name)
                {
                    case "TargetQuestion":
                        rule.ActionInformation.TargetQuestion = LoadSimpleRuleQuestionFromXML(xml, rule.RuleID);
                        break;

                    case "TargetSeriesBackendName":
                        // Name elements are turned back into IDs of the target database, and
                        // GetMatchingIDOrThrowException requires exactly one match.
                        rule.ActionInformation.TargetSeries =
                            GetMatchingIDOrThrowException(DataAccess.GetSeriesIDs(xml.InnerText),
                            "series", "BackendName=" + xml.InnerText, rule.RuleID);
                        break;

                    case "CustomActionFunctionName":
                        // Support records are found by name, and both the ID member and the record
                        // object member are set; CustomAction is named explicitly, as on export.
                        LoadSupportRecordFromName(rule.ActionInformation, xml, "CustomAction",
                            DataAccess.GetCustomActionFunctionIDs,
                            DataAccess.GetCustomActionFunction,
                            rule.RuleID);
                        break;
                    case "RuleLookupTableName":
                        LoadSupportRecordFromName(rule.ActionInformation, xml, "RuleLookup",
                            DataAccess.GetRuleLookupTableIDs,
                            DataAccess.GetRuleLookupTable,
                            rule.RuleID);
                        break;
                    case "TargetPriceModName":
                        LoadSupportRecordFromName(rule.ActionInformation, xml, null,
                            DataAccess.GetPriceModIDs,
                            DataAccess.GetPriceMod,
                            rule.RuleID);
                        break;
                    case "ValuePriceModName":
                        LoadSupportRecordFromName(rule.ActionInformation, xml, null,
                            DataAccess.GetPriceModIDs,
                            DataAccess.GetPriceMod,
                            rule.RuleID);
                        break;
                    case "ValuePricingVariableName":
                        LoadSupportRecordFromName(rule.ActionInformation, xml, null,
                            DataAccess.GetPricingVariableIDs,
                            DataAccess.GetPricingVariable,
                            rule.RuleID);
                        break;
                    case "ValuePricingLookupName":
                        LoadSupportRecordFromName(rule.ActionInformation, xml, null,
                            DataAccess.GetPricingLookupIDs,
                            DataAccess.GetPricingLookup,
                            rule.RuleID);
                        break;
                    case "CustomValueFunctionName":
                        LoadSupportRecordFromName(rule.ActionInformation, xml, null,
                            DataAccess.GetCustomValueFunctionIDs,
                            DataAccess.GetCustomValueFunction,
                            rule.RuleID);
                        break;
                    case "StepSetName":
                        LoadSupportRecordFromName(rule.ActionInformation, xml, null,
                            DataAccess.GetStepSetIDs,
                            DataAccess.GetStepSet,
                            rule.RuleID);
                        break;
                    case "TargetPriceBookName":
                        ((PricingRuleAction)rule.ActionInformation).TargetPriceBookID =
                            GetMatchingIDOrThrowException(DataAccess.GetPriceBookIDs(xml.InnerText),
                            "price book", "Name=" + xml.InnerText, rule.RuleID);
                        break;

                    case "ParameterLookupTableName":
                        // Parameter lookup tables are resolved against the rule lookup table list.
                        LoadSupportRecordFromName(rule.ActionInformation, xml, null,
                            DataAccess.GetRuleLookupTableIDs,
                            DataAccess.GetRuleLookupTable,
                            rule.RuleID);
                        break;

                    case "DetailDrawingName":
                        // The drawing objects are fetched from the support records after the name
                        // has been resolved to a single ID.
                        int ddNameID = GetMatchingIDOrThrowException(DataAccess.GetDetailDrawingIDs(xml.InnerText),
                            "detail drawing", "Name=" + xml.InnerText, rule.RuleID);
                        (rule.ActionInformation as DetailDrawingDrawingRuleAction).DetailDrawing =
                            DataAccess.GetDetailDrawing(ddNameID);
                        break;

                    case "DrawingParametricName":
                        int dpNameID = GetMatchingIDOrThrowException(DataAccess.GetDrawingParametricIDs(xml.InnerText),
                            "drawing parametric", "BackendName=" + xml.InnerText, rule.RuleID);
                        (rule.ActionInformation as SetParametricDrawingRuleAction).DrawingParametric =
                            DataAccess.GetDrawingParametric(dpNameID);
                        break;

                    case "DrawingParameterName":
                        int paNameID = GetMatchingIDOrThrowException(DataAccess.GetDrawingParameterIDs(xml.InnerText),
                            "drawing parameter", "BackendName=" + xml.InnerText, rule.RuleID);
                        (rule.ActionInformation as SetParameterValueDrawingRuleAction).DrawingParameter =
                            DataAccess.GetDrawingParameter(paNameID);
                        break;

                    case "TargetEntryDoorGroupName":
                        // Only the ID is stored for entry door groups.
                        int eNameID = GetMatchingIDOrThrowException(DataAccess.GetEntryDoorGroupIDs(xml.InnerText),
                            "entry door group", "Name=" + xml.InnerText, rule.RuleID);
                        (rule.ActionInformation as EntryDoorRuleAction).TargetEntryDoorGroupID = eNameID;
                        break;
                        
                    case "LookupTableName":
                        LoadSupportRecordFromName(rule.ActionInformation, xml, null,
                            DataAccess.GetBomLookupTableIDs,
                            DataAccess.GetBomLookupTable,
                            rule.RuleID);
                        break;

                    case "BomVirtualFunction":
                        // Parsed as an XElement for its child lookups. Only FunctionName is used
                        // to find the record; the exported Name and ID are not read.
                        XElement bomFunction = XElement.Parse(xml.OuterXml);
                        int bNameID = GetMatchingIDOrThrowException(DataAccess.GetBomVirtualFunctionIDs(bomFunction.Element("FunctionName").Value),
                            "bom virtual function", bomFunction.Element("FunctionName").Value, rule.RuleID);
                        BOMRuleAction cast = rule.ActionInformation as BOMRuleAction;
                        // For a non-BOM action the function is still looked up, but nothing is
                        // assigned.
                        if (cast != null)
                        {
                            cast.VirtualFunction = DataAccess.GetBomVirtualFunction(bNameID);
                            cast.VirtualFunctionID = cast.VirtualFunction.ID;
                            bomFunction = bomFunction.Element("Arguments");
                            if (bomFunction != null)
                            {
                                // Argument order follows the Arg elements in the document, which
                                // export writes in array order.
                                cast.VirtualFunctionArgs = bomFunction.Descendants().Where(x => x.Name == "Arg").Select(x => x.Value).ToArray();
                            }
                        }
                        break;

                    // Ignored, since this is recorded + handled in the target priceBookName node and  the rule.PriceBookID field.
                    case "PriceBookID":
                        break;

                    default:
                        // Other names are set by reflection on the action, with
                        // DefaultRule.ActionInformation as the default baseline.
                        PropertyOrField prop = PropertyOrField.GetPublicInstancePropertyOrField(rule.ActionInformation, DefaultRule.ActionInformation, xml.Name);
                        if (prop != null)
                        {
                            prop.SetCurrentValueFromExportString(xml.InnerText);
                            // A Multiplier element marks the multiplier as present on pricing
                            // actions, so an absent element still means no multiplier; on other
                            // rule types the value is set but the import then throws.
                            if (prop.Name == "Multiplier")
                            {
                                if (RuleDefinition.IsPricingRule(rule.RuleType))
                                {
                                    ((PricingRuleAction)rule.ActionInformation).MultiplierExists = true;
                                    break;
                                }
                                else
                                {
                                    ThrowUnexpectedElementException(xml, actNode, rule.RuleID);
                                    break;
                                }
                            }
                        }
                        else
                        {
                            ThrowUnexpectedElementException(xml, actNode, rule.RuleID);
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Import-side counterpart of WriteNameForSupportRecord: it strips "Name" from the element
        /// name and sets both the ID member and the record member.
        /// </summary>
        private void LoadSupportRecordFromName(
            object ruleActionCondition,
            XmlElement recordNameElement,
            string recordProp,
            Func<string, List<int>> getIDs,
            Func<int, object> getRecord,
            int ruleID)
        {
            // Convention is to have no prefix for the record name, but the same naming convention in the database,
            // e.g. a CustomActionFunctionIDName for an CustomActionFunctionID.

            string specificRecordPropName = recordNameElement.Name.Substring(0, recordNameElement.Name.Length - "Name".Length);
            string specificRecordIDName = specificRecordPropName + "ID";

            if (recordProp == null)
                recordProp = specificRecordPropName;

            string specName = recordNameElement.InnerText;

            // Zero or several records with this name stop the import, naming the rule and the
            // lookup key.
            int specID = GetMatchingIDOrThrowException(getIDs(specName), specificRecordPropName, "Name=" + specName, ruleID);

            object spec = getRecord(specID);

            // The members are set through reflection by name, and a name that matches no public
            // member is silently skipped.
            PropertyOrField.SetPublicInstancePropertyOrField(ruleActionCondition, specificRecordIDName, specID);
            PropertyOrField.SetPublicInstancePropertyOrField(ruleActionCondition, recordProp, spec);
        }

        private SimpleRule LoadConditionCaseFromXML(XmlElement caseNode, int ruleID)
        {
            // A Case may contain only Condition elements.
            List<SimpleRule> conds = new List<SimpleRule>();
            foreach (XmlElement condXML in GetChildElements(caseNode))
            {
                if (condXML.Name == "Condition")
                {
                    conds.Add(LoadConditionFromXML(condXML, ruleID));
                }
                else
                {
                    ThrowUnexpectedElementException(condXML, caseNode, ruleID);
                }
            }

            if (conds.Count == 0)
            {
                throw new ApplicationException(string.Format(
                    Strings.RuleImportFailedConditionCaseWithoutConditions, ruleID));
            }

            // The last condition becomes the case and the earlier ones are ANDed onto it. For
            // example, X, Y, Z give case Z with AndedRules X, Y, each with action And; the caller
            // later replaces the case's GoToElseIf action when it becomes the main condition.
            SimpleRule ret = conds[conds.Count - 1];
            ret.AndedRules = new SimpleRuleList();
            ret.Action = SRActions.GoToElseIf;
            if (conds.Count > 1)
            {
                // Last one in the list is added as is.
                for (int i = 0; i < conds.Count - 1; ++i)
                {
                    conds[i].Action = SRActions.And;
                    ret.AndedRules.Add(conds[i]);
                }
            }

            return ret;
        }

        private SimpleRule LoadConditionFromXML(XmlElement condNode, int ruleID)
        {
            // Each condition starts with default condition types and the list's rule type, so
            // elements that are absent keep those values.
            SimpleRule condition = new SimpleRule();
            condition.ConditionTypes = SimpleRuleConditionDesignations.GetDefault();
            condition.RuleType = DataAccess.GetListRuleType();

            foreach (XmlElement xml in GetChildElements(condNode))
            {
                switch (xml.Name)
                {
                    case "Question":
                        condition.Source = LoadSimpleRuleQuestionFromXML(xml, ruleID);
                        break;

                    case "ConditionTypes":
                        // The condition types object created just above is filled in place.
                        LoadConditionTypesFromXML(xml, condition.ConditionTypes, ruleID);
                        break;

                    case "QuoteEffectiveDate":

                        DateTime date;
                        // Only the exact export pattern is accepted; any other text stops the
                        // import with the rule ID and the raw value.
                        if (DateTime.TryParseExact(xml.InnerText, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out date))
                            condition.QuoteEffectiveDate = date;
                        else
                            throw new ApplicationException(string.Format(Strings.RuleImportFailedInvalidQuoteEffectiveDate,
                                ruleID, xml.InnerText));

                        break;

                    case "SeriesBackendName":
                        condition.SeriesID =
                            GetMatchingIDOrThrowException(DataAccess.GetSeriesIDs(xml.InnerText), "series", "BackendName="
                            + xml.InnerText, ruleID);
                        break;

                    case "ProductGroupName":
                        // The name is kept alongside the resolved ID, because export writes the
                        // name from the condition.
                        condition.ProductGroupName = xml.InnerText;

                        condition.ProductGroupID =
                            GetMatchingIDOrThrowException(DataAccess.GetProductGroupIDs(xml.InnerText),
                            "product group", "Name=" + xml.InnerText, ruleID);
                        break;

                    case "CustomConditionFunctionName":
                        LoadSupportRecordFromName(condition, xml, null,
                            DataAccess.GetCustomConditionFunctionIDs,
                            DataAccess.GetCustomConditionFunction,
                            ruleID);
                        break;

                    case "CustomCalculationName":
                        int ccID = GetMatchingIDOrThrowException(DataAccess.GetCustomCalculationIDs(xml.InnerText),
                            "custom calculation", "Name=" + xml.InnerText, ruleID);
                        condition.CustomCalculation = DataAccess.GetCustomCalculation(ccID);
                        break;

                    case "PKClientGrouping":
                    {
                        string groupType = null;
                        string groupBackendName = null;
                        foreach (XmlElement subXML in GetChildElements(xml))
                        {
                            switch (subXML.Name)
                            {
                                case "GroupType":
                                    groupType = subXML.InnerText;
                                    break;
                                case "GroupBackendName":
                                    groupBackendName = subXML.InnerText;
                                    break;
                                default:
                                    ThrowUnexpectedElementException(subXML, xml, ruleID);
                                    break;
                            }
                        }
                        // Both parts are required, because the lookup matches on the type and the
                        // backend name together.
                        if (groupType == null)
                        {
                            ThrowMissingElementException("GroupType", xml, ruleID);
                            break;
                        }
                        if (groupBackendName == null)
                        {
                            ThrowMissingElementException("GroupBackendName", xml, ruleID);
                            break;
                        }

                        var recordID = GetMatchingIDOrThrowException(DataAccess.GetPKClientGroupingIDs(groupType, groupBackendName),
                            "PK client grouping", "Type=" + groupType + ", BackendName=" + groupBackendName, ruleID);
                        condition.PKClientGroupingID = recordID;
                        break;
                    }
                    case "Client":
                    case "ClientGrouping":
                    {
                        ClientInfoForRule clientInfo = new ClientInfoForRule();
                        foreach (XmlElement subXML in GetChildElements(xml))
                        {
                            switch (subXML.Name)
                            {
                                case "IntegrationID":
                                    clientInfo.IntegrationID = subXML.InnerText;
                                    break;
                                case "IntegrationID2":
                                    clientInfo.IntegrationID2 = subXML.InnerText;
                                    break;
                                case "ID":
                                    // The GUID is parsed strictly, and bad text stops the import
                                    // with both element names.
                                    clientInfo.ID = ParseGuidOrThrowException(subXML, xml, ruleID);
                                    break;
                                default:
                                    ThrowUnexpectedElementException(subXML, xml, ruleID);
                                    break;
                            }
                        }
                        // The name and grouping type are filled in from the database lists by
                        // matching ID and integration IDs; with no match, the name stays unset.
                        if (xml.Name == "Client")
                        {
                            DataAccess.FillClientName(clientInfo);
                            condition.Client = clientInfo;
                        }
                        else
                        {
                            DataAccess.FillClientGroupingName(clientInfo);
                            condition.ClientGrouping = clientInfo;
                        }
                        break;
                    }
                    case "ConditionTargetFilterRule":
                        condition.ConditionTargetFilterRule = LoadConditionFromXML(xml, ruleID);
                        // The nested filter condition gets the action that marks it as a target
                        // filter.
                        condition.ConditionTargetFilterRule.Action = SRActions.ConditionTargetFilter;
                        break;

                    case "DetailDrawingName":
                        condition.DetailDrawingID =
                            GetMatchingIDOrThrowException(DataAccess.GetDetailDrawingIDs(xml.InnerText), "detail drawing",
                            "Name=" + xml.InnerText, ruleID);
                        break;

                    case "TargetBaseUnitName":
                        LoadSupportRecordFromName(condition, xml, null,
                            DataAccess.GetBaseUnitIDs,
                            DataAccess.GetBaseunit,
                            ruleID);
                        break;
                    case "TargetAssemblyName":
                        LoadSupportRecordFromName(condition, xml, null,
                            DataAccess.GetBomAssemblyIDs,
                            DataAccess.GetBomAssembly,
                            ruleID);
                        break;
                    case "TargetPartName":
                        LoadSupportRecordFromName(condition, xml, null,
                            DataAccess.GetBomPartIDs,
                            DataAccess.GetBomPart,
                            ruleID);
                        break;

                    default:
                        // Remaining names are set by reflection against DefaultCondition; an
                        // unknown name throws.
                        PropertyOrField prop = PropertyOrField.GetPublicInstancePropertyOrField(condition, DefaultCondition, xml.Name);
                        if (prop != null)
                        {
                            prop.SetCurrentValueFromExportString(xml.InnerText);
                        }
                        else
                        {
                            ThrowUnexpectedElementException(xml, condNode, ruleID);
                        }
                        break;
                }
            }

            return condition;
        }

        private void LoadConditionTypesFromXML(XmlElement conditionTypesNode, SimpleRuleConditionDesignations conditionTypes, int ruleID)
        {
            foreach (XmlElement xml in GetChildElements(conditionTypesNode))
            {
                // Every child name must be a public member of the condition types object, or the
                // import stops.
                PropertyOrField prop = PropertyOrField.GetPublicInstancePropertyOrField(conditionTypes, DefaultCondition.ConditionTypes, xml.Name);
                if (prop != null)
                {
                    prop.SetCurrentValueFromExportString(xml.InnerText);
                }
                else
                {
                    ThrowUnexpectedElementException(xml, conditionTypesNode, ruleID);
                }
            }
        }

        private SimpleRuleQuestion LoadSimpleRuleQuestionFromXML(XmlElement node, int ruleID)
        {
            SimpleRuleQuestion question = new SimpleRuleQuestion();
            // The ID starts at -1; only the name-resolved IDs below are filled in.
            question.ID = -1;
            foreach (XmlAttribute attr in node.Attributes)
            {
                if (attr.Name == "Type")
                {
                    try
                    {
                        // An unknown type name is rethrown with the element name and the rule ID.
                        question.Type = (SimpleRuleQuestionTypes)Enum.Parse(typeof(SimpleRuleQuestionTypes), attr.Value);
                    }
                    catch
                    {
                        throw new ApplicationException(string.Format(Strings.RuleImportFailedUnrecognizedQuestionType,
                            attr.Value, node.Name, ruleID));
                    }
                }
                else
                {
                    ThrowUnexpectedAttributeException(attr, node, ruleID);
                }
            }

            if (question.Type == SimpleRuleQuestionTypes.None)
            {
                ThrowMissingAttributeException("Type", node, ruleID);
            }

            // Only these question types can be imported; any other type stops the import.
            switch (question.Type)
            {
                case SimpleRuleQuestionTypes.WindowQuestionValue:
                case SimpleRuleQuestionTypes.TemplateQuestionValue:
                case SimpleRuleQuestionTypes.WindowWrappingQuestionValue:
                case SimpleRuleQuestionTypes.GrilleAppQuestionValue:
                case SimpleRuleQuestionTypes.GrillePatternQuestionValue:
                case SimpleRuleQuestionTypes.GrilleAppValue:
                case SimpleRuleQuestionTypes.GrillePatternValue:
                case SimpleRuleQuestionTypes.LayoutQuestionValue:
                case SimpleRuleQuestionTypes.MullQuestionValue:
                case SimpleRuleQuestionTypes.NFRCFieldValue:
                case SimpleRuleQuestionTypes.WindowDimensionValue:
                case SimpleRuleQuestionTypes.WindowGroupDimensionValue:
                case SimpleRuleQuestionTypes.WindowSetDimensionValue:
                    break;
                default:
                    throw new NotImplementedException(string.Format(Strings.RuleImportFailedUnimplementedQuestionType,
                        question.Type.ToString(), node.Name, ruleID));
            }

            foreach (XmlElement xml in GetChildElements(node))
            {
                PropertyOrField prop;
                // NfrcField holds an NFRCFields name, which is converted to its integer and stored
                // in GenericIntID, reversing the export.
                if (xml.Name == "NfrcField")
                {
                    prop = PropertyOrField.GetPublicInstancePropertyOrField(question, DefaultQuestion, "GenericIntID");
                    if (prop == null)
                    {
                        ThrowUnexpectedElementException(xml, node, ruleID);
                    }

                    NFRCFields val;
                    if (!Enum.TryParse<NFRCFields>(xml.InnerText, out val))
                    {
                        ThrowUnexpectedElementException(xml, node, ruleID);
                    }

                    prop.SetCurrentValueFromExportString(((int)val).ToString());
                }
                else
                {
                    prop = PropertyOrField.GetPublicInstancePropertyOrField(question, DefaultQuestion, xml.Name);
                    if (prop != null)
                    {
                        prop.SetCurrentValueFromExportString(xml.InnerText);
                    }
                    else
                    {
                        ThrowUnexpectedElementException(xml, node, ruleID);
                    }
                }
            }

            // The name resolutions run after all elements have been read, and the group is
            // resolved before the question, because the question lookup needs the GroupID.
            switch (question.Type)
            {
                // Group name+ID needed:
                case SimpleRuleQuestionTypes.WindowQuestionValue:
                case SimpleRuleQuestionTypes.WindowWrappingQuestionValue:
                    if (string.IsNullOrEmpty(question.GroupName))
                    {
                        ThrowMissingElementException("GroupName", node, ruleID);
                    }
                    else
                    {
                        question.GroupID = GetMatchingIDOrThrowException(DataAccess.GetQuestionGroupIDs(
                            question.Type, question.GroupName),
                            "question group", "BackendName=" + question.GroupName, ruleID);
                    }
                    break;
            }

            switch (question.Type)
            {
                // Question name+ID needed:
                case SimpleRuleQuestionTypes.WindowQuestionValue:
                case SimpleRuleQuestionTypes.WindowWrappingQuestionValue:
                    // Can possibly skip question name for group questions.
                    if (!question.QuestionGroupOnly)
                    {
                        if (string.IsNullOrEmpty(question.QuestionName))
                        {
                            ThrowMissingElementException("QuestionName", node, ruleID);
                        }
                        else
                        {
                            question.QuestionID = GetMatchingIDOrThrowException(DataAccess.GetQuestionIDs(
                                question.Type, question.GroupID, question.QuestionName),
                                "question", "GroupBackendName=" + question.GroupName + ", QuestionBackendName="
                                + question.QuestionName, ruleID);
                        }
                    }
                    break;

                case SimpleRuleQuestionTypes.GrilleAppQuestionValue:
                case SimpleRuleQuestionTypes.GrillePatternQuestionValue:
                case SimpleRuleQuestionTypes.LayoutQuestionValue:
                    // No group to specify
                    if (string.IsNullOrEmpty(question.QuestionName))
                    {
                        ThrowMissingElementException("QuestionName", node, ruleID);
                    }
                    else
                    {
                        // These question lists are not grouped, so the lookup uses an empty group
                        // GUID.
                        Guid questionID = GetMatchingIDOrThrowException(DataAccess.GetQuestionIDs(
                            question.Type, Guid.Empty, question.QuestionName),
                            "question", "BackendName=" + question.QuestionName, ruleID);

                        question.QuestionID = questionID;
                    }
                    break;

                // Question name+ID needed from mull questions
                case SimpleRuleQuestionTypes.MullQuestionValue:
                    if (string.IsNullOrEmpty(question.QuestionName))
                    {
                        ThrowMissingElementException("QuestionName", node, ruleID);
                    }
                    else
                    {
                        question.ExtensibleMullQuestionID = (int)GetMatchingIDOrThrowException(DataAccess.GetExtensibleMullQuestionIDs(
                            question.QuestionName),
                            "question", "BackendName=" + question.QuestionName, ruleID);
                    }
                    break;
                // Dimension name + id needed.
                case SimpleRuleQuestionTypes.WindowDimensionValue:
                case SimpleRuleQuestionTypes.WindowGroupDimensionValue:
                case SimpleRuleQuestionTypes.WindowSetDimensionValue:
                    if (string.IsNullOrEmpty(question.DimensionName))
                    {
                        ThrowMissingElementException("DimensionName", node, ruleID);
                    }
                    else
                    {
                        // Dimensions are resolved against the dimension name lists for the
                        // question type.
                        question.DimensionID = (Guid)GetMatchingIDOrThrowException(DataAccess.GetDimensionIDs(
                            question.Type, question.DimensionName),
                            "dimension", "BackendName=" + question.DimensionName, ruleID);
                    }
                    break;
            }

            switch (question.Type)
            {
                // Answer Value+Name needed:
                case SimpleRuleQuestionTypes.GrilleAppValue:
                case SimpleRuleQuestionTypes.GrillePatternValue:

                    // An AnswerValue is required. "-1" is kept as it is; any other value is
                    // replaced by the ID found for AnswerName, so the numeric value in the file is
                    // ignored.
                    if (string.IsNullOrEmpty(question.AnswerValue))
                        ThrowMissingElementException("AnswerValue", node, ruleID);

                    if (question.AnswerValue != "-1")
                    {
                        // Prefer to use name over value, if name is present.
                        if (string.IsNullOrEmpty(question.AnswerName))
                        {
                            ThrowMissingElementException("AnswerName", node, ruleID);
                        }
                        else
                        {
                            int answerValue = GetMatchingIDOrThrowException(DataAccess.GetGrilleIDs(
                                question.Type, question.AnswerName), "grille app / grille pattern",
                                "DisplayName=" + question.AnswerName, ruleID);
                            question.AnswerValue = answerValue.ToString();
                        }
                    }
                    break;
            }

            return question;
        }

        #region Base XML Utility Functions

        /// <summary>
        /// Returns the child elements of the specified parent XML node.
        /// </summary>
        /// <param name="parent"></param>
        /// <returns></returns>
        private static IEnumerable<XmlElement> GetChildElements(XmlNode parent)
        {
            // Only element nodes are yielded, skipping the whitespace nodes kept by
            // PreserveWhitespace as well as comments and text; the list is produced lazily.
            foreach (XmlNode childNode in parent.ChildNodes)
                if (childNode.NodeType == XmlNodeType.Element)
                    yield return (XmlElement)childNode;
        }

        #endregion

        #region Fail Helpers

        private static Guid ParseGuidOrThrowException(XmlElement guidNode, XmlElement parentNode, int ruleID)
        {
            try
            {
                // Any parse failure becomes an ApplicationException naming the rule, both element
                // names and the text.
                return new Guid(guidNode.InnerText);
            }
            catch
            {
                throw new ApplicationException(string.Format(Strings.RuleImportFailedInvalidGUID,
                    ruleID, parentNode.Name, guidNode.Name, guidNode.InnerText));
            }
        }

        private static T GetMatchingIDOrThrowException<T>(List<T> matches, string recordType, string keys, int ruleID)
        {
            // Requires exactly one match: none means the support record is missing and several
            // mean the name is ambiguous, and both stop the import with the lookup keys.
            if (matches.Count == 0)
            {
                throw new ApplicationException(string.Format(Strings.RuleImportFailedMissingSupportRecord,
                    ruleID, recordType, keys));
            }
            else if (matches.Count > 1)
            {
                throw new ApplicationException(string.Format(Strings.RuleImportFailedDuplicateSupportRecords,
                    ruleID, recordType, keys));
            }
            return matches[0];
        }

        private static void ThrowMissingElementException(string missingNodeName, XmlElement parentNode, int ruleID)
        {
            // The rule ID is added to the message only when positive, so list-level failures,
            // which pass -1, omit it; these helpers always throw and never return.
            string msg = string.Format(Strings.RuleImportFailedMissingElement, missingNodeName, parentNode.Name);
            if (ruleID > 0)
                msg += " " + string.Format(Strings.RuleImportExportFailedRuleID, ruleID);
            throw new NotImplementedException(msg);
        }

        private static void ThrowMissingAttributeException(string missingNodeName, XmlElement parentNode, int ruleID)
        {
            string msg = string.Format(Strings.RuleImportFailedMissingAttribute, missingNodeName, parentNode.Name);
            if (ruleID > 0)
                msg += " " + string.Format(Strings.RuleImportExportFailedRuleID, ruleID);
            throw new NotImplementedException(msg);
        }

        private static void ThrowUnexpectedElementException(XmlElement childNode, XmlElement parentNode, int ruleID)
        {
            string msg = string.Format(Strings.RuleImportFailedUnexpectedElement, childNode.Name, parentNode.Name);
            if (ruleID > 0)
                msg += " " + string.Format(Strings.RuleImportExportFailedRuleID, ruleID);
            throw new NotImplementedException(msg);
        }

        private static void ThrowUnexpectedAttributeException(XmlAttribute attr, XmlElement parentNode, int ruleID)
        {
            string msg = string.Format(Strings.RuleImportFailedUnexpectedAttribute, attr.Name, parentNode.Name);
            if (ruleID > 0)
                msg += " " + string.Format(Strings.RuleImportExportFailedRuleID, ruleID);
            throw new NotImplementedException(msg);
        }

        private static void ThrowUnimplementedActionSubclassException(ActionInformation action)
        {
            throw new NotImplementedException(string.Format(Strings.RuleImportFailedUnimplementedActionType,
                    action.GetType().FullName));
        }

        #endregion

        #endregion

        #region Locking

        /// <summary>
        /// Acquires locks on the node.
        /// </summary>
        private string AcquireLocks(ARuleNode node, bool skipDetailsLock, bool export)
        {
            // A null node or a parent group of -1 means the root, with group 0. For example, a
            // node in group 17 locks the order of group 17.
            int parentID = node == null || node.ParentGroupID == -1 ? 0 : node.ParentGroupID;

            Lock lockForOrder = LockHelper.CreateOrderLockForSingleGroup(UserID, UserName, RuleListID, parentID);
            string msgPrefixWhenFailed;
            if (export)
                msgPrefixWhenFailed = TemplatesLogicCore.Strings.ExportAbortedDueToLocking;
            else
                msgPrefixWhenFailed = Strings.ImportAbortedDueToLocking;

            // Siblings share one order lock, so a lock already held is reused instead of being
            // requested again.
            if (!AlreadyHasLock(lockForOrder))
            {
                if (!LockUIExtensions.ProcessLock(lockForOrder, DataAccess.EditorDataAccess, null, null, true))
                {
                    string lockType;
                    // The message names the root order lock, or the parent group using the node's
                    // own ID.
                    if (parentID == 0)
                        lockType = Strings.CannotGetOrderLockForRule;
                    else
                        lockType = string.Format(Strings.CannotGetOrderLockForParentGroup, node.ID);

                    return string.Format("{0} {1}", msgPrefixWhenFailed, lockType);
                }
                else
                {
                    Locks.Add(lockForOrder);
                }
            }

            if (node != null)
            {
                // If the node's ID, order or parent differ from the database, the tree is stale
                // and the operation stops; the order lock already taken stays in Locks until the
                // caller releases it.
                if (!DataAccess.EditorDataAccess.CheckRuleUpToDate(node.ID, node.Order, node.ParentGroupID))
                {
                    return Strings.RuleOutOfDateMsg;
                }
            }

            // The details lock needs a non-null node; ImportNewRules skips it, which is how a null
            // insertion point gets through.
            if (!skipDetailsLock)
            {
                Lock lockForRule = LockHelper.CreateDetailLockForSingleRule(UserID, UserName, RuleListID, node.ID);
                if (!LockUIExtensions.ProcessLock(lockForRule, DataAccess.EditorDataAccess, null, null, true))
                {
                    string who = string.Format(Strings.CannotGetDetailsLockRuleGroup, node.ID);
                    return string.Format("{0} {1}", msgPrefixWhenFailed, who);
                }
                else
                {
                    Locks.Add(lockForRule);
                }
            }

            return null;
        }

        /// <summary>
        /// Determines whether or not this object already has a lock we are trying to acquire.
        /// </summary>
        /// <param name="newLock"></param>
        /// <returns></returns>
        private bool AlreadyHasLock(Lock newLock)
        {
            foreach (Lock oldLock in Locks)
            {
                // Locks match on type, rule list and every LockToRecords entry in order, comparing
                // order, GUID and ID; the user is not compared.
                if (oldLock.Type == newLock.Type
                    && oldLock.RuleListID == newLock.RuleListID
                    && oldLock.LockToRecords.Count == newLock.LockToRecords.Count)
                {
                    // Check each LockToRecord.
                    bool isMatch = true;
                    for (int i = 0; i < oldLock.LockToRecords.Count; ++i)
                    {
                        var oldLTRecord = oldLock.LockToRecords[i];
                        var newLTRecord = newLock.LockToRecords[i];
                        isMatch = isMatch && oldLTRecord.Order == newLTRecord.Order
                            && oldLTRecord.RecordGuid == newLTRecord.RecordGuid
                            && oldLTRecord.RecordID == newLTRecord.RecordID;
                    }

                    if (isMatch)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Tries to release all locks if any exist.
        /// </summary>
        private void ReleaseAllLocks()
        {
            // Runs from finally blocks too, so each step catches its own exceptions; an exception
            // thrown there would replace the one already in flight.
            if (Locks.Count > 0)
            {
                // Called in finally sometimes, so we need to be extra safe.
                try
                {
                    StartProgressStage(TemplatesLogicCore.Strings.ReleasingLocks, Locks.Count);
                }
                catch
                {
                    // Ignore.
                }
            }

            // Walks backwards, so RemoveAt does not shift entries not yet visited; a lock that
            // fails to unlock stays in the list for the next call.
            for (int idx = Locks.Count - 1; idx >= 0; --idx)
            {
                try
                {
                    if (LockUIExtensions.ProcessUnLock(Locks[idx], DataAccess.EditorDataAccess))
                    {
                        Locks.RemoveAt(idx);
                    }
                }
                catch
                {
                    // Ignore
                }

                try
                {
                    IncreaseProgress();
                }
                catch
                {
                    // Ignore.
                }
            }
        }

        #endregion

        #region PropertyOrField

        /// <summary>
        /// Treats a property or a field of one object in the same way for reading, writing,
        /// comparing with a default object and converting to and from export strings. Exactly one
        /// of Property and Field is set, and instances are made only through the static factories.
        /// </summary>
        private class PropertyOrField
        {
            /// <summary>
            /// Constructor.
            /// </summary>
            private PropertyOrField(PropertyInfo prop, object instance, object defaultInstance)
            {
                // A default instance is optional here; only the default-comparison members require
                // it.
                if (prop == null)
                    throw new ArgumentNullException("prop");
                if (instance == null)
                    throw new ArgumentNullException("instance");
                DefaultInstance = defaultInstance;
                Instance = instance;
                Property = prop;
            }

            /// <summary>
            /// Constructor.
            /// </summary>
            private PropertyOrField(FieldInfo field, object instance, object defaultInstance)
            {
                if (field == null)
                    throw new ArgumentNullException("field");
                if (instance == null)
                    throw new ArgumentNullException("instance");
                DefaultInstance = defaultInstance;
                Instance = instance;
                Field = field;
            }

            /// <summary>
            /// Gets the name.
            /// </summary>
            public string Name
            {
                get
                {
                    if (Property != null)
                        return Property.Name;
                    else if (Field != null)
                        return Field.Name;
                    return null;
                }
            }

            private PropertyInfo Property
            {
                get;
                set;
            }

            private FieldInfo Field
            {
                get;
                set;
            }

            public object Instance
            {
                get;
                private set;
            }

            /// <summary>
            /// Gets the type.
            /// </summary>
            public Type PropertyType
            {
                get
                {
                    if (Property != null)
                        return Property.PropertyType;
                    else if (Field != null)
                        return Field.FieldType;
                    return null;
                }
            }

            /// <summary>
            /// Gets the property's current value, given the current instance.
            /// </summary>
            /// <returns></returns>
            public object GetCurrentValue()
            {
                // The member is read from Instance; GetDefaultValue reads the same member from
                // DefaultInstance.
                return GetValueFrom(Instance);
            }

            public object DefaultInstance
            {
                get;
                set;
            }

            /// <summary>
            /// Gets the property's default value, which is the value set in the default equivalent
            /// of the current instance.
            /// </summary>
            /// <returns></returns>
            public object GetDefaultValue()
            {
                if (DefaultInstance == null)
                    throw new InvalidOperationException("This function cannot be used unless this object's DefaultInstance property has been set.");

                // The member information belongs to Instance's type, so DefaultInstance must also
                // have that member.
                return GetValueFrom(DefaultInstance);
            }

            private object GetValueFrom(object instance)
            {
                if (Property != null)
                    return Property.GetValue(instance, null);
                else if (Field != null)
                    return Field.GetValue(instance);
                return null;
            }

            /// <summary>
            /// Determines whether the current value set in the current instance matches
            /// the default value set in the default instance.
            /// </summary>
            /// <returns></returns>
            public bool CurrentValueEqualsDefaultValue()
            {
                if (DefaultInstance == null)
                    throw new InvalidOperationException("This function cannot be used unless this object's DefaultInstance property has been set.");

                // Compares through object.Equals, so boxed values and strings compare by value,
                // while a reference type that does not override Equals is equal only to the same
                // object.
                return object.Equals(GetCurrentValue(), GetDefaultValue());
            }

            /// <summary>
            /// Converts the current value in the instance to its exportable string.
            /// </summary>
            /// <returns></returns>
            public string GetCurrentValueExportString()
            {
                object value = GetCurrentValue();
                if (value == null)
                    return null;

                // Nullable members are converted using their underlying type.
                Type exportType = GetWrappedTypeIfNullable();
                if (exportType != PropertyType)
                {
                    // Nullable enum or int or something.
                    value = PropertyType.GetProperty("Value").GetValue(value, null);
                }

                // Enums are written by name, and other value types in invariant culture; for
                // example, 1.5 becomes "1.5" on any locale and true becomes "True". Reference
                // types other than string throw.
                if (exportType.IsEnum)
                {
                    return value.ToString();
                }
                else if (exportType == typeof(string))
                {
                    return (string)value;
                }
                else if (exportType.IsValueType)
                {
                    return Convert.ToString(value, CultureInfo.InvariantCulture);
                }
                else
                {
                    ThrowNotImplementedForRuleExport(0);
                    return null;
                }
            }

            /// <summary>
            /// Converts a string into an importable value and sets it on the current instance.
            /// </summary>
            /// <param name="val"></param>
            public void SetCurrentValueFromExportString(string val)
            {
                if (Property != null)
                {
                    // Read-only properties throw, so a getter-only public member that reaches an
                    // import element cannot be set.
                    if (!Property.CanWrite || Property.GetSetMethod() == null)
                        ThrowNotImplementedForRuleImport(0);
                }

                Type exportType = GetWrappedTypeIfNullable();
                bool isNullable = exportType != PropertyType;

                // If the default is an empty string, an empty element sets null. If the default is
                // some other string, the empty string is kept. For a nullable member, an empty
                // element sets null; for a non-nullable value type, it fails to convert.
                if (val == string.Empty)
                {
                    if (exportType == typeof(string))
                    {
                        // Empty string is allowed unless default is not empty string.
                        if ((string)GetDefaultValue() == string.Empty)
                            val = null;
                    }
                    else
                    {
                        if (isNullable)
                        {
                            // Use nulls for values nullable with empty strings.
                            val = null;
                        }
                    }
                }

                object propValue;
                bool failedConvert = false;

                if (val == null)
                {
                    propValue = null;
                }
                else if (exportType == typeof(string))
                {
                    propValue = val;
                }
                else if (exportType.IsEnum)
                {
                    try
                    {
                        // Enum.Parse accepts names and numeric text, and IsDefined then rejects
                        // undefined numbers such as "999". The throw inside the try is caught, so
                        // every bad enum ends in the invalid-value ApplicationException below.
                        propValue = Enum.Parse(exportType, val);
                        if (!Enum.IsDefined(exportType, propValue))
                            throw new NotImplementedException(
                                string.Format(Strings.RuleImportFailedInvalidEnum, 
                                Instance.GetType().FullName, Name, val));
                    }
                    catch
                    {
                        propValue = null;
                        failedConvert = true;
                    }
                }
                else if (exportType.IsValueType)
                {
                    try
                    {
                        // Invariant culture mirrors the export, so "1.5" parses the same on every
                        // machine.
                        propValue = Convert.ChangeType(val, exportType, CultureInfo.InvariantCulture);
                    }
                    catch
                    {
                        propValue = null;
                        failedConvert = true;
                    }
                }
                else
                {
                    ThrowNotImplementedForRuleImport(0);
                    return;
                }

                if (failedConvert)
                {
                    throw new ApplicationException(string.Format(Strings.RuleImportFailedInvalidPropertyValue,
                        Name, val));
                }

                if (Property != null)
                    Property.SetValue(Instance, propValue, null);
                if (Field != null)
                    Field.SetValue(Instance, propValue);
            }

            private Type GetWrappedTypeIfNullable()
            {
                // Detects Nullable<T> by the generic definition's name and returns T; for example,
                // int? gives int, and any other type comes back unchanged.
                if (PropertyType.IsGenericType
                    && PropertyType.GetGenericTypeDefinition().FullName == "System.Nullable`1")
                {
                    var nullableTypeParameters = PropertyType.GetGenericArguments();
                    if (nullableTypeParameters.Length == 1)
                    {
                        return nullableTypeParameters[0];
                    }
                }
                return PropertyType;
            }

            public void ThrowNotImplementedForRuleExport(int ruleID)
            {
                // The message names the declaring runtime type, the member and its type, so a
                // maintainer knows which switch case is missing.
                string msg = string.Format(Strings.RuleExportFailedUnimplementedProperty,
                    Instance.GetType().FullName, Name, PropertyType.FullName);
                if (ruleID > 0)
                    msg += " " + string.Format(Strings.RuleImportExportFailedRuleID, ruleID);
                throw new NotImplementedException(msg);
            }

            public void ThrowNotImplementedForRuleImport(int ruleID)
            {
                string msg = string.Format(Strings.RuleImportFailedUnimplementedProperty,
                    Instance.GetType().FullName, Name, PropertyType.FullName);
                if (ruleID > 0)
                    msg += " " + string.Format(Strings.RuleImportExportFailedRuleID, ruleID);
                throw new NotImplementedException(msg);
            }

            /// <summary>
            /// Properties are yielded before fields, both public instance members including
            /// inherited ones. Reflection does not fix the member order, so element order in the
            /// XML can vary; import reads by name, so that does not matter.
            /// </summary>
            public static IEnumerable<PropertyOrField> GetPublicInstancePropertiesAndFields(object instance, object defaultInstance)
            {
                foreach (PropertyInfo prop in instance.GetType().GetProperties(GetBindingFlags()))
                {
                    if (QualifiesForImportExport(prop))
                        yield return new PropertyOrField(prop, instance, defaultInstance);
                }

                foreach (FieldInfo field in instance.GetType().GetFields(GetBindingFlags()))
                {
                    if (QualifiesForImportExport(field))
                        yield return new PropertyOrField(field, instance, defaultInstance);
                }
            }

            public static PropertyOrField GetPublicInstancePropertyOrField(object instance, object defaultInstance, string name)
            {
                // A property wins over a field of the same name. Name matching is case-sensitive,
                // and null means no such public member, which callers treat as an unexpected
                // element.
                PropertyInfo prop = instance.GetType().GetProperty(name, GetBindingFlags());
                if (QualifiesForImportExport(prop))
                    return new PropertyOrField(prop, instance, defaultInstance);

                FieldInfo field = instance.GetType().GetField(name, GetBindingFlags());
                if (QualifiesForImportExport(field))
                    return new PropertyOrField(field, instance, defaultInstance);

                return null;
            }

            public static void SetPublicInstancePropertyOrField(object instance, string name, object value)
            {
                // Sets the property and then, if present, a field of the same name; a missing name
                // is silently ignored, and no default instance is involved.
                PropertyInfo prop = instance.GetType().GetProperty(name, GetBindingFlags());
                if (QualifiesForImportExport(prop))
                    prop.SetValue(instance, value, null);

                FieldInfo field = instance.GetType().GetField(name, GetBindingFlags());
                if (QualifiesForImportExport(field))
                    field.SetValue(instance, value);
            }

            private static BindingFlags GetBindingFlags()
            {
                return BindingFlags.Public | BindingFlags.Instance;
            }

            private static bool QualifiesForImportExport(PropertyInfo prop)
            {
                // Every non-null property qualifies, read-only ones included.
                if (prop == null)
                    return false;
                
                return true;
            }

            private static bool QualifiesForImportExport(FieldInfo field)
            {
                if (field == null)
                    return false;
                
                // Readonly and constant fields are excluded, because they cannot be set on import.
                if (field.IsInitOnly || field.IsLiteral)
                    return false;

                return true;
            }
        }

        #endregion

        #region RuleImportExportDataAccess

        /// <summary>
        /// Scopes all data access to one rule list and caches what it loads. List details, support
        /// records, series, clients, groupings, price mods and the name lists are each fetched once
        /// and never refreshed, so lookups reflect the first load.
        /// </summary>
        private class RuleImportExportDataAccess
        {
            /// <summary>
            /// Only for rules in this list.
            /// </summary>
            private int RuleListID
            {
            get;
            set;
            }

            /// <summary>
            /// Reference to the editor data access layer.
            /// </summary>
            public IEditorDataAccess EditorDataAccess
            {
                get;
                private set;
            }

            /// <summary>
            /// Specifically used for validations.
            /// </summary>
            public TemplatesLogicCore.CoreRoutines.RuleValidationDataAccessWrapper RuleValidationDataAccess
            {
                get;
                private set;
            }

            /// <summary>
            /// Rule Type for this rule.
            /// </summary>
            private SimpleRuleTypes ListRuleType
            {
            get;
            set;
            }

            /// <summary>
            /// PriceBook ID for this rule.
            /// </summary>
            private int ListPriceBookID
            {
            get;
            set;
            }

            /// <summary>
            /// PriceBook name for this rule.
            /// </summary>
            private string ListPriceBookName
            {
            get;
            set;
            }

            /// <summary>
            /// Parametric ID for this rule list.
            /// </summary>
            private int ListParametricID
            {
            get;
            set;
            }

            /// <summary>
            /// Parametric backend name for this rule list.
            /// </summary>
            private string ListParametricName
            {
            get;
            set;
            }

            /// <summary>
            /// BOM target name for this rule.
            /// </summary>
            private string ListBomTargetName
            {
                get;
                set;
            }

            /// <summary>
            /// BOM target ID for this rule.
            /// </summary>
            private int ListBomTargetID
            {
                get;
                set;
            }

            /// <summary>
            /// Dictionary of cached data.
            /// </summary>
            private Dictionary<string, NameValue.NameIDList> NameIDCaches
            {
            get;
            set;
            }

            private Dictionary<string, NameValue.NameGUIDList> NameGUIDCaches
            {
            get;
            set;
            }

            private TemplateList Series
            {
            get;
            set;
            }

            private ClientGroupingForAdminList PKClientGroupings
            {
            get;
            set;
            }

            private List<ClientInfoForRule> Clients
            {
            get;
            set;
            }

            private List<ClientInfoForRule> ClientGroupings
            {
            get;
            set;
            }

            private PriceModList PriceMods
            {

                get;
                set;
            }

            /// <summary>
            /// All supporting records
            /// </summary>
            public RuleSupportRecords SupportingRecords
            {
                get;
                set;
            }

            /// <summary>
            /// Constructor.
            /// </summary>
            public RuleImportExportDataAccess(IEditorDataAccess editorDataAccess, int ruleListID)
            {
                // Nothing is fetched here; the first getter call triggers LoadRuleListDetails.
                EditorDataAccess = editorDataAccess;
                RuleValidationDataAccess = new TemplatesLogicCore.CoreRoutines.RuleValidationDataAccessWrapper(EditorDataAccess);
                RuleListID = ruleListID;
                NameIDCaches = new Dictionary<string, NameValue.NameIDList>();
                NameGUIDCaches = new Dictionary<string, NameValue.NameGUIDList>();
            }

            /// <summary>
            /// Gets all IDs for a name in a list.
            /// </summary>
            private List<int> GetIDsForName(NameValue.NameIDList records, string name)
            {
                // A linear scan with exact, case-sensitive name equality, returning every matching
                // ID so that the caller can detect duplicates.
                List<int> ids = new List<int>();
                foreach (NameValue.NameID rec in records)
                {
                    if (rec.Name == name)
                    {
                        ids.Add(rec.ID);
                    }
                }

                return ids;
            }

            /// <summary>
            /// Gets all IDs for a name in a list.
            /// </summary>
            private List<Guid> GetIDsForName(NameValue.NameGUIDList records, string name)
            {
                List<Guid> ids = new List<Guid>();
                foreach (NameValue.NameGUID rec in records)
                {
                    if (rec.Name == name)
                    {
                        ids.Add(rec.ID);
                    }
                }

                return ids;
            }

            /// <summary>
            /// Gets the name for an ID (may return null).
            /// </summary>
            private string GetNameForID(NameValue.NameIDList records, int id)
            {
                // Returns the first matching record's name, or null when none match.
                foreach (NameValue.NameID rec in records)
                {
                    if (rec.ID == id)
                    {
                        return rec.Name;
                    }
                }

                return null;
            }

            /// <summary>
            /// Gets the name for an ID (may return null).
            /// </summary>
            private string GetNameForID(NameValue.NameGUIDList records, Guid id)
            {
                foreach (NameValue.NameGUID rec in records)
                {
                    if (rec.ID == id)
                    {
                        return rec.Name;
                    }
                }

                return null;
            }

            /// <summary>
            /// Get rule type for this rule list.
            /// </summary>
            /// <returns></returns>
            public SimpleRuleTypes GetListRuleType()
            {
                // Each getter loads the list details on first use, so callers never need to call
                // an initializer first.
                LoadRuleListDetails();
                return ListRuleType;
            }

            /// <summary>
            /// Get price book ID for this rule list.
            /// </summary>
            /// <returns></returns>
            public int GetListPriceBookID()
            {
                LoadRuleListDetails();
                return ListPriceBookID;
            }

            /// <summary>
            /// Get price book name for this rule list.
            /// </summary>
            /// <returns></returns>
            public string GetListPriceBookName()
            {
                LoadRuleListDetails();
                return ListPriceBookName;
            }

            /// <summary>
            /// Get parametric ID for this rule list.
            /// </summary>
            /// <returns></returns>
            public int GetListParametricID()
            {
                LoadRuleListDetails();
                return ListParametricID;
            }

            /// <summary>
            /// Get parametric backend name for this rule list.
            /// </summary>
            /// <returns></returns>
            public string GetListParametricName()
            {
                LoadRuleListDetails();
                return ListParametricName;
            }

            /// <summary>
            /// Get BOM target name for this rule list.
            /// </summary>
            /// <returns></returns>
            public string GetBomTargetName()
            {
                LoadRuleListDetails();
                return ListBomTargetName;
            }

            /// <summary>
            /// Get BOM target ID for this rule list.
            /// </summary>
            /// <returns></returns>
            public int GetBomTargetID()
            {
                LoadRuleListDetails();
                return ListBomTargetID;
            }

            /// <summary>
            /// Get the change control secondary target for this rule list.
            /// </summary>
            /// <returns></returns>
            public KeyValuePair<int, string> GetChangeControlSecondaryTarget()
            {
                LoadRuleListDetails();

                SimpleRuleTypes ruleType = GetListRuleType();
                // Pricing lists report their price book and BOM lists their target; any other list
                // reports 0 with an empty name.
                if (RuleDefinition.IsPricingRule(ruleType))
                {
                    return new KeyValuePair<int, string>(ListPriceBookID, ListPriceBookName);
                }
                else if (BOMHelperFunctions.IsBOMSimpleRuleType(ruleType))
                {
                    return new KeyValuePair<int, string>(ListBomTargetID, ListBomTargetName);
                }

                return new KeyValuePair<int, string>(0, string.Empty);
            }

            /// <summary>
            /// Gets the full details for a rule, including subrules.
            /// </summary>
            /// <param name="ruleID"></param>
            /// <returns></returns>
            public RuleDefinition LoadRuleFromDBFull(int ruleID)
            {
                // Support records are loaded before the rule, because GetFullRule fills the rule's
                // record objects from them, which export later reads names from.
                LoadRuleListDetails();
                LoadSupportingRecords();

                SimpleRuleTypes ruleType = GetListRuleType();

                return EditorDataAccess.GetFullRule(ruleID, SupportingRecords);
            }

            /// <summary>
            /// Loads the details for this rule list.
            /// </summary>
            private void LoadRuleListDetails()
            {
                // A rule type of 0 means the details have not been loaded yet, so the other fields
                // are set together in one fetch.
                if (ListRuleType != 0)
                    return;
                RuleListDetails details = EditorDataAccess.GetRuleListDetails(RuleListID);
                ListPriceBookID = details.PriceBookID;
                ListPriceBookName = details.PriceBookName;
                ListParametricID = details.ParametericID;
                ListParametricName = details.ParametericBackendName;
                ListRuleType = details.RuleType;
                ListBomTargetName = details.BomTargetName;
                ListBomTargetID = details.BomTargetID;
            }

            /// <summary>
            /// Gets the IDs of any price mods in the pricebook that have the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetPriceModIDs(string name)
            {
                List<int> priceModIDs = new List<int>();
                // Price mods are limited to the list's price book and loaded only once.
                foreach (PriceMod model in LoadPriceMods())
                {
                    if (model.Name == name)
                    {
                        priceModIDs.Add(model.ID);
                    }
                }
                return priceModIDs;
            }

            /// <summary>
            /// Gets the price mod with the specified ID in the current list's pricebook.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public PriceMod GetPriceMod(int id)
            {
                var cache = LoadPriceMods();
                return cache.FindByID(id);
            }

            private PriceModList LoadPriceMods()
            {
                if (PriceMods == null)
                {
                    PriceMods = EditorDataAccess.GetPricingModifiersLimitedInfo(GetListPriceBookID());
                }
                return PriceMods;
            }

            /// <summary>
            /// Gets the pricing variable with the specified ID in the current list's pricebook.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public CustomCalculation GetPricingVariable(int id)
            {
                // Builds a minimal record with only the ID and name; returns null when the ID is
                // not among the list's pricing variables.
                string name = GetNameForID(LoadPricingVariables(), id);
                if (name == null)
                {
                    return null;
                }

                return new CustomCalculation()
                {
                    ID = id,
                    Name = name
                };
            }

            /// <summary>
            /// Gets the IDs of any pricing variables in the pricebook that have the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetPricingVariableIDs(string name)
            {
                return GetIDsForName(LoadPricingVariables(), name);
            }

            private NameValue.NameIDList LoadPricingVariables()
            {
                // Each name list has its own key in the cache dictionary, so it is fetched from
                // the database only once.
                string cacheKey = "PricingVariablesIdentityID";

                NameValue.NameIDList cache;
                if (!NameIDCaches.TryGetValue(cacheKey, out cache))
                {
                    cache = EditorDataAccess.GetPricingVariables(GetListPriceBookID());
                    NameIDCaches.Add(cacheKey, cache);
                }
                return cache;
            }

            /// <summary>
            /// Gets the pricing lookup with the specified ID in the current list's pricebook.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public RuleLookup GetPricingLookup(int id)
            {
                string name = GetNameForID(LoadPricingLookups(), id);
                if (name == null)
                {
                    return null;
                }

                return new RuleLookup()
                {
                    ID = id,
                    Name = name
                };
            }

            /// <summary>
            /// Gets the IDs of a pricing lookup in the pricebook that have the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetPricingLookupIDs(string name)
            {
                return GetIDsForName(LoadPricingLookups(), name);
            }

            private NameValue.NameIDList LoadPricingLookups()
            {
                string cacheKey = "PricingLookupsIdentityID";

                NameValue.NameIDList cache;
                if (!NameIDCaches.TryGetValue(cacheKey, out cache))
                {
                    cache = EditorDataAccess.GetPricingLookups(GetListPriceBookID());
                    NameIDCaches.Add(cacheKey, cache);
                }
                return cache;
            }

            /// <summary>
            /// Get the PriceBook name for the specified ID.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public string GetPriceBookName(int id)
            {
                return GetNameForID(LoadPriceBooks(), id);
            }

            /// <summary>
            /// Gets the IDs of any price books that have the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetPriceBookIDs(string name)
            {
                return GetIDsForName(LoadPriceBooks(), name);
            }

            private NameValue.NameIDList LoadPriceBooks()
            {
                string cacheKey = "PricebooksIdentityID";

                NameValue.NameIDList cache;
                if (!NameIDCaches.TryGetValue(cacheKey, out cache))
                {
                    cache = EditorDataAccess.GetPriceBookNames();
                    NameIDCaches.Add(cacheKey, cache);
                }
                return cache;
            }

            /// <summary>
            /// Gets the IDs of any detail drawings that have the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetDetailDrawingIDs(string name)
            {
                List<int> detDrawingIDs = new List<int>();
                foreach (DetailDrawing drawing in LoadDetailDrawings())
                {
                    if (drawing.Name == name)
                    {
                        detDrawingIDs.Add(drawing.ID);
                    }
                }
                return detDrawingIDs;
            }

            /// <summary>
            /// Gets the backend name for the specified detail drawing ID.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public string GetDetailDrawingName(int id)
            {
                foreach (DetailDrawing record in LoadDetailDrawings())
                {
                    if (record.ID == id)
                    {
                        return record.Name;
                    }
                }
                return null;
            }

            /// <summary>
            /// Gets the DetailDrawing with the specified ID in the current list.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public DetailDrawing GetDetailDrawing(int id)
            {
                foreach (DetailDrawing record in LoadDetailDrawings())
                {
                    if (record.ID == id)
                    {
                        return record;
                    }
                }
                return null;
            }

            /// <summary>
            /// Detail drawings, drawing parametrics, entry door groups and BOM records all come
            /// from the shared support records loaded by LoadSupportingRecords.
            /// </summary>
            private List<DetailDrawing> LoadDetailDrawings()
            {
                LoadSupportingRecords();
                return SupportingRecords.DetailDrawings;
            }

            /// <summary>
            /// Get the detail drawing parametric ID for the supplied backend name.
            /// </summary>
            /// <param name="backendName"></param>
            /// <returns></returns>
            public List<int> GetDrawingParametricIDs(string backendName)
            {
                List<int> ids = new List<int>();
                foreach (DrawingParametric rec in LoadDrawingParametrics())
                {
                    if (rec.BackendName == backendName)
                    {
                        ids.Add(rec.ID);
                    }
                }
                return ids;
            }

            /// <summary>
            /// Gets the detail drawing parametric's backend name for the specified detail drawing parametric ID.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public string GetDrawingParametricBackendName(int id)
            {
                foreach (DrawingParametric record in LoadDrawingParametrics())
                {
                    if (record.ID == id)
                    {
                        return record.BackendName;
                    }
                }
                return null;
            }

            /// <summary>
            /// Gets the DrawingParametric with the specified ID in the current list.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public DrawingParametric GetDrawingParametric(int id)
            {
                foreach (DrawingParametric record in LoadDrawingParametrics())
                {
                    if (record.ID == id)
                    {
                        return record;
                    }
                }
                return null;
            }

            private DrawingParametric[] LoadDrawingParametrics()
            {
                LoadSupportingRecords();
                return SupportingRecords.DrawingParametrics;
            }

            /// <summary>
            /// Get the detail drawing parameter ID for the supplied backend name.
            /// </summary>
            /// <param name="backendName"></param>
            /// <returns></returns>
            public List<int> GetDrawingParameterIDs(string backendName)
            {
                List<int> ids = new List<int>();
                foreach (DrawingParametricParameter rec in LoadDrawingParameters())
                {
                    if (rec.BackendName == backendName)
                    {
                        ids.Add(rec.ID);
                    }
                }
                return ids;
            }

            /// <summary>
            /// Gets the detail drawing parameter's backend name for the specified detail drawing parameter ID.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public string GetDrawingParameterBackendName(int id)
            {
                foreach (DrawingParametricParameter record in LoadDrawingParameters())
                {
                    if (record.ID == id)
                    {
                        return record.BackendName;
                    }
                }
                return null;
            }

            /// <summary>
            /// Gets the DrawingParameter with the specified ID in the current list.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public DrawingParametricParameter GetDrawingParameter(int id)
            {
                foreach (DrawingParametricParameter record in LoadDrawingParameters())
                {
                    if (record.ID == id)
                    {
                        return record;
                    }
                }
                return null;
            }

            private DrawingParametricParameter[] LoadDrawingParameters()
            {
                LoadSupportingRecords();
                // Parameters belong to the list's own parametric; a list without a parametric
                // record throws instead of returning an empty list.
                DrawingParametric parametric = GetDrawingParametric(ListParametricID);
                if (parametric == null)
                {
                    throw new ApplicationException("This rule list is not associated with a drawing parametric record or the record no longer exists.");
                }

                return parametric.Parameters.ToArray();
            }

            /// <summary>
            /// Gets the EntryDoorGroup record with the specified ID in the global session.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public EntryDoorGroup GetEntryDoorGroup(int id)
            {
                return LoadEntryDoorGroups().FindByID(id);
            }

            private EntryDoorGroupList LoadEntryDoorGroups()
            {
                LoadSupportingRecords();
                return SupportingRecords.EntryDoorGroups;
            }

            /// <summary>
            /// Gets the IDs of any entry door groups that have the specified backend name.
            /// </summary>
            /// <param name="backendName"></param>
            /// <returns></returns>
            public List<int> GetEntryDoorGroupIDs(string backendName)
            {
                return LoadEntryDoorGroups().Where(edg => edg.Name == backendName)
                    .Select(edg => edg.ID).ToList();
            }

            /// <summary>
            /// Gets the BOM assembly records.
            /// </summary>
            /// <returns></returns>
            private BOMAssemblyList LoadBomAssemblies()
            {
                LoadSupportingRecords();
                return SupportingRecords.BOMSupportRecords.Assemblies;
            }

            /// <summary>
            /// Gets the IDs of any BOM assemblies that have the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetBomAssemblyIDs(string name)
            {
                return LoadBomAssemblies().Where(x => x.Name == name)
                    .Select(x => x.ID).ToList();
            }

            /// <summary>
            /// Gets the BOMAssemblyCollection record with the specified ID in the global session.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public BOMAssembly GetBomAssembly(int id)
            {
                return LoadBomAssemblies().FindByID(id);
            }

            /// <summary>
            /// Gets the BOM instruction records.
            /// </summary>
            /// <returns></returns>
            private BOMInstructionList LoadBomInstructions()
            {
                LoadSupportingRecords();
                return SupportingRecords.BOMSupportRecords.Instructions;
            }

            /// <summary>
            /// Gets the BOMInstruction records with the specified ID in the global session.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public BOMInstruction GetBomInstruction(int id)
            {
                return LoadBomInstructions().FindByID(id);
            }

            /// <summary>
            /// Gets the BOM part records.
            /// </summary>
            /// <returns></returns>
            private BOMPartList LoadBomParts()
            {
                LoadSupportingRecords();
                return SupportingRecords.BOMSupportRecords.Parts;
            }

            /// <summary>
            /// Gets the IDs of any BOM parts or references that have the specified backend name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetBomPartIDs(string name)
            {
                return LoadBomParts().Where(x => x.Name == name)
                    .Select(x => x.ID).ToList();
            }

            /// <summary>
            /// Gets the BOMPart record with the specified ID in the global session.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public BOMPart GetBomPart(int id)
            {
                return LoadBomParts().FindByID(id);
            }

            /// <summary>
            /// Gets the BOM routing code records.
            /// </summary>
            /// <returns></returns>
            private BOMRoutingCodeList LoadBomRoutingCodes()
            {
                LoadSupportingRecords();
                return SupportingRecords.BOMSupportRecords.RCodes;
            }

            /// <summary>
            /// Gets the BOMRoutingCode record with the specified ID in the global session.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public BOMRoutingCode GetBomRoutingCode(int id)
            {
                return LoadBomRoutingCodes().FindByID(id);
            }

            /// <summary>
            /// Gets the IDs of the BOMVirtualFunction records with the specified name in the global session.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetBomVirtualFunctionIDs(string name)
            {
                LoadSupportingRecords();
                // Lists without BOM support records return an empty result, so a lookup then fails
                // as a missing record with the usual message.
                if (SupportingRecords.BOMSupportRecords == null)
                {
                    return new List<int>();
                }
				return SupportingRecords.BOMSupportRecords.VirutalFunctions.Where(x => x.FunctionName == name)
                    .Select(x => x.ID).ToList();
            }

            /// <summary>
            /// Gets the BOMVirtualFunction record with the specified ID in the global session.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public BOMVirtualFunction GetBomVirtualFunction(int id)
            {
                LoadSupportingRecords();
                if (SupportingRecords.BOMSupportRecords == null)
                {
                    return null;
                }
                return SupportingRecords.BOMSupportRecords.VirutalFunctions.FindByID(id);
            }

            /// <summary>
            /// Gets the IDs of the base unit records with the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetBaseUnitIDs(string name)
            {
                LoadSupportingRecords();
                if (SupportingRecords.BOMSupportRecords == null)
                {
                    return new List<int>();
                }

				return SupportingRecords.BOMSupportRecords.BaseUnits.Where(x => x.Name == name)
                    .Select(x => x.ID).ToList();
            }

            /// <summary>
            /// Gets the base unit record with the specified ID.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public BOMBaseUnit GetBaseunit(int id)
            {
                LoadSupportingRecords();
                if (SupportingRecords.BOMSupportRecords == null)
                {
                    return null;
                }
                return SupportingRecords.BOMSupportRecords.BaseUnits.FindByID(id);
            }

            /// <summary>
            /// Gets the IDs of the BOM lookup tables with the specified name in the global session.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetBomLookupTableIDs(string name)
            {
                LoadSupportingRecords();
                if (SupportingRecords.BOMSupportRecords == null)
                {
                    return new List<int>();
                }
                List<int> ret = new List<int>();
                foreach (var table in SupportingRecords.BOMSupportRecords.LookupTables)
                {
                    if (table.Name == name)
                    {
                        ret.Add(table.ID);
                    }
                }
                return ret;
            }

            /// <summary>
            /// Gets the BOMLookupTable with the specified ID in the global session.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public RuleLookup GetBomLookupTable(int id)
            {
                LoadSupportingRecords();
                if (SupportingRecords.BOMSupportRecords == null)
                {
                	return null;
                }
            	return SupportingRecords.BOMSupportRecords.LookupTables.FindByID(id);
            }

            /// <summary>
            /// Gets the IDs of any questions that have the specified backend name.
            /// </summary>
            /// <param name="questionType"></param>
            /// <param name="groupID"></param>
            /// <param name="backendName"></param>
            /// <returns></returns>
            public List<Guid> GetQuestionIDs(SimpleRuleQuestionTypes questionType, Guid groupID, string backendName)
            {
                return GetIDsForName(LoadQuestions(questionType, groupID), backendName);
            }

            private NameValue.NameGUIDList LoadQuestions(SimpleRuleQuestionTypes questionType, Guid groupID)
            {
                // The key is the question type's name, with the group GUID appended when a group
                // is given, so each group's questions are cached separately.
                string cacheKey = questionType.ToString();
                if (groupID != Guid.Empty)
                {
                    cacheKey = cacheKey + groupID.ToString();
                }

                NameValue.NameGUIDList cache;
                if (!NameGUIDCaches.TryGetValue(cacheKey, out cache))
                {
                    // Only these question and dimension types have a name list; any other type
                    // throws ArgumentException.
                    switch (questionType)
                    {
                        case SimpleRuleQuestionTypes.WindowQuestionValue:
                            cache = EditorDataAccess.GetWindowQuestionNames(groupID, false, false);
                            NameGUIDCaches.Add(cacheKey, cache);
                            break;
                        case SimpleRuleQuestionTypes.WindowWrappingQuestionValue:
                            cache = EditorDataAccess.GetWrappingQuestionNames(groupID, false, false);
                            NameGUIDCaches.Add(cacheKey, cache);
                            break;
                        case SimpleRuleQuestionTypes.GrilleAppQuestionValue:
                            cache = EditorDataAccess.GetGrilleAppQuestionNames(false, false);
                            NameGUIDCaches.Add(cacheKey, cache);
                            break;
                        case SimpleRuleQuestionTypes.GrillePatternQuestionValue:
                            cache = EditorDataAccess.GetGrillePatternQuestionNames(false, false);
                            NameGUIDCaches.Add(cacheKey, cache);
                            break;
                        case SimpleRuleQuestionTypes.LayoutQuestionValue:
                            cache = EditorDataAccess.GetLayoutQuestionNames();
                            NameGUIDCaches.Add(cacheKey, cache);
                            break;
                        case SimpleRuleQuestionTypes.WindowSetDimensionValue:
                            cache = EditorDataAccess.GetWindowSetDimensionNames();
                            NameGUIDCaches.Add(cacheKey, cache);
                            break;
                        case SimpleRuleQuestionTypes.WindowDimensionValue:
                            cache = EditorDataAccess.GetWindowDimensionNames();
                            NameGUIDCaches.Add(cacheKey, cache);
                            break;
                        case SimpleRuleQuestionTypes.WindowGroupDimensionValue:
                            cache = EditorDataAccess.GetWindowGroupDimensionNames();
                            NameGUIDCaches.Add(cacheKey, cache);
                            break;
                        default:
                            throw new ArgumentException("Invalid question type " + questionType.ToString());
                    }
                }
                return cache;
            }

            /// <summary>
            /// Gets the IDs of any groups that have the specified backend name.
            /// </summary>
            /// <param name="questionType"></param>
            /// <param name="backendName"></param>
            /// <returns></returns>
            public List<Guid> GetQuestionGroupIDs(SimpleRuleQuestionTypes questionType, string backendName)
            {
                return GetIDsForName(LoadQuestionGroups(questionType), backendName);
            }

            private NameValue.NameGUIDList LoadQuestionGroups(SimpleRuleQuestionTypes questionType)
            {
                string cacheKey = questionType.ToString();

                NameValue.NameGUIDList cache;
                if (!NameGUIDCaches.TryGetValue(cacheKey, out cache))
                {
                    switch (questionType)
                    {
                        case SimpleRuleQuestionTypes.WindowQuestionValue:
                            cache = EditorDataAccess.GetWindowQuestionGroupNames();
                            NameGUIDCaches.Add(cacheKey, cache);
                            break;
                        case SimpleRuleQuestionTypes.WindowWrappingQuestionValue:
                            cache = EditorDataAccess.GetWrappingQuestionGroupNames();
                            NameGUIDCaches.Add(cacheKey, cache);
                            break;
                        default:
                            throw new ArgumentException("Invalid question type " + questionType.ToString());
                    }
                }
                return cache;
            }

            /// <summary>
            /// Gets the IDs of any question dimensions that have the specified backend name.
            /// </summary>
            /// <param name="questionType"></param>
            /// <param name="backendName"></param>
            /// <returns></returns>
            public List<Guid> GetDimensionIDs(SimpleRuleQuestionTypes questionType, string backendName)
            {
                return GetIDsForName(LoadQuestions(questionType, Guid.Empty), backendName);
            }

            /// <summary>
            /// Gets the IDs of any extensible mull questions that have the specified backend name.
            /// </summary>
            /// <param name="backendName"></param>
            /// <returns></returns>
            public List<int> GetExtensibleMullQuestionIDs(string backendName)
            {
                return GetIDsForName(LoadMullQuestions(), backendName);
            }

            private NameValue.NameIDList LoadMullQuestions()
            {
                string cacheKey = "MullQuestions";

                NameValue.NameIDList cache;
                if (!NameIDCaches.TryGetValue(cacheKey, out cache))
                {
                    cache = EditorDataAccess.GetMullQuestionNames();
                    NameIDCaches.Add(cacheKey, cache);
                }
                return cache;
            }

            /// <summary>
            /// Gets the IDs of any grille apps or grille patterns that have the specified display name.
            /// </summary>
            /// <param name="questionType"></param>
            /// <param name="displayName"></param>
            /// <returns></returns>
            public List<int> GetGrilleIDs(SimpleRuleQuestionTypes questionType, string displayName)
            {
                return GetIDsForName(LoadGrilles(questionType), displayName);
            }

            /// <summary>
            /// Gets the display name for the supplied grille app or grille pattern ID string.
            /// </summary>
            /// <param name="questionType"></param>
            /// <param name="id"></param>
            /// <returns></returns>
            public string GetGrilleDisplayName(SimpleRuleQuestionTypes questionType, string id)
            {
                int grilleID;
                // Text that is not an integer has no display name, so the export's empty-name
                // check reports it.
                if (int.TryParse(id, out grilleID))
                {
                    return GetGrilleDisplayName(questionType, grilleID);
                }
                return null;
            }

            /// <summary>
            /// Gets the display name for the supplied grille app or grille pattern ID.
            /// </summary>
            /// <param name="questionType"></param>
            /// <param name="id"></param>
            /// <returns></returns>
            public string GetGrilleDisplayName(SimpleRuleQuestionTypes questionType, int id)
            {
                return GetNameForID(LoadGrilles(questionType), id);
            }

            private NameValue.NameIDList LoadGrilles(SimpleRuleQuestionTypes questionType)
            {
                string cacheKey = questionType.ToString();

                NameValue.NameIDList cache;
                if (!NameIDCaches.TryGetValue(cacheKey, out cache))
                {
                    switch (questionType)
                    {
                        case SimpleRuleQuestionTypes.GrilleAppValue:
                            cache = EditorDataAccess.GetGrilleAppNames();
                            NameIDCaches.Add(cacheKey, cache);
                            break;
                        case SimpleRuleQuestionTypes.GrillePatternValue:
                            cache = EditorDataAccess.GetGrillePatternNames();
                            NameIDCaches.Add(cacheKey, cache);
                            break;
                        default:
                            throw new ArgumentException("Invalid question type " + questionType.ToString());
                    }
                }
                return cache;
            }

            /// <summary>
            /// Fills in the missing Name property for a client.
            /// </summary>
            /// <param name="client"></param>
            public void FillClientName(ClientInfoForRule client)
            {
                // Clients are loaded once, and the first client matching the ID and integration
                // IDs supplies the name; with no match, the name stays unset.
                if (Clients == null)
                {
                    Clients = EditorDataAccess.GetClientsForRules();
                }
                foreach (ClientInfoForRule cl in Clients)
                {
                    if (client.IsClientInfoForRule(cl.ID, cl.IntegrationID, cl.IntegrationID2))
                    {
                        client.Name = cl.Name;
                        return;
                    }
                }
            }

            /// <summary>
            /// Fills in the missing Name property for a client grouping.
            /// </summary>
            public void FillClientGroupingName(ClientInfoForRule clientGrouping)
            {
                LoadClientGroupings();
                foreach (ClientInfoForRule cl in ClientGroupings)
                {
                    if (clientGrouping.IsClientInfoForRule(cl.ID, cl.IntegrationID, cl.IntegrationID2))
                    {
                        clientGrouping.Name = cl.Name;
                        // The grouping type is copied along with the name from the first matching
                        // grouping.
                        clientGrouping.ClientGroupingType = cl.ClientGroupingType;
                        return;
                    }
                }
            }

            private void LoadClientGroupings()
            {
                if (ClientGroupings == null)
                {
                    // Groupings of every distinct grouping type are gathered into one list,
                    // searched in that order.
                    List<ClientInfoForRule> groupings = new List<ClientInfoForRule>();
                    foreach (string grouping in EditorDataAccess.GetDistinctClientGroupingTypes())
                    {
                        groupings.AddRange(EditorDataAccess.GetClientGroupingsForClientGroupingType(grouping));
                    }
                    ClientGroupings = groupings;
                }
            }

            /// <summary>
            /// Gets the IDs of any custom condition functions with the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetCustomConditionFunctionIDs(string name)
            {
                LoadSupportingRecords();
                List<int> ids = new List<int>();
                foreach (var pair in SupportingRecords.CustomConditions)
                {
                    if (pair.Value.Name == name)
                    {
                        ids.Add(pair.Key);
                    }
                }
                return ids;
            }

            /// <summary>
            /// Gets the custom condition function with the specified ID in the rule support records collection.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public CustomFunction GetCustomConditionFunction(int id)
            {
                LoadSupportingRecords();
                CustomFunction ret;
                SupportingRecords.CustomConditions.TryGetValue(id, out ret);
                return ret;
            }

            /// <summary>
            /// Gets the IDs of any custom action functions with the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetCustomActionFunctionIDs(string name)
            {
                LoadSupportingRecords();
                List<int> ids = new List<int>();
                foreach (var pair in SupportingRecords.CustomActions)
                {
                    if (pair.Value.Name == name)
                    {
                        ids.Add(pair.Key);
                    }
                }
                return ids;
            }

            /// <summary>
            /// Gets the custom action function with the specified ID in the rule support records collection.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public CustomFunction GetCustomActionFunction(int id)
            {
                LoadSupportingRecords();
                CustomFunction ret;
                SupportingRecords.CustomActions.TryGetValue(id, out ret);
                return ret;
            }

            /// <summary>
            /// Gets the IDs of any custom value functions with the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetCustomValueFunctionIDs(string name)
            {
                LoadSupportingRecords();
                List<int> ids = new List<int>();
                foreach (var pair in SupportingRecords.CustomValues)
                {
                    if (pair.Value.Name == name)
                    {
                        ids.Add(pair.Key);
                    }
                }
                return ids;
            }

            /// <summary>
            /// Gets the custom value function with the specified ID in the rule support records collection.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public CustomFunction GetCustomValueFunction(int id)
            {
                LoadSupportingRecords();
                CustomFunction ret;
                SupportingRecords.CustomValues.TryGetValue(id, out ret);
                return ret;
            }

            /// <summary>
            /// Gets the IDs of any step sets with the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetStepSetIDs(string name)
            {
                LoadSupportingRecords();
                List<int> ids = new List<int>();
                foreach (var pair in SupportingRecords.StepSets)
                {
                    if (pair.Value.Name == name)
                    {
                        ids.Add(pair.Key);
                    }
                }
                return ids;
            }

            /// <summary>
            /// Gets the step set function with the specified ID in the rule support records collection.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public StepSet GetStepSet(int id)
            {
                LoadSupportingRecords();
                StepSet ret;
                SupportingRecords.StepSets.TryGetValue(id, out ret);
                return ret;
            }

            /// <summary>
            /// Loads rule support records lazily.
            /// </summary>
            private void LoadSupportingRecords()
            {
                if (SupportingRecords == null)
                {
                    // The list details are loaded first, because the rule type and price book
                    // fields feed the support-record query.
                    LoadRuleListDetails();
                    SupportingRecords = EditorDataAccess.GetRuleSupportRecords(ListRuleType, ListPriceBookID, null);
                }
            }

            /// <summary>
            /// Gets the IDs of any custom calculations that have the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetCustomCalculationIDs(string name)
            {
                LoadSupportingRecords();
                List<int> ids = new List<int>();
                foreach (CustomCalculation cal in SupportingRecords.CustomCalculations)
                {
                    if (cal.Name == name)
                    {
                        ids.Add(cal.ID);
                    }
                }
                return ids;
            }

            /// <summary>
            /// Gets the custom calculation with the specified ID in the rule support records collection.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public CustomCalculation GetCustomCalculation(int id)
            {
                LoadSupportingRecords();
                return SupportingRecords.CustomCalculations.FindByID(id);
            }

            /// <summary>
            /// Gets the IDs of any rule lookup tables with the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetRuleLookupTableIDs(string name)
            {
                LoadSupportingRecords();
                List<int> ids = new List<int>();
                foreach (RuleLookup cal in SupportingRecords.RuleLookupTables)
                {
                    if (cal.Name == name)
                    {
                        ids.Add(cal.ID);
                    }
                }
                return ids;
            }

            /// <summary>
            /// Gets the rule lookup table with the specified ID in the rule support records collection.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public RuleLookup GetRuleLookupTable(int id)
            {
                LoadSupportingRecords();
                return SupportingRecords.RuleLookupTables.FindByID(id);
            }

            /// <summary>
            /// Gets the backend name for the specified series ID.
            /// </summary>
            /// <param name="seriesID"></param>
            /// <returns></returns>
            public string GetSeriesBackendName(int seriesID)
            {
                LoadSeries();
                // A linear search of the series templates, which are loaded once; an unknown ID
                // returns null, and export reports that.
                foreach (Template template in Series)
                {
                    if (template.ID == seriesID)
                    {
                        return template.BackendName;
                    }
                }
                return null;
            }

            /// <summary>
            /// Gets the ID list for the specified series backend name.
            /// </summary>
            /// <param name="seriesBackendName"></param>
            /// <returns></returns>
            public List<int> GetSeriesIDs(string seriesBackendName)
            {
                LoadSeries();
                List<int> ret = new List<int>();
                foreach (Template template in Series)
                {
                    if (template.BackendName == seriesBackendName)
                    {
                        ret.Add(template.ID);
                    }
                }
                return ret;
            }

            private void LoadSeries()
            {
                if (Series == null)
                {
                    Series = EditorDataAccess.GetTemplatesByType(TemplateTypes.Series, false);
                }
            }

            /// <summary>
            /// Gets the IDs of any product groups that have the specified name.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            public List<int> GetProductGroupIDs(string name)
            {
                return GetIDsForName(LoadProductGroups(), name);
            }

            private NameValue.NameIDList LoadProductGroups()
            {
                string cacheKey = "ProductGroups";

                NameValue.NameIDList cache;
                if (!NameIDCaches.TryGetValue(cacheKey, out cache))
                {
                    cache = EditorDataAccess.GetProductGroupNames();
                    NameIDCaches.Add(cacheKey, cache);
                }
                return cache;
            }

            /// <summary>
            /// Gets the PKClientGrouping with the specified ID.
            /// </summary>
            /// <param name="id"></param>
            /// <returns></returns>
            public ClientInfoForRule GetPKClientGrouping(int id)
            {
                LoadPKClientGroupings();
                foreach (ClientGroupingForAdmin cgfa in PKClientGroupings)
                {
                    if (cgfa.PKClientGroupID == id)
                    {
                        // Only the type, backend name and integer ID are returned, which is what
                        // export writes for a PK client grouping.
                        return new ClientInfoForRule()
                        {
                            ClientGroupingType = cgfa.GroupType,
                            Name = cgfa.GroupBackendName,
                            IntID = id
                        };
                    }
                }
                return null;
            }

            /// <summary>
            /// Gets the IDs of a PKClientGrouping.
            /// </summary>
            /// <returns></returns>
            public List<int> GetPKClientGroupingIDs(string groupType, string groupBackendName)
            {
                LoadPKClientGroupings();

                List<int> ret = new List<int>();
                foreach (ClientGroupingForAdmin cgfa in PKClientGroupings)
                {
                    // Both the backend name and the type must match, so the same name under two
                    // types gives separate IDs.
                    if (cgfa.GroupBackendName == groupBackendName && cgfa.GroupType == groupType)
                    {
                        ret.Add(cgfa.PKClientGroupID);
                    }
                }
                return ret;
            }

            private void LoadPKClientGroupings()
            {
                if (PKClientGroupings == null)
                {
                    PKClientGroupings = EditorDataAccess.GetAllPKClientGroupings();
                }
            }
        }

        #endregion
    }
}
