using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;
using TormeVex;
using TormeVex.NameValue;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.TemplatesLogicCore
{
    /// <summary>
    /// Manages import and export of non-dimensional lookup tables.
    /// </summary>
    public class LookupTableImportExportManager
    {
        #region class fields and properties

        /// <summary>
        /// Gets or sets the lookup table use type.
        /// </summary>
        private RuleLookupUseTypes UseType { get; set; }

        /// <summary>
        /// Gets or sets the lookup table type.
        /// </summary>
        private RuleLookupTypes LookupType { get; set; }

        /// <summary>
        /// Gets or sets the price book ID.
        /// </summary>
        private int PriceBookID { get; set; }

        /// <summary>
        /// Gets or sets the change control logger.
        /// </summary>
        private PKChangeControl ChangeControl { get; set; }

        /// <summary>
        /// Gets or sets the user ID.
        /// </summary>
        private Guid UserID { get; set; }

        /// <summary>
        /// Gets or sets the user name.
        /// </summary>
        private string UserName { get; set; }

        /// <summary>
        /// Gets or sets the list of locks acquired during export/import.
        /// </summary>
        private List<Lock> Locks { get; set; }

        /// <summary>
        /// Gets or sets the data accessor.
        /// </summary>
        private LookupTableImportExportDataAccess DataAccess { get; set; }

        /// <summary>
        /// Gets or sets the worker.
        /// </summary>
        private BackgroundWorker BackgroundWorker { get; set; }

        /// <summary>
        /// Gets or sets the function for getting clipboard text.
        /// </summary>
        private Func<string> GetClipboardText { get; set; }

        /// <summary>
        /// Gets or sets the action for setting clipboard text.
        /// </summary>
        private Action<string> SetClipboardText { get; set; }

        /// <summary>
        /// Gets or sets an object with all RuleLookup properties set to its default value.
        /// </summary>
        private RuleLookup DefaultLookup { get; set; }

        /// <summary>
        /// Gets or sets an object with all RuleLookupColumn properties set to its default value.
        /// </summary>
        private RuleLookupColumn DefaultColumn { get; set; }

        /// <summary>
        /// Gets or sets an object with all SimpleRuleQuestion properties set to its default value.
        /// </summary>
        private SimpleRuleQuestion DefaultQuestion { get; set; }

        /// <summary>
        /// Gets the list of names and IDs of the records that were imported during the last import session.
        /// For "import as new" this is a list of imported clones. For "import replace" this is a list of
        /// modified existing records. The list can be empty or null.
        /// </summary>
        public List<NameID> ImportedRecords { get; private set; }

        #endregion

        #region constructor and setters

        /// <summary>
        /// Initializes the export/import manager. Use SetWorker afterward
        /// if you have a background worker.
        /// </summary>
        /// <param name="useType">The use type to export tables of.</param>
        /// <param name="lookupType">The lookup type to export tables of.</param>
        /// <param name="changeControl">(optional) The change control logger.</param>
        /// <param name="userID">(optional) The user ID.</param>
        /// <param name="userName">(optional) The name of the user who will be used for acquiring locks.</param>
        /// <param name="dataAccess">(optional) The data access provider.</param>
        /// <param name="getClipboardText">(optional) A function for getting the text currently stored in the clipboard.</param>
        /// <param name="setClipboardText">(optional) A function for setting text to the clipboard.</param>
        public LookupTableImportExportManager(RuleLookupUseTypes useType, RuleLookupTypes lookupType, PKChangeControl changeControl,
            Guid userID, string userName, IEditorDataAccess dataAccess, Func<string> getClipboardText, Action<string> setClipboardText)
        {
            UseType = useType;
            LookupType = lookupType;
            ChangeControl = changeControl;
            UserID = userID;
            UserName = userName;
            GetClipboardText = getClipboardText;
            SetClipboardText = setClipboardText;
            // The price book is fixed at 0, and that value is passed to the data access object and
            // to every table created on import.
            PriceBookID = 0;
            Locks = new List<Lock>();
            // The data access object, and every cache inside it, lasts as long as this manager.
            DataAccess = new LookupTableImportExportDataAccess(dataAccess, useType, lookupType, PriceBookID);
        }

        /// <summary>
        /// Sets the background worker so that actions in this class can report progress and optionally support cancellation.
        /// </summary>
        /// <param name="worker">Set this if the manager should report progress or support cancel.</param>
        public void SetWorker(BackgroundWorker worker)
        {
            BackgroundWorker = worker;
        }

        #endregion

        #region progress stage helpers

        /// <summary>
        /// Checks if the worker has requested cancellation.
        /// </summary>
        /// <returns></returns>
        private bool IsCanceled()
        {
            if (BackgroundWorker != null && BackgroundWorker.CancellationPending)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Gets or sets the current progress counter for this stage.
        /// </summary>
        private int ProgressCounter { get; set; }

        /// <summary>
        /// Gets or sets the total progress counter for this stage.
        /// </summary>
        private int ProgressMax { get; set; }

        /// <summary>
        /// Gets or sets the current stage's label.
        /// </summary>
        private string ProgressStageLabel { get; set; }

        /// <summary>
        /// Starts a new stage of progress tracking.
        /// </summary>
        /// <param name="stageLabel">The name of this stage.</param>
        /// <param name="max">The maximum value of progress for this stage, typically the number of lookup tables to process.</param>
        private void StartProgressStage(string stageLabel, int max)
        {
            ProgressCounter = 0;
            ProgressMax = max;
            ProgressStageLabel = stageLabel;
            if (BackgroundWorker != null)
            {
                // Each stage reports 0% with its label first, so the UI can show the new stage
                // before any work finishes.
                BackgroundWorker.ReportProgress(0, ProgressStageLabel);
            }
        }

        /// <summary>
        /// Adjusts the progress counter for the current stage and fires an event to report the new percentage.
        /// </summary>
        private void IncreaseProgress()
        {
            ProgressCounter++;
            if (BackgroundWorker != null)
            {
                int progressPercent;
                // A counter of zero or less reports 0%, and a counter at or past the maximum
                // reports 100%, so the value passed to ReportProgress stays between 0 and 100.
                if (ProgressCounter <= 0)
                {
                    progressPercent = 0;
                }
                else if (ProgressCounter >= ProgressMax)
                {
                    progressPercent = 100;
                }
                else
                {
                    // Integer division rounds down, so 3 of 7 tables reports 42%. Dividing only in
                    // this branch also avoids dividing by a maximum of zero.
                    progressPercent = ProgressCounter * 100 / ProgressMax;
                }
                BackgroundWorker.ReportProgress(progressPercent, ProgressStageLabel);
            }
        }

        #endregion
        #region import/export common helpers

        /// <summary>
        /// Determines if lookup table import/export is implemented for the given use type and lookup type.
        /// Use this to test before attempting an export.
        /// </summary>
        /// <param name="useType">Use type of tables to export.</param>
        /// <param name="lookupType">Lookup type of this manager. Only attribute lookup type is supported.</param>
        /// <returns></returns>
        public static bool IsImplemented(RuleLookupUseTypes useType, RuleLookupTypes lookupType)
        {
            // Only attribute-rule (non-dimensional) tables are supported, and only for the use
            // types listed below.
            if (!IsAttributeRule(useType, lookupType))
            {
                return false;
            }
            switch (useType)
            {
                case RuleLookupUseTypes.PriceMod:
                case RuleLookupUseTypes.Grille:
                case RuleLookupUseTypes.LandscapeWidth:
                case RuleLookupUseTypes.LandscapeHeight:
                case RuleLookupUseTypes.SubUnit:
                case RuleLookupUseTypes.DrawingParameter:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// True for AttributeRule, and for a drawing parameter table list the lookup type its form opens it under
        /// (Dimensional) or its tables are loaded with (DatabaseLookup): those tables have no lookup type column.
        /// </summary>
        private static bool IsAttributeRule(RuleLookupUseTypes useType, RuleLookupTypes lookupType)
        {
            return lookupType == RuleLookupTypes.AttributeRule || useType == RuleLookupUseTypes.DrawingParameter &&
                (lookupType == RuleLookupTypes.Dimensional || lookupType == RuleLookupTypes.DatabaseLookup);
        }

        /// <summary>
        /// Exports the given lookup tables to a file or clipboard. IDs for referenced records are changed into
        /// backend names. Acquiring and releasing locks is handled inside, and progress of long-running actions
        /// within is reported to the background worker.
        /// </summary>
        /// <param name="tables">The names and IDs of the lookup tables to export.</param>
        /// <param name="filePath">A valid path to a file to create, or null.</param>
        /// <returns>User visible message of the error, or null on success.</returns>
        public string ExportLookupTables(List<NameID> tables, string filePath)
        {
            // A return inside the try still runs the finally block. Every early error return and
            // cancel therefore releases the locks taken so far.
            try // eat exception so we can release locks before returning
            {
                if (!IsImplemented(UseType, LookupType))
                {
                    return "Lookup table export has not been implemented for this type of table.";
                }
                // acquire locks on all tables first, since if user can't lock one of them we want to abort
                StartProgressStage(Strings.AcquiringLocks, tables.Count);
                foreach (var nextTable in tables)
                {
                    var error = AcquireLocks(nextTable.ID, true);
                    if (error != null)
                    {
                        return error;
                    }
                    IncreaseProgress();
                    if (IsCanceled())
                    {
                        // A cancel returns null, the same value as success. The caller has to
                        // check cancellation itself.
                        return null;
                    }
                }
                // generate XML document and write to file or clipboard
                StartProgressStage(Strings.GeneratingXml, tables.Count);
                if (filePath == null) // export/import to clipboard
                {
                    if (SetClipboardText == null)
                    {
                        // This throw is not caught here. It leaves the method after the finally
                        // block has released the locks.
                        throw new InvalidOperationException("Export must provide either a file name or a delegate for setting clipboard text.");
                    }
                    StringBuilder sb = new StringBuilder();
                    using (XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings()))
                    {
                        try
                        {
                            // The clipboard is written only after the whole XML document has been
                            // built. A failed serialization leaves the clipboard unchanged.
                            WriteLookupTablesXML(writer, tables);
                        }
                        catch (Exception ex)
                        {
                            return "Failed to export the lookup tables. " + ex.Message;
                        }
                    }
                    try
                    {
                        SetClipboardText(sb.ToString());
                    }
                    catch (System.Reflection.TargetInvocationException ti) // unwrap inner exception
                    {
                        return "Failed to export the lookup tables. " + ti.InnerException.Message;
                    }
                    catch (Exception ex)
                    {
                        return "Failed to export the lookup tables. " + ex.Message;
                    }
                }
                else // export/import to file
                {
                    try
                    {
                        var directory = Path.GetDirectoryName(filePath);
                        // GetDirectoryName returns an empty string for a bare file name, which
                        // means the current directory, so no directory is created.
                        if (!string.IsNullOrEmpty(directory) && !Directory.Exists(directory))
                        {
                            Directory.CreateDirectory(directory);
                        }
                        // XmlWriter.Create writes the file directly. A serialization error part
                        // way through can leave a partly written file on disk.
                        using (XmlWriter writer = XmlWriter.Create(filePath, XmlSettingHelper.GetSettings()))
                        {
                            WriteLookupTablesXML(writer, tables);
                        }
                    }
                    catch (Exception ex)
                    {
                        return "Failed to export the lookup tables. " + ex.Message;
                    }
                }
                return null; // aka, no error was detected
            }
            finally
            {
                // always release locks - do this inside it's own method to ensure it doesn't
                // throw an exception of it's own that covers up the original error, if any
                ReleaseAllLocks();
            }
        }

        /// <summary>
        /// Creates a user visible default file name for export to file.
        /// </summary>
        /// <param name="tables">The tables being exported.</param>
        /// <param name="useType">The use type of the tables.</param>
        /// <returns></returns>
        public static string GetDefaultExportFileName(List<NameID> tables, RuleLookupUseTypes useType)
        {
            string format;
            if (tables == null || tables.Count == 0)
            {
                // With no tables the name has no placeholders, and the string.Format below is
                // skipped.
                format = useType.ToString() + " lookup table.xml";
            }
            else if (tables.Count == 1)
            {
                format = useType.ToString() + " lookup table {0}.xml";
            }
            else
            {
                format = useType.ToString() + " lookup table {0} and {1} more.xml";
            }
            if (tables != null && tables.Count > 0)
            {
                // The first table's ID, not its name, goes into the file name, and {1} is the
                // number of other tables. For example, three tables where the first has ID 12 and
                // the use type is PriceMod give "PriceMod lookup table 12 and 2 more.xml". With
                // one table the extra argument is ignored.
                format = string.Format(format, tables[0].ID, tables.Count - 1);
            }
            return format;
        }

        #endregion
        #region import replace (by name)

        /// <summary>
        /// Imports the tables from the XML document. Each table replaces the existing table with the same name,
        /// keeping the current table ID. A table whose name is not in the list aborts the import. Acquiring and
        /// releasing locks is handled inside, and progress of long-running actions within is reported to the
        /// background worker.
        /// </summary>
        /// <param name="filePaths">0 or more valid file paths, or null to use the clipboard.</param>
        /// <returns>User visible message of the error, or null on success.</returns>
        public string ImportReplaceLookupTablesByName(string[] filePaths)
        {
            try // eat exceptions so we can release locks before returning
            {
                ImportedRecords = new List<NameID>();
                string errorMessage = null; // aka, no error was detected

                // load XML
                var lookupTables = LoadExportedLookupTables(filePaths, out errorMessage);
                if (errorMessage != null)
                {
                    return errorMessage;
                }
                // abort if user clicked cancel
                if (IsCanceled())
                {
                    return null;
                }

                // make sure there are no duplicate names in the lookup tables and
                // get a list of existing tables with the names we'll replace
                HashSet<string> xmlLookupNames = new HashSet<string>(); // used to detect if the import xml has duplicate names
                // tablesToReplace is filled in the same order as lookupTables. The validation and
                // save loops below pair entries by index.
                List<NameID> tablesToReplace = new List<NameID>(lookupTables.Count); // same index as in lookupTables

                // acquire locks on all the table we're going to replace
                StartProgressStage(Strings.AcquiringLocks, lookupTables.Count);
                // The existing table names are read once. Each imported table must match one of
                // them exactly, including case.
                List<NameID> allTables = DataAccess.EditorDataAccess.GetRuleLookupTableNames(UseType, LookupType, PriceBookID);
                foreach (var oTable in lookupTables)
                {
                    // HashSet.Add returns false for a name already seen, which rejects duplicates
                    // before any lock is taken for them.
                    if (!xmlLookupNames.Add(oTable.ParentLookup.Name))
                    {
                        return string.Format("Lookup table name {0} appears multiple times in the export XML. Eliminate the duplicate and try again. The import was aborted before saving any lookup tables.", oTable.ParentLookup.Name);
                    }
                    var toReplace = allTables.Find(x => x.Name == oTable.ParentLookup.Name);
                    if (toReplace == null)
                    {
                        return string.Format("Lookup table {0} cannot be imported by name since the name is not in this lookup table list. The import was aborted before saving any lookup tables.", oTable.ParentLookup.Name);
                    }
                    // acquire locks
                    tablesToReplace.Add(toReplace);
                    // Every target table is locked before anything is saved. One failed lock
                    // aborts the import with nothing changed.
                    errorMessage = AcquireLocks(toReplace.ID, false);
                    if (errorMessage != null)
                    {
                        return errorMessage;
                    }
                    if (IsCanceled())
                    {
                        return null;
                    }
                    IncreaseProgress();
                }

                // re-validate the lookup table names
                StartProgressStage(Strings.ValidatingNames, lookupTables.Count);
                for (int index = 0; index < lookupTables.Count; index++)
                {
                    // Validation passes the ID of the table being replaced, so the table's own
                    // current name is not counted as a conflict.
                    errorMessage = LookupTableHelper.ValidateLookupTableName(DataAccess.EditorDataAccess, 
                        lookupTables[index].ParentLookup.Name, tablesToReplace[index].ID, UseType, 
                        lookupTables[index].ParentLookup.PriceBookID);
                    if (errorMessage != null)
                    {
                        return errorMessage;
                    }
                    IncreaseProgress();
                }
                
                // abort if user clicked cancel
                if (IsCanceled())
                {
                    return null;
                }
                // save each lookup table
                StartProgressStage(Strings.SavingUpdatedLookup, lookupTables.Count);
                var exportImportPairs = new List<Tuple<NameID, NameID>>();
                for (int index = 0; index < lookupTables.Count; index++)
                {
                    try
                    {
                        // Tables are saved one at a time with no rollback. A throw or a cancel
                        // leaves the earlier tables saved.
                        SaveReplacedImportedLookup(lookupTables[index], tablesToReplace[index], exportImportPairs);
                        IncreaseProgress();
                        if (IsCanceled())
                        {
                            break;
                        }
                    }
                    catch (Exception ex)
                    {
                        // The loop stops at the first failure. Tables after it are not attempted,
                        // and tables before it stay saved.
                        errorMessage = "An error occurred while saving the lookup tables. The import may have saved some of the lookup tables partially or completely. " + ex.Message;
                        break;
                    }
                }

                // Only the pairs actually added during saving are logged, so a partial import logs
                // a partial list.
                FireChangeControl(exportImportPairs, false, true);

                // nothing else happens after save all the tables and log them, so we can release all
                // locks now - do so before the HandleCancelAfterSave so that it can happen after unlock
                ReleaseAllLocks();

                HandleCancelAfterSave(ref errorMessage, exportImportPairs);
                return errorMessage;
            }
            finally
            {
                // always release locks - do this inside it's own method to ensure it doesn't
                // throw an exception of it's own that covers up the original error, if any
                ReleaseAllLocks();
            }
        }

        #endregion
        #region import replace (by ID)
        
        /// <summary>
        /// Imports the table from the XML document, replacing the table with the
        /// given existing table ID. Acquiring and releasing locks is handled
        /// inside, and progress of long-running actions within is reported to the background worker.
        /// </summary>
        /// <param name="filePath">1 valid file path, or null to use the clipboard.</param>
        /// <param name="tableToReplace">The table to replace, which will retain its current ID in the database and other tables.</param>
        /// <returns>User visible message of the error, or null on success.</returns>
        public string ImportReplaceLookupTable(string filePath, NameID tableToReplace)
        {
            try // eat exceptions so we can release locks before returning
            {
                ImportedRecords = new List<NameID>();
                string errorMessage = null; // aka, no error was detected

                // Here the target is locked before the XML is read, while the by-name import reads
                // first because the target names come from the XML.
                StartProgressStage(Strings.AcquiringLocks, 1);
                errorMessage = AcquireLocks(tableToReplace.ID, false);
                if (errorMessage != null)
                {
                    return errorMessage;
                }
                IncreaseProgress();
                if (IsCanceled())
                {
                    return null;
                }

                // load XML
                var lookupTables = LoadExportedLookupTables(filePath == null ? null : new string[] { filePath }, out errorMessage);
                if (errorMessage != null)
                {
                    return errorMessage;
                }
                // abort if user clicked cancel
                if (IsCanceled())
                {
                    return null;
                }
                // make sure the xml contains exactly one lookup table
                if (lookupTables.Count != 1)
                {
                    return "The export XML contains multiple lookup tables and cannot be used to replace a single lookup table.";
                }
                StartProgressStage(Strings.ValidatingNames, lookupTables.Count);
                // Validation uses tableToReplace.ID so that the replaced table's current name is
                // not reported as a duplicate.
                errorMessage = LookupTableHelper.ValidateLookupTableName(DataAccess.EditorDataAccess,
                    lookupTables[0].ParentLookup.Name, tableToReplace.ID, UseType,
                    lookupTables[0].ParentLookup.PriceBookID);
                if (errorMessage != null)
                {
                    return errorMessage;
                }
                IncreaseProgress();

                // save the lookup table
                StartProgressStage(Strings.SavingUpdatedLookup, 1);
                var exportImportPairs = new List<Tuple<NameID, NameID>>();
                try
                {
                    SaveReplacedImportedLookup(lookupTables[0], tableToReplace, exportImportPairs);
                    IncreaseProgress();
                }
                catch (Exception ex)
                {
                    errorMessage = "An error occurred while saving the lookup table. The import may have partially saved the lookup table. " + ex.Message;
                }

                // Even after a failed save the attempted pair is logged, because
                // SaveReplacedImportedLookup adds it before saving.
                FireChangeControl(exportImportPairs, false, false);

                // nothing else happens after save all the tables and log them, so we can release all
                // locks now - do so before the HandleCancelAfterSave so that it can happen after unlock
                ReleaseAllLocks();

                HandleCancelAfterSave(ref errorMessage, exportImportPairs);
                return errorMessage;
            }
            finally
            {
                // always release locks - do this inside it's own method to ensure it doesn't
                // throw an exception of it's own that covers up the original error, if any
                ReleaseAllLocks();
            }
        }
        
        #endregion
        #region new table importer
        /// <summary>
        /// Imports the tables from the XML document as new tables. The table names are validated before
        /// anything is saved. Progress of long-running actions within is reported to the background worker.
        /// </summary>
        /// <param name="filePaths">0 or more valid file paths, or null to use the clipboard.</param>
        /// <returns>User visible message of the error, or null on success.</returns>
        public string ImportNewLookupTables(string[] filePaths)
        {
            try // eat exceptions so we can release locks before returning
            {
                ImportedRecords = new List<NameID>();
                string errorMessage = null; // aka, no error was detected

                // load XML
                var lookupTables = LoadExportedLookupTables(filePaths, out errorMessage);
                if (errorMessage != null)
                {
                    return errorMessage;
                }
                // abort if user clicked cancel
                if (IsCanceled())
                {
                    return null;
                }

                // validate the names of the new tables
                StartProgressStage(Strings.ValidatingNames, lookupTables.Count);
                foreach (var oTable in lookupTables)
                {
                    // ID 0 means there is no existing table, so the imported name must not clash
                    // with any current name.
                    errorMessage = LookupTableHelper.ValidateLookupTableName(DataAccess.EditorDataAccess,
                        oTable.ParentLookup.Name, 0, UseType, oTable.ParentLookup.PriceBookID);
                    if (errorMessage != null)
                    {
                        return errorMessage;
                    }
                    IncreaseProgress();
                }
                
                // abort if user clicked cancel
                if (IsCanceled())
                {
                    return null;
                }

                // save each lookup table
                StartProgressStage(Strings.SavingUpdatedLookup, lookupTables.Count);
                var exportImportPairs = new List<Tuple<NameID, NameID>>();
                try
                {
                    // SaveNewImportedLookups checks for cancel before each table. A cancel returns
                    // quietly, leaving earlier tables saved.
                    SaveNewImportedLookups(lookupTables, exportImportPairs);
                }
                catch (Exception ex)
                {
                    errorMessage = "An error occurred while saving the lookup tables. The import may have saved some of the lookup tables partially or completely. " + ex.Message;
                }

                FireChangeControl(exportImportPairs, true, false);

                // nothing else happens after save all the tables and log them, so we can release all
                // locks now - do so before the HandleCancelAfterSave so that it can happen after unlock
                ReleaseAllLocks();

                HandleCancelAfterSave(ref errorMessage, exportImportPairs);
                return errorMessage;
            }
            finally
            {
                // always release locks - do this inside it's own method to ensure it doesn't
                // throw an exception of it's own that covers up the original error, if any
                ReleaseAllLocks();
            }
        }

        #endregion
        #region non-interface helpers

        /// <summary>
        /// Gets a string version of the given NameID, useful for warnings and errors.
        /// </summary>
        /// <param name="record">A valid ID and user-visible name.</param>
        /// <returns></returns>
        private string GetNameAndID(NameID record)
        {
            return $"{record.ID} - {record.Name}";
        }

        /// <summary>
        /// Loads all default objects so that each RuleLookup, SimpleRuleQuestion etc. knows its defaults.
        /// </summary>
        private void SetDefaultObjects()
        {
            DefaultLookup = new RuleLookup();
            DefaultColumn = new RuleLookupColumn();
            DefaultQuestion= new SimpleRuleQuestion();
        }

        /// <summary>
        /// Opens the export XML documents and loads the lookup tables within them into objects.
        /// Child record backend names are translated into database IDs.
        /// </summary>
        /// <param name="filePaths">0 or more valid file paths, or null to use the clipboard.</param>
        /// <param name="failureMessage">Provides a user-visible message describing why the file loading failed.</param>
        /// <returns></returns>
        private List<RuleLookupAttrRecordList> LoadExportedLookupTables(string[] filePaths, out string failureMessage)
        {
            failureMessage = null;
            // The default objects are rebuilt before every load, so each comparison against
            // defaults uses a fresh RuleLookup, RuleLookupColumn and SimpleRuleQuestion.
            SetDefaultObjects();
            if (!IsImplemented(UseType, LookupType))
            {
                failureMessage = "Lookup table import has not been implemented for this type of table.";
                return null;
            }
            List<RuleLookupAttrRecordList> lookupTables;
            try
            {
                if (filePaths != null) // export/import to file
                {
                    lookupTables = new List<RuleLookupAttrRecordList>();

                    foreach (var nextPath in filePaths)
                    {
                        StartProgressStage(Strings.LoadingFile + Path.GetFileName(nextPath), 1);
                        XmlDocument xmlDoc = new XmlDocument();
                        // Whitespace is preserved so a cell's InnerText keeps leading and trailing
                        // spaces exactly as exported.
                        xmlDoc.PreserveWhitespace = true;
                        xmlDoc.Load(nextPath);
                        IncreaseProgress();

                        if (IsCanceled())
                        {
                            return null;
                        }

                        // A stage is started for each file, so the progress percentage restarts
                        // with every file in filePaths.
                        StartProgressStage(Strings.LoadingMapingRuleFromFile + Path.GetFileName(nextPath), GetLookupTableCount(xmlDoc.DocumentElement));
                        // Tables from all files are gathered into one list before the
                        // duplicate-name check. Two files that share a table name therefore reject
                        // the whole import.
                        lookupTables.AddRange(LoadLookupTablesFromXML(xmlDoc.DocumentElement));
                        if (IsCanceled())
                        {
                            return null;
                        }
                    }
                }
                else // export/import to clipboard
                {
                    if (GetClipboardText == null)
                    {
                        throw new InvalidOperationException("Import must provide either a file name or a delegate for getting clipboard text.");
                    }
                    StartProgressStage(Strings.LoadingXmlFromClipboard, 1);
                    string clipboardText = null;
                    try
                    {
                        // Any exception from the clipboard delegate is treated as an empty
                        // clipboard and reported the same way.
                        clipboardText = GetClipboardText(); // will throw error for certain legal but non-convertible types of clipboard contents
                    }
                    catch
                    {
                        clipboardText = null;
                    }
                    // A quick text check comes before parsing, so any non-XML clipboard content
                    // gets the plain message below instead of an XML parser error.
                    if (string.IsNullOrEmpty(clipboardText) || !clipboardText.Contains("<PKLookupTables"))
                    {
                        failureMessage = "The clipboard doesn't have a PKLookupTables XML document.";
                        return null;
                    }
                    XmlDocument xmlDoc = new XmlDocument();
                    xmlDoc.PreserveWhitespace = true;
                    xmlDoc.LoadXml(clipboardText);
                    IncreaseProgress();
                    if (IsCanceled())
                    {
                        return null;
                    }
                    StartProgressStage(Strings.LoadingMapingLookupFromXml, GetLookupTableCount(xmlDoc.DocumentElement));
                    lookupTables = LoadLookupTablesFromXML(xmlDoc.DocumentElement);
                    if (IsCanceled())
                    {
                        return null;
                    }
                }
            }
            catch (Exception ex) // could be file system exceptions such as cannot find file, or other helper functions might throw when parsing XML
            {
                failureMessage = "Failed to load the lookup tables from the export XML or to update the tables' links to other records. The import was aborted before saving any lookup tables. " + Environment.NewLine + Environment.NewLine + ex.Message;
                return null;
            }
            // Zero tables, whether from empty files or an empty filePaths array, is an error.
            // Callers can then assume at least one table.
            if (lookupTables.Count == 0)
            {
                failureMessage = "The import XML contains no lookup tables.";
                return null;
            }
            // make sure there are no duplicate names in the range
            foreach (var oTable in lookupTables)
            {
                // Tables are compared by reference, so a table never counts as its own duplicate.
                // Any two tables with the same name fail the load, whichever file they came from.
                if (lookupTables.Exists(x => x != oTable && x.ParentLookup.Name == oTable.ParentLookup.Name))
                {
                    failureMessage = "The import XML contains multiple tables with the same name. Names must be unique. The import was aborted before saving any lookup tables.";
                    return null;
                }
            }
            failureMessage = null;
            return lookupTables;
        }

        /// <summary>
        /// Counts the number of lookup tables inside the given XML document's lookup table collection.
        /// </summary>
        /// <param name="parentNode">The document element for a lookup table export XML document.</param>
        /// <returns></returns>
        private int GetLookupTableCount(XmlElement parentNode)
        {
            int count = 0;
            foreach (var childNode in GetChildElements(parentNode))
            {
                if (childNode.Name == "PKLookupTable")
                {
                    count++;
                }
            }
            return count;
        }

        /// <summary>
        /// Saves an exported and validated lookup table, while keeping the ID of the table to be replaced.
        /// </summary>
        /// <param name="updatedLookup">The lookup table from the export XML after backend names were converted to database IDs.</param>
        /// <param name="tableToReplace">The existing ID and name of the lookup table to be overwritten.</param>
        /// <param name="exportImportPairs">List of export from -> import to pairs that will form our change control logging.</param>
        private void SaveReplacedImportedLookup(RuleLookupAttrRecordList updatedLookup, NameID tableToReplace, List<Tuple<NameID, NameID>> exportImportPairs)
        {
            var lookupKey = new NameID() { ID = updatedLookup.ParentLookup.ID, Name = updatedLookup.ParentLookup.Name };
            exportImportPairs.Add(new Tuple<NameID, NameID>(lookupKey, tableToReplace));

            // Save with ID=0 and with the ID of the table to replace
            updatedLookup.ParentLookup.ID = 0;
            LookupTableHelper.SaveNonDimLookup(DataAccess.EditorDataAccess, null, updatedLookup,
                updatedLookup.ParentLookup.Name, tableToReplace.ID, true, out bool isModified);
            // This reads ParentLookup.ID after SaveNonDimLookup returns, so ImportedRecords holds
            // whatever ID the save left on the object, not the exported ID. The pair for change
            // control is added before the save, so a save that throws still leaves its pair in
            // exportImportPairs and gets logged.
            ImportedRecords.Add(new NameID() { ID = updatedLookup.ParentLookup.ID, Name = updatedLookup.ParentLookup.Name });
        }

        /// <summary>
        /// Saves exported and validated new lookup tables.
        /// </summary>
        /// <param name="lookupTables">The lookup tables from the export XML after backend names were converted to database IDs.</param>
        /// <param name="exportImportPairs">List of export from -> import to pairs that will form our change control logging.</param>
        private void SaveNewImportedLookups(List<RuleLookupAttrRecordList> lookupTables, List<Tuple<NameID, NameID>> exportImportPairs)
        {
            foreach (var oTable in lookupTables)
            {
                if (IsCanceled())
                {
                    return;
                }
                var exportName = new NameID() { ID = oTable.ParentLookup.ID, Name = oTable.ParentLookup.Name };
                // The ID is cleared so the table is saved as a new record. The exported ID was
                // copied into exportName first.
                oTable.ParentLookup.ID = 0;
                LookupTableHelper.SaveNonDimLookup(DataAccess.EditorDataAccess, null, oTable,
                    oTable.ParentLookup.Name, 0, true, out bool isModified);
                // This is read after the save, so importName holds whatever ID the save left on
                // the object.
                var importName = new NameID() { ID = oTable.ParentLookup.ID, Name = oTable.ParentLookup.Name };
                exportImportPairs.Add(new Tuple<NameID, NameID>(exportName, importName));
                ImportedRecords.Add(new NameID() { ID = oTable.ParentLookup.ID, Name = oTable.ParentLookup.Name });
                IncreaseProgress();
            }
        }

        /// <summary>
        /// Handles failure message for the case where the lookup table save may have partially completed.
        /// </summary>
        /// <param name="failureMessage">Non-null string if an error has already been detected.</param>
        /// <param name="exportImportPairs">The progress made importing the lookup tables so far.</param>
        private void HandleCancelAfterSave(ref string failureMessage, List<Tuple<NameID, NameID>> exportImportPairs)
        {
            // make sure user knows the changes made before they clicked cancel were not reverted
            if (IsCanceled() && failureMessage == null)
            {
                // The count covers every pair recorded before the cancel, so the user sees how
                // many tables stayed saved.
                failureMessage = string.Format("The import was canceled after {0} lookup tables were already saved. Those changes have already been committed and cannot be automatically undone.", exportImportPairs.Count);
            }
        }

        /// <summary>
        /// Logs the saved export/import pairs to change control.
        /// Call after saving all lookup tables (new or replaced) but before releasing locks.
        /// </summary>
        /// <param name="exportImportPairs">List of export from -> import to pairs that will form our change control logging.</param>
        /// <param name="importAsNew">True if a new table will appear for each from -> to pair, otherwise an existing table is the to pair record.</param>
        /// <param name="replaceByID">Ignored if importAsNew is true. Otherwise, true if the from record might be expected to replace the same ID as the to record, otherwise replacement was by name.</param>
        private void FireChangeControl(List<Tuple<NameID, NameID>> exportImportPairs, bool importAsNew, bool replaceByID)
        {
            // Nothing is logged when no table was saved. Otherwise ChangeControl is called without
            // a null check, so every import that saves needs a logger.
            if (exportImportPairs.Count > 0)
            {
                StartProgressStage(Strings.RecordingChangeHistory, 1);
                ChangeControl.SaveLookupTablesImported(exportImportPairs, importAsNew, replaceByID,
                    UseType, LookupType);
                IncreaseProgress();
            }
        }

        /// <summary>
        /// Creates a new lookup table with defaults correct for the manager's use type and lookup type.
        /// </summary>
        /// <returns></returns>
        private RuleLookupAttrRecordList GetNewLookupTableForCurrentList()
        {
            RuleLookupAttrRecordList newTable = new RuleLookupAttrRecordList();
            newTable.ParentLookup.UseType = UseType;
            newTable.ParentLookup.LookupType = LookupType;
            newTable.ParentLookup.PriceBookID = PriceBookID;
            // This throw comes after the properties are set, but the table is discarded, so no
            // modeling-rule table is ever returned.
            if (UseType == RuleLookupUseTypes.ModelingRule)
            {
                // model rule lookup tables are not supported
                throw new NotImplementedException();
            }
            return newTable;
        }
        #endregion
        #region export serializer

        /// <summary>
        /// Writes the given lookup tables to XML. Child tables, grille app/pattern, series and other referenced records
        /// are written using their backend names.
        /// </summary>
        /// <param name="writer">An opened XML writer.</param>
        /// <param name="lookupTables">The lookup tables to write.</param>
        private void WriteLookupTablesXML(XmlWriter writer, List<NameID> lookupTables)
        {
            // The export also compares against fresh default objects, so only properties the
            // format can carry may differ from them.
            SetDefaultObjects();
            writer.WriteStartElement("PKLookupTables");
            writer.WriteAttributeString("UseType", UseType.ToString());
            writer.WriteAttributeString("LookupType", LookupType.ToString());
            if (UseType == RuleLookupUseTypes.ModelingRule)
            {
                // model rule lookup tables are not supported
                throw new NotImplementedException();
            }
            foreach (var lookupTableID in lookupTables)
            {
                WriteLookupTableXML(writer, lookupTableID);
                // A cancel stops further tables, but the root element is still closed, so the text
                // produced so far stays well-formed.
                if (IsCanceled())
                {
                    break;
                }
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes the given lookup table to XML. Child tables, grille app/pattern, series and other referenced records
        /// are written using their backend names.
        /// </summary>
        /// <param name="writer">An XML writer, currently after the lookup tables start node.</param>
        /// <param name="lookupTableID">ID and name of the lookup table.</param>
        private void WriteLookupTableXML(XmlWriter writer, NameID lookupTableID)
        {
            if (!IsAttributeRule(UseType, LookupType))
            {
                // just non-dim for now
                throw new NotImplementedException();
            }
            var details = DataAccess.EditorDataAccess.GetRuleLookupAttributeRecordList(lookupTableID.ID, UseType);
            // The rows are flattened into the CellValues grid before any checks run.
            // WriteCellValues and the emptiness test further down both read that grid.
            details.ConvertRowsToCellValues();
            if (IsCanceled())
            {
                return;
            }
            // check for errors like bad columns, bad/missing/extra cells
            if (IsCanceled())
            {
                return;
            }
            List<int> invalidColumnOrders;
            List<Tuple<int, int>> invalidCells;
            var validationMessage = details.Validate(out invalidColumnOrders, out invalidCells);
            if (!string.IsNullOrEmpty(validationMessage))
            {
                // A table that fails its own validation is never exported, so import can expect
                // every exported table to validate.
                throw new ApplicationException(string.Format("Lookup table {0} has errors that must be resolved before it may be exported.", GetNameAndID(lookupTableID)) + Environment.NewLine + Environment.NewLine + validationMessage);
            }

            writer.WriteStartElement("PKLookupTable");
            writer.WriteAttributeString("LookupTableID", lookupTableID.ID.ToString());
            // The use type and lookup type are checked after LookupTableID has been written.
            // Because the throw stops the export, that partial element does not reach the
            // clipboard.
            if (details.ParentLookup.UseType != UseType || details.ParentLookup.LookupType != LookupType && !IsAttributeRule(UseType, details.ParentLookup.LookupType))
            {
                throw new InvalidOperationException(string.Format("Lookup table {0} has the wrong use type or lookup type for this export.", GetNameAndID(lookupTableID)));
            }
            writer.WriteAttributeString("Name", details.ParentLookup.Name);
            // Export is refused when any of these properties differs from a freshly constructed
            // RuleLookup. The XML format has no place to store them, and leaving them out would
            // silently change the table on import.
            if (details.ParentLookup.StandardCalculation != DefaultLookup.StandardCalculation ||
                details.ParentLookup.LookupMethod != DefaultLookup.LookupMethod ||
                details.ParentLookup.CalcDimension != DefaultLookup.CalcDimension ||
                details.ParentLookup.CustomCalculationID != DefaultLookup.CustomCalculationID ||
                details.ParentLookup.MainDimensionID != DefaultLookup.MainDimensionID ||
                details.ParentLookup.CompareDimensionID != DefaultLookup.CompareDimensionID ||
                details.ParentLookup.BOMLookupType != DefaultLookup.BOMLookupType ||
                details.ParentLookup.PriceModID != DefaultLookup.PriceModID ||
                details.ParentLookup.ValidateFullPartNumber != DefaultLookup.ValidateFullPartNumber)
            {
                throw new NotImplementedException(string.Format("Lookup table {0} uses a feature that has not been implemented for lookup table export.", GetNameAndID(lookupTableID)));
            }
            if (!string.IsNullOrEmpty(details.ParentLookup.TableNotes))
            {
                writer.WriteElementString("Notes", details.ParentLookup.TableNotes);
            }
            // A table with no columns gets no ColumnDefinitions element.
            // LoadColumnDefinitionsFromXML accepts that case.
            if (details.ParentLookup.Columns.Count > 0)
            {
                writer.WriteStartElement("ColumnDefinitions");
                foreach (var col in details.ParentLookup.Columns)
                {
                    WriteColumnDefinitionXML(writer, col, lookupTableID);
                }
                writer.WriteEndElement();
            }
            // A table with no rows gets no Rows element. On import that gives a zero-row grid.
            if (details.CellValues.GetLength(0) > 0)
            {
                WriteCellValues(writer, details, lookupTableID);
            }
            writer.WriteEndElement();
            IncreaseProgress();
        }

        /// <summary>
        /// Writes a column definition node with its question and other backend names.
        /// </summary>
        /// <param name="writer">An XML writer within ColumnDefinitions.</param>
        /// <param name="column">The column to write.</param>
        /// <param name="lookupTableID">ID and name of the lookup table.</param>
        private void WriteColumnDefinitionXML(XmlWriter writer, RuleLookupColumn column, NameID lookupTableID)
        {
            writer.WriteStartElement("ColumnDefinition");
            writer.WriteAttributeString("ColumnType", column.ColumnType.ToString());

            bool questionSupported = false;
            bool childSupported = false;
            bool parametricSupported = false;
            bool templateSupported = false;
            switch (column.ColumnType)
            {
                case RuleLookupColumnTypes.VariableTypes:
                    questionSupported = true;
                    break;
                case RuleLookupColumnTypes.Attribute:
                    templateSupported = true;
                    break;
                case RuleLookupColumnTypes.ChildLookup:
                    childSupported = true;
                    break;
                case RuleLookupColumnTypes.Parametric:
                    parametricSupported = true;
                    break;
                case RuleLookupColumnTypes.Dimension:
                case RuleLookupColumnTypes.Comparison:
                    break;
                default:
                    throw new NotImplementedException(string.Format("Lookup table {0} uses a column type which has not been implemented for export. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
            }

            // Each non-default property is written only when the column type allows it. Otherwise
            // export stops, so import never meets a child node its column type rejects.
            if (column.TemplateType != DefaultColumn.TemplateType)
            {
                if (templateSupported)
                {
                    writer.WriteElementString("TemplateType", column.TemplateType.ToString());
                }
                else
                {
                    throw new NotImplementedException(string.Format("Lookup table {0} uses a column type and property combination which has not been implemented for export. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
                }
            }
            if (column.RangeLookupID != DefaultColumn.RangeLookupID)
            {
                if (childSupported)
                {
                    // The child table is written by its Name. Import matches that name only among
                    // DimensionRule and ConditionalRule tables of the same use type, as
                    // LoadChildLookupTables shows.
                    writer.WriteElementString("ChildLookupName", column.RangeLookup.Name);
                }
                else
                {
                    throw new NotImplementedException(string.Format("Lookup table {0} uses a column type and property combination which has not been implemented for export. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
                }
            }
            if (column.ParametricParameterID != DefaultColumn.ParametricParameterID)
            {
                if (parametricSupported)
                {
                    writer.WriteElementString("DrawingParameterName", column.ParametricParameterName);
                }
                else
                {
                    throw new NotImplementedException(string.Format("Lookup table {0} uses a column type and property combination which has not been implemented for export. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
                }
            }
            if (column.SimpleRuleQuestionID != DefaultColumn.SimpleRuleQuestionID)
            {
                if (questionSupported)
                {
                    WriteSimpleRuleQuestionXML(writer, column.SRQ, lookupTableID);
                }
                else
                {
                    throw new NotImplementedException(string.Format("Lookup table {0} uses a column type and property combination which has not been implemented for export. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
                }
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes a simple rule question node within a column definition.
        /// </summary>
        /// <param name="writer">An XML writer within a column definition.</param>
        /// <param name="srq">The question to write.</param>
        /// <param name="lookupTableID">ID and name of the lookup table.</param>
        private void WriteSimpleRuleQuestionXML(XmlWriter writer, SimpleRuleQuestion srq, NameID lookupTableID)
        {
            writer.WriteStartElement("Question");
            writer.WriteAttributeString("Type", srq.Type.ToString());

            bool groupSupported = false;
            bool questionSupported = false;
            switch (srq.Type)
            {
                // questions that must be in a group
                case SimpleRuleQuestionTypes.Window:
                case SimpleRuleQuestionTypes.Wrapping:
                    groupSupported = true;
                    questionSupported = true;
                    break;
                // questions that don't use groups
                case SimpleRuleQuestionTypes.GrilleApp:
                case SimpleRuleQuestionTypes.GrillePattern:
                case SimpleRuleQuestionTypes.Layout:
                    questionSupported = true;
                    break;
                default:
                    throw new NotImplementedException(string.Format("Lookup table {0} uses a column question type which has not been implemented for export. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
            }

            if (srq.GroupID != DefaultQuestion.GroupID)
            {
                if (groupSupported)
                {
                    writer.WriteElementString("GroupName", srq.GroupName);
                }
                else
                {
                    throw new NotImplementedException(string.Format("Lookup table {0} uses a column question type and property combination which has not been implemented for export. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
                }
            }
            if (srq.QuestionID != DefaultQuestion.QuestionID)
            {
                if (questionSupported)
                {
                    writer.WriteElementString("QuestionName", srq.QuestionName);
                }
                else
                {
                    throw new NotImplementedException(string.Format("Lookup table {0} uses a column question type and property combination which has not been implemented for export. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
                }
            }
            // As for the table, any question property besides group and question differs from a
            // new SimpleRuleQuestion only when the format cannot carry it. Export stops rather
            // than dropping it.
            if (srq.AnswerName != DefaultQuestion.AnswerName ||
                srq.AnswerValue != DefaultQuestion.AnswerValue ||
                srq.CheckVisibility != DefaultQuestion.CheckVisibility ||
                srq.DimensionID != DefaultQuestion.DimensionID ||
                srq.DimensionName != DefaultQuestion.DimensionName ||
                srq.ExtensibleMullQuestionID != DefaultQuestion.ExtensibleMullQuestionID ||
                srq.GenericIntID != DefaultQuestion.GenericIntID ||
                srq.QuestionGroupOnly != DefaultQuestion.QuestionGroupOnly)
            {
                throw new NotImplementedException(string.Format("Lookup table {0} uses a column question type and property combination which has not been implemented for export. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes rows within a non-dim lookup table.
        /// </summary>
        /// <param name="writer">An XML writer, which should currently be after ColumnDefinitions.</param>
        /// <param name="details">The lookup table with its cell values.</param>
        /// <param name="lookupTableID">ID and name of the lookup table.</param>
        private void WriteCellValues(XmlWriter writer, RuleLookupAttrRecordList details, NameID lookupTableID)
        {
            writer.WriteStartElement("Rows");
            for (int rowIndex = 0; rowIndex < details.CellValues.GetLength(0); rowIndex++)
            {
                writer.WriteStartElement("Row");
                for (int colOrdinal = 0; colOrdinal < details.CellValues.GetLength(1); colOrdinal++)
                {
                    var cellValue = details.CellValues[rowIndex, colOrdinal];
                    // Only the first Columns.Count cells of a row belong to defined columns and
                    // are converted to backend names. Any further cells up to
                    // CellValues.GetLength(1) are written exactly as stored.
                    if (colOrdinal < details.ParentLookup.Columns.Count)
                    {
                        // convert ids to backend names
                        cellValue = ConvertCellValueForExport(cellValue, details.ParentLookup.Columns[colOrdinal], lookupTableID);
                    }
                    writer.WriteElementString("Cell", cellValue);
                }
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// Converts a cell value from the database to a grille app/pattern/series/template type
        /// name, as applicable.
        /// </summary>
        /// <param name="valueFromDatabase">Value from the database for this cell.</param>
        /// <param name="column">The column being exported.</param>
        /// <param name="lookupTableID">ID and name of the lookup table.</param>
        /// <returns></returns>
        private string ConvertCellValueForExport(string valueFromDatabase, RuleLookupColumn column, NameID lookupTableID)
        {
            string resultString = valueFromDatabase;
            if (column.ColumnType == RuleLookupColumnTypes.Attribute)
            {
                // values are one of a few known enumerations or series ID
                if (!int.TryParse(valueFromDatabase, out int cellValueInt))
                {
                    throw new ApplicationException(string.Format("Lookup table {0} has an unexpected (non-integer) value in one of its template columns. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
                }
                if (column.TemplateType == TemplateTypes.VariableTypes)
                {
                    // export as series backend name
                    var seriesBackendName = DataAccess.GetSeriesBackendName(cellValueInt);
                    if (string.IsNullOrEmpty(seriesBackendName))
                    {
                        throw new ApplicationException(string.Format("Lookup table {0} uses a series that no longer exists or has no backend name. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
                    }
                    resultString = seriesBackendName;
                }
                else
                {
                    // export as enum name
                    Type templateTypeEnum;
                    // The export half of the TemplateType-to-enum mapping. It has to match
                    // ConvertCellValueForImport case for case, or a name written here will not
                    // parse on import.
                    switch (column.TemplateType)
                    {
                        case TemplateTypes.ProductType:
                            templateTypeEnum = typeof(WindowTypes);
                            break;
                        case TemplateTypes.WallType:
                        case TemplateTypes.Frame:
                            templateTypeEnum = typeof(ProductTypes);
                            break;
                        case TemplateTypes.SubUnit:
                            templateTypeEnum = typeof(SubUnitTypes);
                            break;
                        case TemplateTypes.ProductConfiguration:
                            templateTypeEnum = typeof(ProductConfigurations);
                            break;
                        default:
                            throw new NotImplementedException(string.Format("Lookup table {0} uses a template type that has not been implemented for export. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
                    }
                    // A stored integer that is not a member of the chosen enum has no name to
                    // write. Export stops here instead of writing a bare number.
                    if (!Enum.IsDefined(templateTypeEnum, cellValueInt))
                    {
                        throw new ApplicationException(string.Format("Lookup table {0} uses a template that is not in the standard enumeration. The lookup table cannot be exported.", GetNameAndID(lookupTableID)));
                    }
                    resultString = Enum.GetName(templateTypeEnum, cellValueInt);
                }
            }
            else if (column.ColumnType == RuleLookupColumnTypes.Dimension || column.ColumnType == RuleLookupColumnTypes.Comparison)
            {
                // Dimension columns hold grille app IDs and Comparison columns hold grille pattern
                // IDs. ConvertCellValueForImport uses the same pairing to turn display names back
                // into IDs.
                var questionType = column.ColumnType == RuleLookupColumnTypes.Dimension ? SimpleRuleQuestionTypes.GrilleAppValue : SimpleRuleQuestionTypes.GrillePatternValue;
                resultString = DataAccess.GetGrilleDisplayName(questionType, valueFromDatabase);
                if (string.IsNullOrEmpty(resultString))
                {
                    throw new ApplicationException(string.Format("Lookup table {0} uses {1} ID {2} but the record was not found or had no name. The lookup table cannot be exported.", GetNameAndID(lookupTableID), column.ColumnType.ToString(), valueFromDatabase));
                }
            }
            return resultString;
        }
        #endregion
        #region import deserializer

        /// <summary>
        /// Reads lookup table definitions from an export XML document.
        /// </summary>
        /// <param name="tablesNode">The document element of an XML document that uses the export format.</param>
        /// <returns></returns>
        private List<RuleLookupAttrRecordList> LoadLookupTablesFromXML(XmlElement tablesNode)
        {
            // decode node
            RuleLookupUseTypes useType = RuleLookupUseTypes.NotSelected;
            RuleLookupTypes lookupType = RuleLookupTypes.NotSelected;
            foreach (XmlAttribute nextAtrNode in tablesNode.Attributes)
            {
                switch (nextAtrNode.Name)
                {
                    case "UseType":
                        useType = (RuleLookupUseTypes)Enum.Parse(typeof(RuleLookupUseTypes), nextAtrNode.Value);
                        break;
                    case "LookupType":
                        lookupType = (RuleLookupTypes)Enum.Parse(typeof(RuleLookupTypes), nextAtrNode.Value);
                        break;
                    default:
                        // A root attribute other than UseType or LookupType stops the import. The
                        // format is read strictly, and unknown content is never ignored.
                        ThrowUnexpectedAttributeException(nextAtrNode, tablesNode, -1);
                        break;
                }
            }

            // Both locals start as NotSelected, so this detects a root element with either
            // attribute missing. Any value that is present has already been parsed by Enum.Parse,
            // which throws on an unknown name.
            if (useType == RuleLookupUseTypes.NotSelected || lookupType == RuleLookupTypes.NotSelected)
            {
                throw new ApplicationException(string.Format("The {0} node is missing the UseType attribute or LookupType attribute.", tablesNode.Name));
            }
            if (!IsImplemented(useType, lookupType))
            {
                throw new NotImplementedException(string.Format("Use type {0} and lookup type {1} have not been implemented for import or export.", useType.ToString(), lookupType.ToString()));
            }
            // Tables are only imported into a list with the same use type and lookup type they
            // were exported from. Column and cell meanings depend on both.
            if (useType != UseType || lookupType != LookupType)
            {
                throw new ApplicationException(string.Format("The lookup tables cannot be imported into this lookup table list of type {0} - {1} since they were exported from a list of type {2} - {3}.", UseType.ToString(), LookupType.ToString(), 
                    useType.ToString(), lookupType.ToString()));
            }
            if (!IsAttributeRule(useType, lookupType))
            {
                throw new NotImplementedException();
            }
            List<RuleLookupAttrRecordList> lookupTables = new List<RuleLookupAttrRecordList>();
            foreach (XmlElement childItem in GetChildElements(tablesNode))
            {
                if (childItem.Name == "PKLookupTable")
                {
                    lookupTables.Add(LoadLookupTableFromXML(childItem));
                    // Progress goes up once per PKLookupTable, matching the maximum set from
                    // GetLookupTableCount.
                    IncreaseProgress();
                }
                else
                {
                    ThrowUnexpectedElementException(childItem, tablesNode, -1);
                }
                if (IsCanceled())
                {
                    break;
                }
            }
            return lookupTables;
        }

        /// <summary>
        /// Reads a single lookup table and translates child record backend names into IDs while reading it.
        /// Throws exceptions to describe why XML contents failed a test.
        /// </summary>
        /// <param name="oTableNode">The lookup table node.</param>
        /// <returns></returns>
        private RuleLookupAttrRecordList LoadLookupTableFromXML(XmlElement oTableNode)
        {
            RuleLookupAttrRecordList lookupTable = GetNewLookupTableForCurrentList();
            // decode node
            foreach (XmlAttribute nextAtrNode in oTableNode.Attributes)
            {
                switch (nextAtrNode.Name)
                {
                    case "LookupTableID":
                        // int.Parse throws on a non-numeric ID. LoadExportedLookupTables catches
                        // that and reports a load failure before anything is saved.
                        lookupTable.ParentLookup.ID = int.Parse(nextAtrNode.Value);
                        break;
                    case "Name":
                        lookupTable.ParentLookup.Name = nextAtrNode.Value;
                        break;
                    default:
                        ThrowUnexpectedAttributeException(nextAtrNode, oTableNode, lookupTable.ParentLookup.ID);
                        break;
                }
            }

            // collect the children nodes
            XmlElement columnsNode = null;
            XmlElement rowsNode = null;
            foreach (XmlElement nextChildNode in GetChildElements(oTableNode))
            {
                switch (nextChildNode.Name)
                {
                    case "ColumnDefinitions":
                        columnsNode = nextChildNode;
                        break;
                    case "Rows":
                        rowsNode = nextChildNode;
                        break;
                    case "Notes":
                        lookupTable.ParentLookup.TableNotes = nextChildNode.InnerText;
                        break;
                    default:
                        ThrowUnexpectedElementException(nextChildNode, oTableNode, lookupTable.ParentLookup.ID);
                        break;
                }
            }

            // process the children nodes
            LoadColumnDefinitionsFromXML(columnsNode, lookupTable.ParentLookup);
            LoadCellValuesFromXML(rowsNode, lookupTable);

            List<int> invalidColumnOrders;
            List<Tuple<int, int>> invalidCells;
            var validationMessage = lookupTable.Validate(out invalidColumnOrders, out invalidCells);
            if (!string.IsNullOrEmpty(validationMessage))
            {
                // The ID in this message is the table ID from the export XML, not an ID in this
                // database.
                throw new ApplicationException(string.Format("Lookup table {0} would not be valid and cannot be imported. {1}", lookupTable.ParentLookup.ID, validationMessage));
            }
            return lookupTable;
        }

        /// <summary>
        /// Reads column definitions from a non-dimensional lookup table.
        /// </summary>
        /// <param name="colsNode">The lookup table's set of columns.</param>
        /// <param name="table">The lookup table.</param>
        private void LoadColumnDefinitionsFromXML(XmlElement colsNode, RuleLookup table)
        {
            // With no ColumnDefinitions element, Columns stays empty and every cell is read as
            // plain text.
            if (colsNode == null)
            {
                // a table with no columns is valid
                return;
            }
            foreach (XmlElement colNode in GetChildElements(colsNode))
            {
                if (colNode.Name == "ColumnDefinition")
                {
                    LoadColumnDefinitionFromXML(colNode, table);
                }
                else
                {
                    ThrowUnexpectedElementException(colNode, colsNode, table.ID);
                }
            }
        }

        /// <summary>
        /// Reads a column definition from a non-dimensional lookup table.
        /// </summary>
        /// <param name="colNode">The column node.</param>
        /// <param name="table">The lookup table.</param>
        private void LoadColumnDefinitionFromXML(XmlElement colNode, RuleLookup table)
        {
            if (!IsAttributeRule(table.UseType, table.LookupType))
            {
                throw new ApplicationException(string.Format("Lookup table {0} has column definitions but isn't a non-dimensional table. The import does not support this.", table.ID));
            }

            RuleLookupColumn newColumn = new RuleLookupColumn();
            // ColumnOrder is 1-based and follows document order. The first ColumnDefinition gets
            // 1, the second 2, and so on.
            newColumn.ColumnOrder = table.Columns.Count + 1;
            // The column is added before its attributes are read. If parsing then throws, the
            // half-built column stays on the table, but the throw aborts the whole import anyway.
            table.Columns.Add(newColumn);

            // read settings for this column
            foreach (XmlAttribute nextAttr in colNode.Attributes)
            {
                if (nextAttr.Name == "ColumnType")
                {
                    try
                    {
                        newColumn.ColumnType = (RuleLookupColumnTypes)Enum.Parse(typeof(RuleLookupColumnTypes), nextAttr.Value);
                    }
                    catch
                    {
                        throw new ApplicationException(string.Format("Failed to parse ColumnType attribute value {0} on node {1} for lookup table {2}. The lookup table cannot be imported.", nextAttr.Value, colNode.Name, table.ID));
                    }
                }
                else
                {
                    ThrowUnexpectedAttributeException(nextAttr, colNode, table.ID);
                }
            }

            // NotSelected is the value a new column starts with, so this catches a
            // ColumnDefinition that had no ColumnType attribute at all.
            if (newColumn.ColumnType == RuleLookupColumnTypes.NotSelected)
            {
                ThrowMissingAttributeException("ColumnType", colNode, table.ID);
            }

            // what child node values we expect to find based on the type
            bool supportsQuestionNode = false;
            bool supportsTemplateTypeNode = false;
            bool supportsChildNode = false;
            bool supportsDrawingParameterNode = false;
            switch (newColumn.ColumnType)
            {
                case RuleLookupColumnTypes.VariableTypes:
                    supportsQuestionNode = true;
                    break;
                case RuleLookupColumnTypes.Attribute:
                    supportsTemplateTypeNode = true;
                    break;
                case RuleLookupColumnTypes.ChildLookup:
                    supportsChildNode = true;
                    break;
                case RuleLookupColumnTypes.Parametric:
                    supportsDrawingParameterNode = true;
                    break;
                case RuleLookupColumnTypes.Dimension:
                case RuleLookupColumnTypes.Comparison:
                    break;
                default:
                    throw new NotImplementedException(string.Format("Lookup table {0} uses a column type which has not been implemented for import. The lookup table cannot be imported.", table.ID));
            }

            // process the child nodes
            foreach (XmlElement nextChild in GetChildElements(colNode))
            {
                switch (nextChild.Name)
                {
                    case "Question":
                        if (!supportsQuestionNode)
                        {
                            ThrowUnexpectedElementException(nextChild, colNode, table.ID);
                        }
                        newColumn.SRQ = LoadSimpleRuleQuestionFromXML(nextChild, table.ID);
                        break;
                    case "TemplateType":
                        if (!supportsTemplateTypeNode)
                        {
                            ThrowUnexpectedElementException(nextChild, colNode, table.ID);
                        }
                        // Enum.Parse throws on an unknown TemplateType name. The exception is
                        // reported as a load failure before anything is saved.
                        newColumn.TemplateType = (TemplateTypes)Enum.Parse(typeof(TemplateTypes), nextChild.InnerText);
                        break;
                    case "ChildLookupName":
                        if (!supportsChildNode)
                        {
                            ThrowUnexpectedElementException(nextChild, colNode, table.ID);
                        }
                        // The child table is resolved to an ID first and then to the cached
                        // RuleLookup object, so both RangeLookupID and RangeLookup are set.
                        newColumn.RangeLookupID = GetMatchingIDOrThrowException(DataAccess.GetChildLookupTableIDs(nextChild.InnerText), "child lookup table",
                            "Name=" + nextChild.InnerText, table.ID);
                        newColumn.RangeLookup = DataAccess.GetChildLookupTable(newColumn.RangeLookupID);
                        break;
                    case "DrawingParameterName":
                        if (!supportsDrawingParameterNode)
                        {
                            ThrowUnexpectedElementException(nextChild, colNode, table.ID);
                        }
                        newColumn.ParametricParameterID = GetMatchingIDOrThrowException(DataAccess.GetDrawingParameterIDs(nextChild.InnerText), "drawing parameter",
                            "BackendName=" + nextChild.InnerText, table.ID);
                        // The parameter's value type is copied from the database record, not from
                        // the XML.
                        var parameter = DataAccess.GetDrawingParameter(newColumn.ParametricParameterID);
                        newColumn.ParametricParameterName = parameter.BackendName;
                        newColumn.ParametricParameterType = parameter.ValueType;
                        break;
                    default:
                        ThrowUnexpectedElementException(nextChild, colNode, table.ID);
                        break;
                }
            }
        }

        /// <summary>
        /// Reads a question within a column definition from a non-dimensional lookup table.
        /// </summary>
        /// <param name="node">The question node.</param>
        /// <param name="lookupTableID">Table ID for throwing exceptions.</param>
        /// <returns></returns>
        private SimpleRuleQuestion LoadSimpleRuleQuestionFromXML(XmlElement node, int lookupTableID)
        {
            SimpleRuleQuestion newQuestion = new SimpleRuleQuestion();
            // The question starts with ID -1, not an existing record ID. The saved question is a
            // new record, not one copied from the source database.
            newQuestion.ID = -1;

            // read settings for this question
            foreach (XmlAttribute nextAttr in node.Attributes)
            {
                if (nextAttr.Name == "Type")
                {
                    try
                    {
                        newQuestion.Type = (SimpleRuleQuestionTypes)Enum.Parse(typeof(SimpleRuleQuestionTypes), nextAttr.Value);
                    }
                    catch
                    {
                        throw new ApplicationException(string.Format("Failed to parse Type attribute value {0} on node {1} for lookup table {2}. The lookup table cannot be imported.", nextAttr.Value, node.Name, lookupTableID));
                    }
                }
                else
                {
                    ThrowUnexpectedAttributeException(nextAttr, node, lookupTableID);
                }
            }
            if (newQuestion.Type == SimpleRuleQuestionTypes.NotSelected)
            {
                ThrowMissingAttributeException("Type", node, lookupTableID);
            }

            // what child node values we expect to find based on the type
            bool supportsGroupName = false;
            bool supportsQuestionName = false;
            switch (newQuestion.Type)
            {
                // questions that must be in a group
                case SimpleRuleQuestionTypes.Window:
                case SimpleRuleQuestionTypes.Wrapping:
                    supportsGroupName = true;
                    supportsQuestionName = true;
                    break;
                // questions that don't use groups
                case SimpleRuleQuestionTypes.GrilleApp:
                case SimpleRuleQuestionTypes.GrillePattern:
                case SimpleRuleQuestionTypes.Layout:
                    supportsQuestionName = true;
                    break;
                default:
                    throw new NotImplementedException(string.Format("Lookup table {0} uses a column question type which has not been implemented for import. The lookup table cannot be imported.", lookupTableID));
            }

            foreach (XmlElement nextChild in GetChildElements(node))
            {
                if (nextChild.Name == "GroupName")
                {
                    if (!supportsGroupName)
                    {
                        ThrowUnexpectedElementException(nextChild, node, lookupTableID);
                    }
                    newQuestion.GroupName = nextChild.InnerText;
                }
                else if (nextChild.Name == "QuestionName")
                {
                    if (!supportsQuestionName)
                    {
                        ThrowUnexpectedElementException(nextChild, node, lookupTableID);
                    }
                    newQuestion.QuestionName = nextChild.InnerText;
                }
                else
                {
                    ThrowUnexpectedElementException(nextChild, node, lookupTableID);
                }
            }
            // convert backend names back to IDs
            if (supportsGroupName)
            {
                // For grouped question types both names are required. The group is resolved first
                // because the question lookup is filtered by the resulting GroupID.
                if (string.IsNullOrEmpty(newQuestion.GroupName))
                {
                    ThrowMissingElementException("GroupName", node, lookupTableID);
                }
                newQuestion.GroupID = GetMatchingIDOrThrowException(DataAccess.GetQuestionGroupIDs(newQuestion.Type, newQuestion.GroupName), "question group",
                            "BackendName=" + newQuestion.GroupName, lookupTableID);
            }
            if (supportsQuestionName)
            {
                if (string.IsNullOrEmpty(newQuestion.QuestionName))
                {
                    ThrowMissingElementException("QuestionName", node, lookupTableID);
                }
                if (supportsGroupName)
                {
                    newQuestion.QuestionID = GetMatchingIDOrThrowException(DataAccess.GetQuestionIDs(newQuestion.Type, newQuestion.GroupID, newQuestion.QuestionName), "question",
                                "GroupBackendName=" + newQuestion.GroupName + ", QuestionBackendName=" + newQuestion.QuestionName, lookupTableID);
                }
                else
                {
                    // Passing Guid.Empty makes LoadQuestions return the whole question list for
                    // the type instead of one group, which is why group-less types pass it.
                    newQuestion.QuestionID = GetMatchingIDOrThrowException(DataAccess.GetQuestionIDs(newQuestion.Type, Guid.Empty, newQuestion.QuestionName), "question",
                                "BackendName=" + newQuestion.QuestionName, lookupTableID);
                }
                // The question type is read from the matched record's QuantityValue. If the
                // question is not found, it comes back as QuestionTypes.NotUsed.
                newQuestion.QuestionType = DataAccess.GetQuestionType(newQuestion.Type, newQuestion.GroupID, newQuestion.QuestionID);
                newQuestion.SetQuestionConditionTypeFromQuestionType();
            }
            return newQuestion;
        }

        /// <summary>
        /// Reads rows of a non-dimensional lookup table.
        /// </summary>
        /// <param name="rowsNode">The rows node.</param>
        /// <param name="table">The lookup table.</param>
        private void LoadCellValuesFromXML(XmlElement rowsNode, RuleLookupAttrRecordList table)
        {
            if (!IsAttributeRule(table.ParentLookup.UseType, table.ParentLookup.LookupType))
            {
                throw new NotImplementedException();
            }
            // read the rows, if any
            List<XmlElement> rowNodes = new List<XmlElement>();
            if (rowsNode != null)
            {
                // Only Row elements are read. Other elements inside Rows are skipped without an
                // error, unlike everywhere else in the format.
                rowNodes.AddRange(GetChildElements(rowsNode, "Row"));
            }

            // The array is sized from GetTotalColumnCount, not from the number of ColumnDefinition
            // nodes. Each Row must therefore carry exactly that many Cell elements, which the
            // check below enforces.
            table.CellValues = new string[rowNodes.Count, table.GetTotalColumnCount()];
            for (int rowOrdinal = 0; rowOrdinal < rowNodes.Count; rowOrdinal++)
            {
                List<XmlElement> cellNodes = new List<XmlElement>(GetChildElements(rowNodes[rowOrdinal], "Cell"));
                // A row with too few or too many cells rejects the whole table rather than padding
                // or truncating it.
                if (cellNodes.Count != table.GetTotalColumnCount())
                {
                    throw new ApplicationException(string.Format("Lookup table {0} has the incorrect number of cells in one or more of the rows.", table.ParentLookup.ID));
                }
                for (int colOrdinal = 0; colOrdinal < table.GetTotalColumnCount(); colOrdinal++)
                {
                    string cellValue = cellNodes[colOrdinal].InnerText;
                    // This mirrors WriteCellValues: cells beyond the defined columns are kept as
                    // text, and only defined columns get a name-to-ID conversion.
                    if (colOrdinal < table.ParentLookup.Columns.Count)
                    {
                        cellValue = ConvertCellValueForImport(cellValue, table.ParentLookup.Columns[colOrdinal], table.ParentLookup.ID);
                    }
                    table.CellValues[rowOrdinal, colOrdinal] = cellValue;
                }
            }
            // The rows are rebuilt from CellValues here, the reverse of ConvertRowsToCellValues on
            // export. The grid must be complete before this call.
            table.ConvertCellValuesToRows();
        }

        /// <summary>
        /// Converts a cell value from the XML to a database ID or value for various column types.
        /// </summary>
        /// <param name="valueFromXml">Value from the export xml for this cell.</param>
        /// <param name="column">The column being imported.</param>
        /// <param name="lookupTableID">ID of the lookup table for error messages.</param>
        /// <returns></returns>
        private string ConvertCellValueForImport(string valueFromXml, RuleLookupColumn column, int lookupTableID)
        {
            string resultString = valueFromXml;
            if (column.ColumnType == RuleLookupColumnTypes.Attribute)
            {
                if (column.TemplateType == TemplateTypes.VariableTypes)
                {
                    // backend name
                    var id = GetMatchingIDOrThrowException(DataAccess.GetSeriesIDs(valueFromXml), "series", "BackendName=" + valueFromXml, lookupTableID);
                    // The invariant culture keeps the stored ID free of culture-specific
                    // formatting.
                    resultString = id.ToString(CultureInfo.InvariantCulture);
                }
                else
                {
                    // enumeration name
                    Type templateTypeEnum;
                    // This TemplateType-to-enum mapping must stay identical to the one in
                    // ConvertCellValueForExport. An exported name is only read back correctly when
                    // both sides resolve it against the same enum type. WallType and Frame both
                    // map to ProductTypes.
                    switch (column.TemplateType)
                    {
                        case TemplateTypes.ProductType:
                            templateTypeEnum = typeof(WindowTypes);
                            break;
                        case TemplateTypes.WallType:
                        case TemplateTypes.Frame:
                            templateTypeEnum = typeof(ProductTypes);
                            break;
                        case TemplateTypes.SubUnit:
                            templateTypeEnum = typeof(SubUnitTypes);
                            break;
                        case TemplateTypes.ProductConfiguration:
                            templateTypeEnum = typeof(ProductConfigurations);
                            break;
                        default:
                            throw new NotImplementedException(string.Format("Lookup table {0} uses a template type that has not been implemented for export. The lookup table cannot be exported.", lookupTableID));
                    }
                    try
                    {
                        var enumParsed = Enum.Parse(templateTypeEnum, valueFromXml);
                        // Enum.Parse also accepts a numeric string, for example "999", and returns
                        // a value outside the declared members. IsDefined rejects that case, so
                        // only member names, or numbers that equal a member, come through.
                        if (!Enum.IsDefined(templateTypeEnum, enumParsed))
                        {
                            throw new NotImplementedException(string.Format("Lookup table {0} uses an enumeration value {1} that has not been implemented for import. Lookup tables using this value cannot be imported until the import logic is enhanced.", lookupTableID, valueFromXml));
                        }
                        // The cast to int assumes every mapped template enum has an int underlying
                        // type. The export side treats cell values the same way through
                        // int.TryParse and Enum.IsDefined with an int.
                        int enumParsedInt = (int)enumParsed;
                        resultString = enumParsedInt.ToString(CultureInfo.InvariantCulture);
                    }
                    catch
                    {
                        throw new NotImplementedException(string.Format("Lookup table {0} uses an enumeration value {1} that has not been implemented for import. Lookup tables using this value cannot be imported until the import logic is enhanced.", lookupTableID, valueFromXml));
                    }
                }
            }
            else if (column.ColumnType == RuleLookupColumnTypes.Dimension || column.ColumnType == RuleLookupColumnTypes.Comparison)
            {
                // This is the reverse of the pairing in ConvertCellValueForExport: Dimension goes
                // to GrilleAppValue and Comparison to GrillePatternValue. The display name must
                // match exactly one record, or GetMatchingIDOrThrowException throws.
                var questionType = column.ColumnType == RuleLookupColumnTypes.Dimension ? SimpleRuleQuestionTypes.GrilleAppValue : SimpleRuleQuestionTypes.GrillePatternValue;
                resultString = GetMatchingIDOrThrowException(DataAccess.GetGrilleIDs(questionType, valueFromXml), "grille app / grille pattern",
                    "DisplayName=" + valueFromXml, lookupTableID).ToString();
            }
            return resultString;
        }
        #endregion
        #region serialization utilities

        /// <summary>
        /// Iterates the element children of the given parent.
        /// </summary>
        /// <param name="parent">A parent node.</param>
        /// <returns></returns>
        private static IEnumerable<XmlElement> GetChildElements(XmlNode parent)
        {
            foreach (var node in parent.ChildNodes)
            {
                // Whitespace nodes kept by PreserveWhitespace are skipped here, so only elements
                // are visited.
                if (((XmlNode)node).NodeType == XmlNodeType.Element)
                {
                    yield return (XmlElement)node;
                }
            }
        }

        /// <summary>
        /// Iterates the element children of the given parent, with a filter for specific element names.
        /// </summary>
        /// <param name="parent">A parent node.</param>
        /// <param name="name">An element name to look for.</param>
        /// <returns></returns>
        private static IEnumerable<XmlElement> GetChildElements(XmlNode parent, string name)
        {
            foreach (var node in GetChildElements(parent))
            {
                if (node.Name == name)
                {
                    yield return node;
                }
            }
        }

        /// <summary>
        /// Requires exactly one match from the given matches list, or throws an exception.
        /// </summary>
        /// <typeparam name="T">The type of ID or Guid being matched.</typeparam>
        /// <param name="matches">Matching IDs or Guids from a query.</param>
        /// <param name="recordType">A user visible name of the thing we are searching for.</param>
        /// <param name="keys">A user visible description of the key values we're using.</param>
        /// <param name="lookupTableID">Table ID for error messages.</param>
        /// <returns></returns>
        private static T GetMatchingIDOrThrowException<T>(List<T> matches, string recordType, string keys, int lookupTableID)
        {
            // Backend names must identify exactly one record. No match and duplicate matches both
            // stop the import, so no reference is ever guessed.
            if (matches.Count == 0)
            {
                throw new ApplicationException(string.Format("Lookup table {0} uses a {1} with key {2}. No records were found with that key. The lookup table cannot be imported. Create the record or fix the keys so that they exactly match, and try again.", 
                    lookupTableID, recordType, keys));
            }
            if (matches.Count > 1)
            {
                throw new ApplicationException(string.Format("Lookup table {0} uses a {1} with key {2}. Multiple records were found with that key. The lookup table cannot be imported until these keys are made unique.", lookupTableID, recordType, keys));
            }
            return matches[0];
        }

        /// <summary>
        /// Throws an exception when a required element is missing.
        /// </summary>
        /// <param name="missingNodeName">The name of the missing element in a valid document.</param>
        /// <param name="parentNode">The parent that was expected to contain it.</param>
        /// <param name="lookupTableID">Optional, table ID for an exception message.</param>
        private static void ThrowMissingElementException(string missingNodeName, XmlElement parentNode, int lookupTableID)
        {
            // Callers pass -1, or a table ID of zero or less, when no usable table ID is known. In
            // that case the message leaves the table number out.
            if (lookupTableID <= 0)
            {
                throw new NotImplementedException(string.Format("Missing required element {0} in node {1}. The lookup table XML cannot be imported. Likely the export used a feature that hasn't been implemented for lookup table import.",
                    missingNodeName, parentNode.Name));
            }
            throw new NotImplementedException(string.Format("Missing required element {0} in node {1} for lookup table {2}. The lookup table cannot be imported. Likely the lookup table uses a feature that hasn't been implemented for lookup table import.",
                 missingNodeName, parentNode.Name, lookupTableID));
        }

        /// <summary>
        /// Throws an exception when a required attribute is missing.
        /// </summary>
        /// <param name="missingAttributeName">The name of the missing attribute in a valid document.</param>
        /// <param name="parentNode">The node that was expected to contain it.</param>
        /// <param name="lookupTableID">Optional, table ID for an exception message.</param>
        private static void ThrowMissingAttributeException(string missingAttributeName, XmlElement parentNode, int lookupTableID)
        {
            if (lookupTableID <= 0)
            {
                throw new NotImplementedException(string.Format("Missing required attribute {0} in node {1}. The lookup table XML cannot be imported. Likely the export used a feature that hasn't been implemented for lookup table import.", 
                    missingAttributeName, parentNode.Name));
            }
            throw new NotImplementedException(string.Format("Missing required attribute {0} in node {1} for lookup table {2}. The lookup table cannot be imported. Likely the lookup table uses a feature that hasn't been implemented for lookup table import.", missingAttributeName, parentNode.Name, lookupTableID));
        }

        /// <summary>
        /// Throws an exception when code encounters a child node that isn't expected in the document schema.
        /// </summary>
        /// <param name="childNode">The unexpected node.</param>
        /// <param name="parentNode">Its parent.</param>
        /// <param name="lookupTableID">Optional, table ID for an exception message.</param>
        private static void ThrowUnexpectedElementException(XmlElement childNode, XmlElement parentNode, int lookupTableID)
        {
            if (lookupTableID <= 0)
            {
                throw new NotImplementedException(string.Format("Unexpected element {0} in node {1}. The lookup table XML cannot be imported. Likely the export used a feature that hasn't been implemented for lookup table import.", 
                    childNode.Name, parentNode.Name));
            }
            throw new NotImplementedException(string.Format("Unexpected element {0} in node {1} for lookup table {2}. The lookup table cannot be imported. Likely the lookup table uses a feature that hasn't been implemented for lookup table import.", childNode.Name, parentNode.Name, lookupTableID));
        }

        /// <summary>
        /// Throws an exception when code encounters an XML attribute that isn't expected in the document schema.
        /// </summary>
        /// <param name="attr">The unexpected attribute.</param>
        /// <param name="parentNode">Its parent.</param>
        /// <param name="lookupTableID">Optional, table ID for an exception message.</param>
        private static void ThrowUnexpectedAttributeException(XmlAttribute attr, XmlElement parentNode, int lookupTableID)
        {
            if (lookupTableID <= 0)
            {
                throw new NotImplementedException(string.Format("Unexpected attribute {0} in node {1}. The lookup table XML cannot be imported. Likely the export used a feature that hasn't been implemented for lookup table import.", 
                    attr.Name, parentNode.Name));
            }
            throw new NotImplementedException(string.Format("Unexpected attribute {0} in node {1} for lookup table {2}. The lookup table cannot be imported. Likely the lookup table uses a feature that hasn't been implemented for lookup table import.", attr.Name, parentNode.Name, lookupTableID));
        }
        #endregion
        #region peristence

        /// <summary>
        /// Acquires locks on the given lookup table within the context of an import/export action.
        /// </summary>
        /// <param name="lookupTableID">The table's ID.</param>
        /// <param name="export">True for export, false for import.</param>
        /// <returns>Null on success, applicable user-visible message if the lock could not be acquired.</returns>
        private string AcquireLocks(int lookupTableID, bool export)
        {
            Lock newLock;
            switch (UseType)
            {
                case RuleLookupUseTypes.DrawingParameter:
                    if (!IsAttributeRule(UseType, LookupType))
                    {
                        throw new NotImplementedException();
                    }
                    newLock = LockHelper.CreateDrawingParameterLookupTable(lookupTableID, UserID, UserName);
                    break;
                case RuleLookupUseTypes.ModelingRule:
                case RuleLookupUseTypes.Accessory:
                    throw new NotImplementedException();
                default:
                    switch (LookupType)
                    {
                        case RuleLookupTypes.AttributeRule:
                            newLock = LockHelper.CreateAttributeRuleLookupLock(lookupTableID, UserID, UserName);
                            break;
                        case RuleLookupTypes.DimensionRule:
                            newLock = LockHelper.CreateDimensionRuleLookupLock(lookupTableID, UserID, UserName);
                            break;
                        case RuleLookupTypes.ConditionalRule:
                            // Conditional-rule tables use the same lock as dimension-rule tables.
                            newLock = LockHelper.CreateDimensionRuleLookupLock(lookupTableID, UserID, UserName);
                            break;
                        default:
                            throw new NotImplementedException();
                    }
                    break;
            }
            // A failed lock is not added to Locks, so ReleaseAllLocks only releases locks that
            // were actually acquired.
            if (!newLock.TryAcquireLock(DataAccess.EditorDataAccess).Succeeded)
            {
                // The message prefix depends on the direction, so the user can tell whether an
                // export or an import was stopped.
                string cannotLockMessage = export ? Strings.ExportAbortedDueToLocking :
                    Strings.LockingAbortedImportedBeforeLookUpChange;
                string errorExplanation = string.Format(Strings.CannotGetLockForLookup, lookupTableID);
                return cannotLockMessage + " " + errorExplanation;
            }
            Locks.Add(newLock);
            return null;
        }

        /// <summary>
        /// Releases all locks that were acquired during an export or import. Errors are ignored.
        /// </summary>
        private void ReleaseAllLocks()
        {
            // When Locks is empty no progress stage starts and the loop does not run. The second
            // call from each import's finally block is therefore a no-op after the early release.
            if (Locks.Count > 0)
            {
                // Every step is wrapped in an empty catch because this runs inside finally blocks.
                // An exception here would replace the error the caller is about to return.
                try
                {
                    StartProgressStage(Strings.ReleasingLocks, Locks.Count);
                }
                catch
                {
                }
            }
            // Walking backwards lets RemoveAt drop a lock without shifting the entries not yet
            // visited. A lock whose release returns false or throws stays in Locks, so a later
            // call tries it again.
            for (int index = Locks.Count - 1; index >= 0; index--)
            {
                try
                {
                    if (Locks[index].ReleaseLock(DataAccess.EditorDataAccess))
                    {
                        Locks.RemoveAt(index);
                    }
                }
                catch
                {
                }
                try
                {
                    IncreaseProgress();
                }
                catch
                {
                }
            }
        }
        #endregion
        #region data access

        /// <summary>
        /// Data access functions for the export/import operations, with cached query results.
        /// </summary>
        private class LookupTableImportExportDataAccess
        {
            /// <summary>
            /// Gets or sets the lookup table use type.
            /// </summary>
            private RuleLookupUseTypes UseType { get; set; }

            /// <summary>
            /// Gets or sets the lookup table type.
            /// </summary>
            private RuleLookupTypes LookupType { get; set; }

            /// <summary>
            /// Gets or sets the price book ID.
            /// </summary>
            private int PriceBookID { get; set; }

            /// <summary>
            /// Gets the data access provider.
            /// </summary>
            public IEditorDataAccess EditorDataAccess { get; private set; }

            /// <summary>
            /// Gets or sets the cached name/ID lists.
            /// </summary>
            private Dictionary<string, NameIDList> NameIDCaches { get; set; }

            /// <summary>
            /// Gets or sets the cached name/GUID lists.
            /// </summary>
            private Dictionary<string, NameGUIDList> NameGUIDCaches { get; set; }

            /// <summary>
            /// Gets or sets the cached series.
            /// </summary>
            private TemplateList Series { get; set; }

            /// <summary>
            /// Gets or sets all drawing parameters.
            /// </summary>
            private DrawingParametricParameter[] DrawingParameters { get; set; }

            /// <summary>
            /// Gets or sets the lookup tables that can be referenced as child tables within the manager's use type.
            /// </summary>
            private RuleLookupList ChildLookupTables { get; set; }
            /// <summary>
            /// Constructor
            /// </summary>
            /// <param name="editorDataAccess">The data access provider.</param>
            /// <param name="useType">The lookup table use type.</param>
            /// <param name="lookupType">The lookup table type.</param>
            /// <param name="priceBookID">The price book ID.</param>
            public LookupTableImportExportDataAccess(IEditorDataAccess editorDataAccess, RuleLookupUseTypes useType, RuleLookupTypes lookupType, int priceBookID)
            {
                EditorDataAccess = editorDataAccess;
                UseType = useType;
                LookupType = lookupType;
                PriceBookID = priceBookID;
                NameIDCaches = new Dictionary<string, NameIDList>();
                NameGUIDCaches = new Dictionary<string, NameGUIDList>();
            }

            /// <summary>
            /// Returns all IDs for records with the given backend name from an unsorted name ID list.
            /// </summary>
            /// <param name="records">The unsorted name ID list.</param>
            /// <param name="name">The backend name to find.</param>
            /// <returns></returns>
            private List<int> GetIDsForName(NameIDList records, string name)
            {
                var ids = new List<int>();
                foreach (var nextRecord in records)
                {
                    // Names are compared exactly and case-sensitively. Every matching ID is
                    // returned so the caller can detect duplicate names.
                    if (nextRecord.Name == name)
                    {
                        ids.Add(nextRecord.ID);
                    }
                }
                return ids;
            }

            /// <summary>
            /// Returns all IDs for records with the given backend name from an unsorted name GUID list.
            /// </summary>
            /// <param name="records">The unsorted name GUID list.</param>
            /// <param name="name">The backend name to find.</param>
            /// <returns></returns>
            private List<Guid> GetIDsForName(NameGUIDList records, string name)
            {
                var ids = new List<Guid>();
                foreach (NameGUID nextRecord in records)
                {
                    if (nextRecord.Name == name)
                    {
                        ids.Add(nextRecord.ID);
                    }
                }
                return ids;
            }

            /// <summary>
            /// Returns the first name for the given ID value from a name ID list.
            /// </summary>
            /// <param name="records">An unsorted name ID list.</param>
            /// <param name="id">The ID value to look for.</param>
            /// <returns></returns>
            private string GetNameForID(NameIDList records, int id)
            {
                foreach (var nextRecord in records)
                {
                    // Only the first record with the ID is returned, and null means the ID was not
                    // found.
                    if (nextRecord.ID == id)
                    {
                        return nextRecord.Name;
                    }
                }
                return null;
            }

            /// <summary>
            /// Returns the first name for the given ID value from a name GUID list.
            /// </summary>
            /// <param name="records">An unsorted name GUID list.</param>
            /// <param name="id">The ID value to look for.</param>
            /// <returns></returns>
            private string GetNameForID(NameGUIDList records, Guid id)
            {
                foreach (NameGUID nextRecord in records)
                {
                    if (nextRecord.ID == id)
                    {
                        return nextRecord.Name;
                    }
                }
                return null;
            }
            /// <summary>
            /// Gets all drawing parameter IDs that have the given backend name.
            /// </summary>
            /// <param name="backendName">The backendName to find.</param>
            /// <returns></returns>
            public List<int> GetDrawingParameterIDs(string backendName)
            {
                List<int> results = new List<int>();
                foreach (var next in LoadDrawingParameters())
                {
                    if (next.BackendName == backendName)
                    {
                        results.Add(next.ID);
                    }
                }
                return results;
            }

            /// <summary>
            /// Gets the drawing parameter with the given ID, or null if not found.
            /// </summary>
            /// <param name="id">The ID to look up.</param>
            /// <returns></returns>
            public DrawingParametricParameter GetDrawingParameter(int id)
            {
                foreach (var next in LoadDrawingParameters())
                {
                    if (next.ID == id)
                    {
                        return next;
                    }
                }
                return null;
            }

            /// <summary>
            /// Returns drawing paramters from the database or from the cache if the query was already performed.
            /// </summary>
            /// <returns></returns>
            private DrawingParametricParameter[] LoadDrawingParameters()
            {
                if (DrawingParameters == null)
                {
                    // The array is loaded once and then reused for both the ID lookups and the
                    // parameter lookups.
                    DrawingParameters = EditorDataAccess.GetAllDrawingParametericParameters();
                }
                return DrawingParameters;
            }

            /// <summary>
            /// Gets all question IDs within a given question type / group that have the given BackendName.
            /// If groupID is Guid.Empty, then the group is not used to filter the results.
            /// </summary>
            /// <param name="questionType">The question type.</param>
            /// <param name="groupID">The question group, or Guid.Empty to ignore group.</param>
            /// <param name="backendName">The backend name to find.</param>
            /// <returns></returns>
            public List<Guid> GetQuestionIDs(SimpleRuleQuestionTypes questionType, Guid groupID, string backendName)
            {
                return GetIDsForName(LoadQuestions(questionType, groupID), backendName);
            }

            /// <summary>
            /// Gets a list of all questions of the given type / group from the database or from the cache if the query was already performed.
            /// </summary>
            /// <param name="questionType">The SimpleRuleQuestionTypes.</param>
            /// <param name="groupID">The question group, empty for all questions.</param>
            /// <returns></returns>
            private NameGUIDList LoadQuestions(SimpleRuleQuestionTypes questionType, Guid groupID)
            {
                // Question lists are cached per type, with the group GUID appended when one is
                // given. For example, Window with a group becomes "Window" followed by that GUID,
                // while Guid.Empty leaves just "Window".
                string key = questionType.ToString();
                if (groupID != Guid.Empty)
                {
                    key += groupID.ToString();
                }

                NameGUIDList results;
                // Each cached list is fetched at most once per manager instance, because the data
                // access object lives as long as the manager. Records created in the database
                // after the first query are not seen.
                if (!NameGUIDCaches.TryGetValue(key, out results))
                {
                    switch (questionType)
                    {
                        case SimpleRuleQuestionTypes.Window:
                            results = EditorDataAccess.GetWindowQuestionNames(groupID, false, false);
                            NameGUIDCaches.Add(key, results);
                            break;
                        case SimpleRuleQuestionTypes.Wrapping:
                            results = EditorDataAccess.GetWrappingQuestionNames(groupID, false, false);
                            NameGUIDCaches.Add(key, results);
                            break;
                        case SimpleRuleQuestionTypes.GrilleApp:
                            results = EditorDataAccess.GetGrilleAppQuestionNames(false, false);
                            NameGUIDCaches.Add(key, results);
                            break;
                        case SimpleRuleQuestionTypes.GrillePattern:
                            results = EditorDataAccess.GetGrillePatternQuestionNames(false, false);
                            NameGUIDCaches.Add(key, results);
                            break;
                        case SimpleRuleQuestionTypes.Layout:
                            results = EditorDataAccess.GetLayoutQuestionNames();
                            NameGUIDCaches.Add(key, results);
                            break;
                        case SimpleRuleQuestionTypes.Width:
                            results = EditorDataAccess.GetWindowSetDimensionNames();
                            NameGUIDCaches.Add(key, results);
                            break;
                        case SimpleRuleQuestionTypes.Height:
                            results = EditorDataAccess.GetWindowSetDimensionNames();
                            NameGUIDCaches.Add(key, results);
                            break;
                        case SimpleRuleQuestionTypes.Extension:
                            results = EditorDataAccess.GetWindowSetDimensionNames();
                            NameGUIDCaches.Add(key, results);
                            break;
                        default:
                            throw new ArgumentException("Invalid question type " + questionType.ToString());
                    }
                }
                return results;
            }

            /// <summary>
            /// Gets the question type of the given question, or NotUsed if it is not found.
            /// </summary>
            /// <param name="questionType">The question type.</param>
            /// <param name="groupID">The question group, or Guid.Empty to ignore group.</param>
            /// <param name="questionID">The question ID to find.</param>
            /// <returns></returns>
            public QuestionTypes GetQuestionType(SimpleRuleQuestionTypes questionType, Guid groupID, Guid questionID)
            {
                foreach (NameGUID nextQuestion in LoadQuestions(questionType, groupID))
                {
                    if (nextQuestion.ID == questionID)
                    {
                        // The record's QuantityValue is read as the QuestionTypes value for the
                        // question.
                        return (QuestionTypes)nextQuestion.QuantityValue;
                    }
                }
                return QuestionTypes.NotUsed;
            }

            /// <summary>
            /// Gets a list of question group IDs within a question type that have the given BackendName.
            /// </summary>
            /// <param name="questionType">The question type.</param>
            /// <param name="backendName">The backend name to find.</param>
            /// <returns></returns>
            public List<Guid> GetQuestionGroupIDs(SimpleRuleQuestionTypes questionType, string backendName)
            {
                return GetIDsForName(LoadQuestionGroups(questionType), backendName);
            }

            /// <summary>
            /// Gets a list of question groups from the database or from the cache if the query was already performed.
            /// </summary>
            /// <param name="questionType">The SimpleRuleQuestionTypes.</param>
            /// <returns></returns>
            private NameGUIDList LoadQuestionGroups(SimpleRuleQuestionTypes questionType)
            {
                string key = questionType.ToString();
                NameGUIDList results;
                if (!NameGUIDCaches.TryGetValue(key, out results))
                {
                    switch (questionType)
                    {
                        case SimpleRuleQuestionTypes.Window:
                            results = EditorDataAccess.GetWindowQuestionGroupNames();
                            NameGUIDCaches.Add(key, results);
                            break;
                        case SimpleRuleQuestionTypes.Wrapping:
                            results = EditorDataAccess.GetWrappingQuestionGroupNames();
                            NameGUIDCaches.Add(key, results);
                            break;
                        default:
                            throw new ArgumentException("Invalid question type " + questionType.ToString());
                    }
                }
                return results;
            }

            /// <summary>
            /// Gets the question IDs of the given type that have the given BackendName, ignoring the group.
            /// </summary>
            /// <param name="questionType">The question type.</param>
            /// <param name="backendName">The question backend name.</param>
            /// <returns></returns>
            public List<Guid> GetDimensionIDs(SimpleRuleQuestionTypes questionType, string backendName)
            {
                return GetIDsForName(LoadQuestions(questionType, Guid.Empty), backendName);
            }

            /// <summary>
            /// Gets the extensible mull question IDs that have the given BackendName.
            /// </summary>
            /// <param name="backendName">The backend name to find.</param>
            /// <returns></returns>
            public List<int> GetExtensibleMullQuestionIDs(string backendName)
            {
                return GetIDsForName(LoadMullQuestions(), backendName);
            }

            /// <summary>
            /// Gets a list of extensible mull questions from the database or from the cache if the query was already performed.
            /// </summary>
            /// <returns></returns>
            private NameIDList LoadMullQuestions()
            {
                string key = "MullQuestions";
                NameIDList results = null;
                if (!NameIDCaches.TryGetValue(key, out results))
                {
                    results = EditorDataAccess.GetMullQuestionNames();
                    NameIDCaches.Add(key, results);
                }
                return results;
            }

            /// <summary>
            /// Gets all IDs for grille app or pattern records with the given display name.
            /// </summary>
            /// <param name="questionType">The question type.</param>
            /// <param name="displayName">The display name to find.</param>
            /// <returns></returns>
            public List<int> GetGrilleIDs(SimpleRuleQuestionTypes questionType, string displayName)
            {
                return GetIDsForName(LoadGrilles(questionType), displayName);
            }
            
            /// <summary>
            /// Gets the display name for a grille app/pattern ID, or null if the ID is not a number or not found.
            /// </summary>
            /// <param name="questionType">The question type, grille app or grille pattern.</param>
            /// <param name="id">The ID of the grille app or pattern to get.</param>
            /// <returns></returns>
            public string GetGrilleDisplayName(SimpleRuleQuestionTypes questionType, string id)
            {
                // A stored value that is not an integer gives null. ConvertCellValueForExport
                // turns that into an export error.
                if (int.TryParse(id, out int intID))
                {
                    return GetGrilleDisplayName(questionType, intID);
                }
                return null;
            }

            /// <summary>
            /// Gets the display name for a grille app/pattern ID, or null if not found.
            /// </summary>
            /// <param name="questionType">The question type, grille app or grille pattern.</param>
            /// <param name="id">The ID of the grille app or pattern to get.</param>
            /// <returns></returns>
            public string GetGrilleDisplayName(SimpleRuleQuestionTypes questionType, int id)
            {
                return GetNameForID(LoadGrilles(questionType), id);
            }

            /// <summary>
            /// Gets a list of grilles from the DB and caches the result.
            /// </summary>
            /// <param name="questionType">The SimpleRuleQuestionTypes, grille app or grille pattern for this method.</param>
            /// <returns></returns>
            private NameIDList LoadGrilles(SimpleRuleQuestionTypes questionType)
            {
                string key = questionType.ToString();
                NameIDList results;
                if (!NameIDCaches.TryGetValue(key, out results))
                {
                    switch (questionType)
                    {
                        case SimpleRuleQuestionTypes.GrilleAppValue:
                            results = EditorDataAccess.GetGrilleAppNames();
                            NameIDCaches.Add(key, results);
                            break;
                        case SimpleRuleQuestionTypes.GrillePatternValue:
                            results = EditorDataAccess.GetGrillePatternNames();
                            NameIDCaches.Add(key, results);
                            break;
                        default:
                            throw new ArgumentException("Invalid question type " + questionType.ToString());
                    }
                }
                return results;
            }

            /// <summary>
            /// Gets all IDs for child lookup tables with the given name.
            /// </summary>
            /// <param name="name">The table's backend name.</param>
            /// <returns></returns>
            public List<int> GetChildLookupTableIDs(string name)
            {
                LoadChildLookupTables();
                var results = new List<int>();
                foreach (var next in ChildLookupTables)
                {
                    if (next.Name == name)
                    {
                        results.Add(next.ID);
                    }
                }
                return results;
            }

            /// <summary>
            /// Gets a child lookup table from the cached list of child lookup tables, or null if not found.
            /// </summary>
            /// <param name="id">The ID of the lookup table to find.</param>
            /// <returns></returns>
            public RuleLookup GetChildLookupTable(int id)
            {
                LoadChildLookupTables();
                // The lookup goes through the same cached list used for the name search, so the ID
                // from GetChildLookupTableIDs is always found there.
                return ChildLookupTables.FindByID(id);
            }

            /// <summary>
            /// Loads the lookup tables that can be referenced as child tables from the database, unless already loaded.
            /// </summary>
            private void LoadChildLookupTables() 
            {
                if (ChildLookupTables == null)
                {
                    var results = EditorDataAccess.GetRuleLookupTablesByType(UseType, PriceBookID);
                    // Only dimension and conditional tables are kept, so ChildLookupName resolves
                    // only to those lookup types.
                    results.RemoveAll(x => x.LookupType != RuleLookupTypes.DimensionRule && x.LookupType != RuleLookupTypes.ConditionalRule);
                    ChildLookupTables = results;
                }
            }

            /// <summary>
            /// Gets a series backend name from the ID.
            /// </summary>
            /// <param name="seriesID">The series ID to look up.</param>
            /// <returns></returns>
            public string GetSeriesBackendName(int seriesID)
            {
                LoadSeries();
                foreach (var next in Series)
                {
                    if (next.ID == seriesID)
                    {
                        return next.BackendName;
                    }
                }
                return null;
            }

            /// <summary>
            /// Gets all IDs of series with the given backend name.
            /// </summary>
            /// <param name="seriesBackendName">The series backend name.</param>
            /// <returns></returns>
            public List<int> GetSeriesIDs(string seriesBackendName)
            {
                LoadSeries();
                var results = new List<int>();
                foreach (var next in Series)
                {
                    if (next.BackendName == seriesBackendName)
                    {
                        results.Add(next.ID);
                    }
                }
                return results;
            }

            /// <summary>
            /// Gets all series from the database or from the cache if the query was already performed.
            /// </summary>
            private void LoadSeries()
            {
                if (Series == null)
                {
                    // All series of the VariableTypes template type are loaded once and reused for
                    // export names and import IDs.
                    Series = EditorDataAccess.GetTemplatesByType(TemplateTypes.VariableTypes, false);
                }
            }
        }
        #endregion
    }
}
