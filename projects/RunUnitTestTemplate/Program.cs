/*
 * Runs one stored unit-test template end to end from the command line: it validates the inputs,
 * checks the rules, generates and compiles the scripts, builds local databases, runs the
 * configured test cases and queues an emailed report. Main drives every stage in a fixed order,
 * and each stage depends on state left by the one before it. That state includes the brand set on
 * the editor object, the generated source compiled next, and the output folder whose database the
 * tests read. Once the template has loaded, a failing stage logs its message, emails it through
 * EmailError and returns. The console handlers only relay progress text from the generator,
 * compiler, publisher and test logic.
 */
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using TormeVex.PKConformanceRules;
using TormeVex.Quotation;
using ZALDETIA.CreateLocalDatabase;
using ZALDETIA.EDMLModelMap;
using WeltaRia;
using WeltaRia.Log;
using WeltaRia.ProgrammingPoints;
using WeltaRiaEditor;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.PKScriptGenerator;
using WeltaRiaEditor.TemplatesLogicCore;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Reflection;

namespace RunUnitTestTemplate
{
    /// <summary>
    /// Static host for the entry point and its helpers; it keeps no state of its own beyond the
    /// local variables of Main.
    /// </summary>
    public class RunUnitTestTemplate
    {
        /// <summary>
        /// Takes either no arguments (interactive prompts) or at least two: template ID, brand ID
        /// and an optional include-successful flag. Exactly one argument is rejected. Every return
        /// inside the try still runs the finally block, so the end marker is always logged once the
        /// log exists, and interactive runs always wait for Enter. Failures found before the
        /// template loads are only printed and logged, because EmailError needs the template's
        /// addresses.
        /// </summary>
        private static void Main(string[] args)
        {
            // Set the current directory to the location of the execution assembly
            Directory.SetCurrentDirectory(new FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName);

            // These are declared outside the try so the outer catch and finally can reach them;
            // any of them may still be null there if setup failed early.
            LogUtility logUtilityObject = null;
            clsApplicationObject oApplicationObject = null;
            UnitTestOptions oUnitTestTemplate = null;
            // Stays true for argument-driven runs; only the interactive path clears it, which
            // makes the finally block pause for Enter before the window closes.
            bool resetConsole = true;

            try
            {
                // Created before anything else can fail, so later validation messages and the
                // outer catch have somewhere to log; the outer catch still checks it for null in
                // case this constructor throws.
                logUtilityObject = new LogUtility(Directory.GetCurrentDirectory(), "RunUnitTestTemplate.log");
                logUtilityObject.PostMessage("Begin RunUnitTestTemplate process.");
                // The loaded configuration supplies the debug path, connection strings and editor
                // settings used by every later stage, so LoadConfiguration must run before any of
                // them are read.
                PKToolsConfig oConfig = new PKToolsConfig(PKToolsConfig.PKTools.ParadigmPlus);
                oConfig.LoadConfiguration();

                // re-create the application object
                string configuratorPath = Directory.GetCurrentDirectory();
                // A non-empty debug application path in the configuration overrides the executable
                // folder as the configurator location.
                if (!string.IsNullOrEmpty(oConfig.DebugAppPath))
                {
                    configuratorPath = oConfig.DebugAppPath;
                }
                // Flagged as test-harness use before the version lookup and remote access are set
                // up; later stages rely on the remote data access it creates.
                oApplicationObject = new clsApplicationObject(configuratorPath);
                oApplicationObject.RunningFromTestHarness = true;
                // for v6.4 and higher,get configurator id from dev box
                oApplicationObject.VersionIDNoAppDomain = oApplicationObject.LocalDataAccess.GetNewestVersion(oApplicationObject.LocalDataAccess.GetConfiguratorID(ConfiguratorTypes.PK), true, false).Version;
                // Creates the remote SQL access that the user lookup, the conformance rule fetch,
                // the client name lookup, the report lookup and EmailError all depend on, so it
                // must come before any of them.
                oApplicationObject.CreateRemoteDataAccessSQL(true);

                string unitTestTemplateIDString = string.Empty;
                string brandIDString = string.Empty;
                string includeSuccessfulTestsString = string.Empty;
                string message = string.Empty;

                // If no arguments were passed in, disable the console reset and prompt the user for the arguments
                if (args.Length == 0)
                {
                    // Interactive mode: the usage text is printed, then each value is read and
                    // trimmed, so a blank reply becomes an empty string and falls back to its
                    // default below.
                    resetConsole = false;

                    Console.WriteLine("Run Unit Test Template - Copyright FENMERO Paradigm 2011");
                    Console.WriteLine("===============================================");
                    Console.WriteLine();
                    Console.WriteLine("PARAMETERS");
                    Console.WriteLine();
                    Console.WriteLine("Unit test template ID\t: Must be a UnitTestTemplateID for an Active record in the UnitTestTemplates table in the ParadigmPlus database.");
                    Console.WriteLine();
                    Console.WriteLine("Brand ID\t: Must be a BrandID for an Active record in the Brands table in the ParadigmPlus database. Leave blank to use the main brand.");
                    Console.WriteLine();
                    Console.WriteLine("Include successful tests in report\t: True/False. Determines if successful test cases are included in the report that is sent. Uses True if left blank.");
                    Console.WriteLine();
                    Console.WriteLine("===============================================");
                    Console.WriteLine();

                    Console.Write("Unit test template ID: ");
                    unitTestTemplateIDString = Console.ReadLine().Trim();

                    Console.Write("Brand ID: ");
                    brandIDString = Console.ReadLine().Trim();

                    Console.Write("Include successful tests in report: ");
                    includeSuccessfulTestsString = Console.ReadLine().Trim();
                }
                else if (args.Length >= 2)
                {
                    // With two or more arguments the first two are taken as given and not trimmed;
                    // a third, if present, is the include-successful flag, and any further ones
                    // are ignored.
                    unitTestTemplateIDString = args[0];
                    brandIDString = args[1];

                    if (args.Length > 2)
                    {
                        includeSuccessfulTestsString = args[2];
                    }
                }
                else
                {
                    message = "Invalid arguments specified. Please see the documentation.";
                    Console.WriteLine(message);
                    logUtilityObject.PostMessage(message);

                    return;
                }

                // int.MinValue marks "no brand supplied" because an empty brand string never
                // reaches TryParse. The include flag starts as true so a blank value keeps
                // successful tests in the report.
                int unitTestTemplateID = -1;
                int brandID = int.MinValue;
                bool includeSuccessfulTests = true;

                // A blank or non-numeric template ID ends the run here, before any database work,
                // so nothing is emailed.
                if (!int.TryParse(unitTestTemplateIDString, out unitTestTemplateID))
                {
                    message = "Unit test template ID must be provided in integer format.";
                    Console.WriteLine(message);
                    logUtilityObject.PostMessage(message);

                    return;
                }

                // The brand is parsed only when text was given, so blank keeps the int.MinValue
                // marker. For example, "7" yields 7, while "abc" fails and exits.
                if (!string.IsNullOrEmpty(brandIDString) && !int.TryParse(brandIDString, out brandID))
                {
                    message = "Brand ID must be provided in integer format.";
                    Console.WriteLine(message);
                    logUtilityObject.PostMessage(message);

                    return;
                }

                // bool.TryParse accepts "true" or "false" in any letter case. Blank keeps the
                // default of true, and anything else such as "yes" or "1" exits with the format
                // message.
                if (!string.IsNullOrEmpty(includeSuccessfulTestsString) && !bool.TryParse(includeSuccessfulTestsString, out includeSuccessfulTests))
                {
                    message = "Include successful tests in report must be provided in boolean format.";
                    Console.WriteLine(message);
                    logUtilityObject.PostMessage(message);

                    return;
                }

                // The template is read directly from the configured database connection rather
                // than through the application object's remote access.
                UnitTestRemoteDataAccess UnitTestRemoteDataAccessObject = new UnitTestRemoteDataAccess();
                UnitTestRemoteDataAccessObject.Initialize(oConfig.ParadigmPlusConnectionString);
                // Get the unit test template
                oUnitTestTemplate = UnitTestRemoteDataAccessObject.GetUnitTestTemplate(unitTestTemplateID);

                // If the unit test template was not found by that ID and Active = true, exit the app
                if (oUnitTestTemplate == null)
                {
                    // A null result covers both an unknown ID and an inactive record; no email is
                    // possible yet because the template holds the recipients.
                    message = "No active unit test template was found for ID = " + unitTestTemplateID.ToString() + ".";
                    Console.WriteLine(message);
                    logUtilityObject.PostMessage(message);

                    return;
                }

                // Check if the unit test template has all the required email fields specified
                if (oUnitTestTemplate.AutomatedTestingReportID == null
                    || String.IsNullOrEmpty(oUnitTestTemplate.AutomatedTestingReportEmailRecipients)
                    || String.IsNullOrEmpty(oUnitTestTemplate.AutomatedTestingReportFromEmailAddress)
                    || String.IsNullOrEmpty(oUnitTestTemplate.AutomatedTestingReportEmailSubject))
                {
                    // All four report and email fields are required because both the final report
                    // email and EmailError read the recipients and sender from the template.
                    message = "The unit test template must have the Report, Email Recipients, From Email Address, and Email Subject specified.";
                    Console.WriteLine(message);
                    logUtilityObject.PostMessage(message);

                    return;
                }

                // If the unit test template has a UserID specified, retrieve the user
                if (oUnitTestTemplate.UserID != Guid.Empty)
                {
                    // This loads the template's user into the application object, which is then
                    // read when the editor object is created and when UserName is copied onto the
                    // template before the tests run.
                    oApplicationObject.FillUserFromSqlServer(oUnitTestTemplate.UserID, null);
                }

                // Remove any conformance rules that don't exist anymore from the unit test template
                if (oUnitTestTemplate.ConformanceRules.Count > 0)
                {
                    // The current unit-test rules are fetched once, and each stored rule is
                    // matched to them by ID only.
                    PKConformanceRuleList conformanceRules = oApplicationObject.RemoteDataAccessSQL.GetPKConformanceRules(true, AvailableRuleContexts.UnitTestRules);

                    // The loop edits the list it walks, so it indexes by position instead of using
                    // foreach, which would throw on a changed collection.
                    for (int i = 0; i < oUnitTestTemplate.ConformanceRules.Count; i++)
                    {
                        PKConformanceRule rule = oUnitTestTemplate.ConformanceRules[i];

                        bool found = false;

                        foreach (PKConformanceRule conformanceRule in conformanceRules)
                        {
                            if (conformanceRule.ID == rule.ID)
                            {
                                // On a match the stored rule is swapped for the freshly loaded
                                // object so its current details are used.
                                found = true;

                                // Since the DescName will have changed, replace the rule with the updated object
                                oUnitTestTemplate.ConformanceRules[i] = conformanceRule;

                                break;
                            }
                        }

                        if (!found)
                        {
                            oUnitTestTemplate.ConformanceRules.Remove(rule);
                            // Removal shifts later items down by one, so the index steps back to
                            // revisit the same slot. With rules [A,B,C] and B gone, i goes from 1
                            // back to 0, the loop increment brings it to 1, and C is checked next.
                            i--;
                        }
                    }
                }

                #region Validate entered parameters
                // Get the Editor app object instance and set the local data access type
                EditorAppObject oEditorAppObject = EditorAppObject.Instance(oApplicationObject.User, (Icon)null, oConfig);

                // Get all of the active brands
                BrandList oBrands = null;

                // The connection is disposed as soon as the active brand list is read; the list
                // itself is kept for the search below.
                using (SqlConnection oConnection = oEditorAppObject.GetOpenMainPPConnection())
                {
                    oBrands = BrandsHelper.GetBrands(oConnection, BrandStatus.Active, null, false);
                }
                Brand oBrand = null;

                // If the brand ID was provided, find the corresponding brand
                if (brandID > 0)
                {
                    // Only a positive brand ID is looked up, so the int.MinValue marker, or a
                    // parsed 0 or negative value, runs the main brand with oBrand left null.
                    foreach (Brand tempBrand in oBrands)
                    {
                        if (tempBrand.BrandID == brandID)
                        {
                            oBrand = tempBrand;
                            // This sets the brand's own SQL connection string, which the second
                            // local database publish later uses as its source.
                            oBrand.SetSqlConnectionFromParadigmConnection(oConfig.PPlusConnectionString);

                            break;
                        }
                    }

                    if (oBrand == null)
                    {
                        message = "No active brand was found for ID = " + brandID.ToString() + ".";
                        Console.WriteLine(message);
                        logUtilityObject.PostMessage(message);

                        EmailError(message, oUnitTestTemplate, oApplicationObject);
                        return;
                    }
                }

                // The summary names "Main brand" only when no brand text was given. For example,
                // brandID 12 logs "Brand ID = 12".
                logUtilityObject.PostMessage("Initial validation successful for Unit test template ID = " + unitTestTemplateID.ToString() + ", " + (brandID == int.MinValue ? "Main brand" : "Brand ID = " + brandID.ToString()) + ".");
                #endregion

                #region Do rule validation for all models and all pricing
                // A null brand here selects the main brand, and a found brand switches the
                // editor's data access to that brand for validation and generation.
                oEditorAppObject.SetBrandInformation(oBrand);

                // Set quotation gross margin rounding precision
                clsQuotation.GrossMarginRoundingPrecision = oApplicationObject.AppConfig.GrossMarginRoundingPrecision;

                Console.WriteLine();
                Console.WriteLine("==================Begin Rule Validation===================");

                // Always do rule validation for both models and pricing
                GenerateScriptOptions validationOptions = new GenerateScriptOptions();
                // This same options object is later handed to the script generator, so validation
                // and generation cover exactly the same scope.
                validationOptions.TargetLinesPerGeneratedSubroutine = oEditorAppObject.Config.TargetLinesPerGeneratedSubroutine;
                ScriptGenerationParameters validationParameters = new ScriptGenerationParameters(oEditorAppObject.DataAccess.StandardPKVersion);

                // The standard type decides which parts are validated and generated. Any type not
                // listed leaves every Generate flag at its default, so the BOM records stay null.
                switch (oEditorAppObject.DataAccess.StandardPKType)
                {
                    case StandardPKTypes.Full:
                        validationOptions.GenerateWindowGrilleQADefaults = true;
                        validationOptions.GenerateWindowGrilleQAFilters = true;
                        validationOptions.GeneratePKLibrary120Scripts = true;
                        validationOptions.GenerateWrapQAFilters = true;
                        validationOptions.GenerateAllPricing = true;
                        validationOptions.GenerateAllDrawing = true;
                        validationOptions.GenerateEDMLModels = true;
                        // Limitations are included only when the version-based parameters report
                        // support for limitation rules.
                        validationOptions.GenerateLimitations = validationParameters.ValidVersionForLimitationsRules;

                        if (oEditorAppObject.BOMGeneratorExists)
                        {
                            validationOptions.GenerateAllBOM = true;
                        }

                        break;
                    case StandardPKTypes.PricingOnly:
                        validationOptions.GenerateAllPricing = true;
                        break;
                    case StandardPKTypes.BOMOnly:
                        validationOptions.GenerateAllBOM = true;
                        break;
                    case StandardPKTypes.BOMAndPricingOnly:
                        validationOptions.GenerateAllPricing = true;
                        validationOptions.GenerateAllBOM = true;
                        break;
                    default:
                        break;
                }

                BOMSupportRecords oBOMSupportRecords = null;

                // BOM support records are loaded only when BOM output is enabled; otherwise null
                // is passed to both error checking and script generation.
                if (validationOptions.GenerateAllBOM)
                {
                    oBOMSupportRecords = oEditorAppObject.DataAccess.GetBOMSupportRecords();
                }

                // Progress text goes straight to the console through the Console.WriteLine
                // delegate. A null return means validation passed, and any other string is the
                // error text.
                string ruleValidationResult = CoreRoutines.RunErrorChecking(validationOptions, validationParameters, oBOMSupportRecords, Console.WriteLine, true, oEditorAppObject.DataAccess);

                if (ruleValidationResult != null)
                {
                    // The error text is logged and emailed but not echoed as a whole to the
                    // console here; only the progress delegate printed while checking.
                    ruleValidationResult = "Rule validation failed: " + Environment.NewLine + ruleValidationResult;

                    logUtilityObject.PostMessage(ruleValidationResult);

                    EmailError(ruleValidationResult, oUnitTestTemplate, oApplicationObject);
                    return;
                }

                Console.WriteLine();
                Console.WriteLine("==================Rule Validation Complete===================");
                #endregion

                #region Begin script generation for all models and all pricing
                // Reset so that only exception text from this stage is reported with its failure
                // line.
                message = string.Empty;

                ScriptGenerator oScriptGenerator = new ScriptGenerator(validationOptions, oEditorAppObject.DataAccess);
                // The finally block removes this handler whether generation returns or throws, so
                // the generator keeps no reference to the static handler afterwards.
                oScriptGenerator.StatusMessage += new ScriptGenerator.StatusMessageHandler(ScriptGenerator_StatusMessage);

                bool scriptGenerationResult = true;

                Console.WriteLine();
                Console.WriteLine("==================Begin Script Generation===================");

                try
                {
                    // An exception is turned into a false result with its text kept. A plain false
                    // return leaves the message empty, so the output is just a newline followed by
                    // "Script generation unsuccessful."
                    scriptGenerationResult = oScriptGenerator.GenerateScript(oBOMSupportRecords);
                }
                catch (Exception ex)
                {
                    scriptGenerationResult = false;
                    message = ex.ToString();
                }
                finally
                {
                    oScriptGenerator.StatusMessage -= new ScriptGenerator.StatusMessageHandler(ScriptGenerator_StatusMessage);
                }

                if (!scriptGenerationResult)
                {
                    message += Environment.NewLine + "Script generation unsuccessful.";
                    Console.WriteLine(message);
                    logUtilityObject.PostMessage(message);

                    EmailError(message, oUnitTestTemplate, oApplicationObject);
                    return;
                }

                Console.WriteLine();
                Console.WriteLine("==================Script Generation Complete===================");
                Console.WriteLine();
                #endregion

                #region Compile the PK
                Console.WriteLine("==================Begin Compile PK===================");
                message = string.Empty;

                // Every component flag is switched on, so the whole set is compiled. Translation
                // output follows the editor's translator setting, and the source location is
                // FromFile.
                CompilePKOptions oCompilePKOptions = new CompilePKOptions();
                oCompilePKOptions.CompileCommon = true;
                oCompilePKOptions.CompileGrilleApps = true;
                oCompilePKOptions.CompileGrilleEngine = true;
                oCompilePKOptions.CompileGrillePatterns = true;
                oCompilePKOptions.CompileLibrary = true;
                oCompilePKOptions.CompileParametric = true;
                oCompilePKOptions.CompilePKLibrary = true;
                oCompilePKOptions.CompileWindowGroup = true;
                oCompilePKOptions.CompileWindows = true;
                oCompilePKOptions.CompileWindowSets = true;
                oCompilePKOptions.CompileWrapping = true;
                oCompilePKOptions.IncludeTranslations = oEditorAppObject.Config.EnableTranslator;
                oCompilePKOptions.InjectDBData = true;
                oCompilePKOptions.SourceCodeLocation = SourceCodeLocation.FromFile;
                CompileVBNETPK oCompilePK = null;

                bool compilePKResult = true;

                try
                {
                    // Construction sits inside the try so constructor failures are also reported
                    // as a compile failure; that is why the finally block checks for null before
                    // detaching and disposing.
                    oCompilePK = new CompileVBNETPK(oEditorAppObject.Config.ParadigmPlusConnectionString, oCompilePKOptions, oEditorAppObject.GetSourceCodePath(null), oEditorAppObject.Config.BraberenConnectionString, oEditorAppObject.ApplicationPath, oEditorAppObject.UserFilesPath, oEditorAppObject.Config.UseRoslynCompiler);

                    // if custom brand, reload the data from paradigmplus.mdb
                    if (oBrand != null)
                    {
                        // For a custom brand the compiler is pointed at that brand's source path
                        // and data; the main brand uses the default path given to the constructor.
                        oCompilePK.SetBrandInformation(oBrand, oEditorAppObject.GetSourceCodePath(oBrand), oCompilePKOptions);
                    }

                    // Subscribed just before Compile so compiler messages reach the console; the
                    // finally block always detaches the handler and disposes the compiler, whether
                    // or not an exception occurred.
                    oCompilePK.CompileMessage += new EventHandler(CompilePK_CompileMessage);
                    compilePKResult = oCompilePK.Compile();
                }
                catch (Exception ex)
                {
                    compilePKResult = false;
                    message = ex.ToString();
                }
                finally
                {
                    if (oCompilePK != null)
                    {
                        oCompilePK.CompileMessage -= new EventHandler(CompilePK_CompileMessage);
                        oCompilePK.Dispose();
                    }
                }

                if (!compilePKResult)
                {
                    message += Environment.NewLine + "Compile PK unsuccessful.";
                    Console.WriteLine(message);
                    logUtilityObject.PostMessage(message);

                    EmailError(message, oUnitTestTemplate, oApplicationObject);
                    return;
                }

                Console.WriteLine();
                Console.WriteLine("==================Compile PK Complete===================");
                Console.WriteLine();
                #endregion

                #region Create the local database
                Console.WriteLine("==================Begin Create Local Database===================");
                message = string.Empty;

                string devDatabaseConnectionString = oConfig.ParadigmPlusConnectionString;
                // Set the compiled PK DLL path to the values used by the Update button
                string compiledPKDLLPath = Path.Combine(oEditorAppObject.UserFilesPath, "Configurators\\PP\\PP1\\pk-1");

                // Directory.CreateDirectory also creates any missing parent folders in this path.
                if (!Directory.Exists(compiledPKDLLPath))
                {
                    Directory.CreateDirectory(compiledPKDLLPath);
                }

                // The first publish always uses the development connection string from the
                // configuration, so the main-brand database is built even when a custom brand was
                // requested.
                PublishNewVersion oDatabasePublish = new PublishNewVersion(devDatabaseConnectionString, compiledPKDLLPath, oEditorAppObject.ApplicationPath, false, oConfig, false);
                oDatabasePublish.StatusMessage += new EventHandler(DatabasePublish_StatusMessage);

                bool createDatabaseResult = true;

                try
                {
                    // This sets connection string to the root paradigmplus.mdb.
                    // This is also the ParadigmPlus instance.
                    oEditorAppObject.SetBrandInformation(null);

                    // The main database is always built first. A custom brand's database is
                    // attempted only if that succeeds, so a failure here skips the brand.
                    createDatabaseResult = CreateLocalDatabase(oEditorAppObject, devDatabaseConnectionString, oDatabasePublish);

                    // Detached from the first publisher before the variable is reused, because the
                    // finally block can only reach whichever publisher the variable holds last.
                    oDatabasePublish.StatusMessage -= new EventHandler(DatabasePublish_StatusMessage);

                    // If we're working with a custom brand, then create that next.
                    if (createDatabaseResult && oBrand != null)
                    {
                        // Get the connection string for the custom brand.
                        oEditorAppObject.SetBrandInformation(oBrand);

                        // The path is reassigned to a subfolder named by the brand's BackendName,
                        // so for a custom brand the tests below read the brand's database rather
                        // than the main one.
                        compiledPKDLLPath = Path.Combine(compiledPKDLLPath, oBrand.BackendName);

                        if (!Directory.Exists(compiledPKDLLPath))
                        {
                            Directory.CreateDirectory(compiledPKDLLPath);
                        }

                        // This is the brand connection string set when the brand was matched, so
                        // the brand's own backend supplies the data.
                        devDatabaseConnectionString = oBrand.SqlConnectionString;

                        // This publish will get data from the custom brand's backend and
                        // publish it to in the path for the custom brand pk folder.
                        oDatabasePublish = new PublishNewVersion(devDatabaseConnectionString, compiledPKDLLPath, oEditorAppObject.ApplicationPath, false, oConfig, false);
                        oDatabasePublish.StatusMessage += new EventHandler(DatabasePublish_StatusMessage);

                        createDatabaseResult = CreateLocalDatabase(oEditorAppObject, devDatabaseConnectionString, oDatabasePublish);
                    }
                }
                catch (Exception ex)
                {
                    createDatabaseResult = false;
                    message = ex.ToString();
                }
                finally
                {
                    // Always unsubscribe here in case we encountered an exception since the error event is not hooked up.
                    oDatabasePublish.StatusMessage -= new EventHandler(DatabasePublish_StatusMessage);
                }

                if (!createDatabaseResult)
                {
                    message += Environment.NewLine + "Create Local Database unsuccessful.";
                    Console.WriteLine(message);
                    logUtilityObject.PostMessage(message);

                    EmailError(message, oUnitTestTemplate, oApplicationObject);
                    return;
                }

                Console.WriteLine();
                Console.WriteLine("==================Create Local Database Complete===================");
                Console.WriteLine();
                #endregion

                #region Run the unit tests
                Console.WriteLine("==================Begin Unit Tests===================");
                message = string.Empty;

                // BrandID is copied only for a custom brand; a main-brand run leaves the
                // template's stored value as it is.
                if (oBrand != null)
                {
                    oUnitTestTemplate.BrandID = oBrand.BrandID;
                }

                if (oApplicationObject.User != null)
                {
                    oUnitTestTemplate.UserName = oApplicationObject.User.UserName;
                }

                if (oUnitTestTemplate.ClientID != Guid.Empty)
                {
                    oUnitTestTemplate.ClientName = oApplicationObject.RemoteDataAccessSQL.GetClientName(oUnitTestTemplate.ClientID);
                }

                // These settings make the test run locally against the debug build of the compiled
                // output, using the Access-style data access type, instead of going remote.
                oUnitTestTemplate.Remote = false;
                oUnitTestTemplate.CompiledPKDLLType = CompiledPKDLLTypes.Debug;
                oUnitTestTemplate.DataAccessType = LocalDataAccessTypes.MSAccess;
                oUnitTestTemplate.UserClientQuote = new PreloadedUserClientQuote();
                // The user, client and quote context is preloaded for the template's client, dated
                // today.
                oUnitTestTemplate.UserClientQuote.Load(oConfig, oApplicationObject, null, oApplicationObject.User, oUnitTestTemplate.ClientID, null, DateTime.Today, null, null);

                string dataSource = string.Empty;
                string dataFileName = string.Empty;

                // The folder is the one from the last successful publish. Any result other than
                // MSAccess is taken to mean the .db3 file.
                BrandDatabaseType brandDatabaseType = BrandsHelper.Exists_PPlusDBFile(compiledPKDLLPath);

                if (brandDatabaseType == BrandDatabaseType.MSAccess)
                {
                    dataFileName = "ParadigmPlus.mdb";
                }
                else
                {
                    dataFileName = "ParadigmPlus.db3";
                }

                // For a main-brand run this gives, for example, "<user
                // files>\Configurators\PP\PP1\pk-1\ParadigmPlus.mdb".
                dataSource = Path.Combine(compiledPKDLLPath, dataFileName);

                UnitTestLocalDataAccess oUnitTestLocalDataAccess = new UnitTestLocalDataAccess();
                oUnitTestLocalDataAccess.Initialize(dataSource);

                // Status events are printed for each test case; the handler is detached only after
                // the tests have been processed.
                RunUnitTestLogic oUnitTestLogic = new RunUnitTestLogic(oUnitTestTemplate, oApplicationObject, oConfig);
                oUnitTestLogic.StatusMessage += new RunUnitTestCaseStatusMessageHandler(UnitTestLogic_StatusMessage);

                List<WindowSetData> windowSetDataList = new List<WindowSetData>();

                Console.WriteLine("Begin retrieving unit test configurations...");

                // Entries are built in a set order, window sets first, then quick codes, then
                // configured parts, and that order is the order the tests run.
                if (oUnitTestTemplate.WindowsetTestCases.Count > 0)
                {
                    clsNameValueList WSList = null;

                    // The tree-only option limits window sets to those shown in the tree, in tree
                    // order; otherwise every window set ID is listed.
                    if (oUnitTestTemplate.UnitVisibleOnTreeOnly)
                    {
                        WSList = oUnitTestLocalDataAccess.GetWindowsetsInTreeOrder();
                    }
                    else
                    {
                        WSList = oUnitTestLocalDataAccess.GetAllWSID(false);
                    }

                    foreach (clsNameValue currentWS in WSList)
                    {
                        // Each listed window set's Value is parsed as an integer ID; window sets
                        // that are not in the template give null and are skipped.
                        WindowsetTestCase wsTestCase = oUnitTestTemplate.WindowsetTestCases.FindByWindowsetID(int.Parse(currentWS.Value));

                        if (wsTestCase != null)
                        {
                            foreach (int numberWide in wsTestCase.NumberWideOptions)
                            {
                                WindowSetData wsData = new WindowSetData();
                                wsData.WSID = wsTestCase.WindowSetID;
                                wsData.Name = currentWS.Name;
                                wsData.NumberWide = numberWide;

                                // Each width is queued NumberOfConfigurations times. For example,
                                // one window set with widths {1,2} and 3 configurations adds 6
                                // entries.
                                for (int i = 0; i < oUnitTestTemplate.NumberOfConfigurations; i++)
                                {
                                    windowSetDataList.Add(wsData);
                                }
                            }
                        }
                    }
                }

                // The quick code name becomes "QC1 - Door" when a description exists; otherwise
                // the null or empty description adds nothing, leaving "QC1".
                if (oUnitTestTemplate.QuickCodeTestCases.Count > 0)
                {
                    foreach (QuickCode qc in oUnitTestLocalDataAccess.GetAllConfiguredQuickCodes(false))
                    {
                        if (oUnitTestTemplate.QuickCodeTestCases.FindByQuickCode(qc.Code) != null)
                        {
                            WindowSetData wsData = new WindowSetData();
                            wsData.IsQuickCode = true;
                            wsData.UnitXML = oUnitTestLocalDataAccess.GetConfiguredQuickCodeXML(qc.ID.ToString());
                            wsData.QuickCodeID = qc.Code;
                            wsData.Name = qc.Code + (!string.IsNullOrEmpty(qc.Description) ? " - " + qc.Description : qc.Description);

                            for (int i = 0; i < oUnitTestTemplate.NumberOfConfigurations; i++)
                            {
                                windowSetDataList.Add(wsData);
                            }
                        }
                    }
                }

                if (oUnitTestTemplate.ConfiguredPartTestCases.Count > 0)
                {
                    // Same shape as the quick-code loop, but this call passes true and its codes
                    // are matched against the configured-part test cases.
                    foreach (QuickCode qc in oUnitTestLocalDataAccess.GetAllConfiguredQuickCodes(true))
                    {
                        if (oUnitTestTemplate.ConfiguredPartTestCases.FindByQuickCode(qc.Code) != null)
                        {
                            WindowSetData wsData = new WindowSetData();
                            wsData.IsQuickCode = true;
                            wsData.UnitXML = oUnitTestLocalDataAccess.GetConfiguredQuickCodeXML(qc.ID.ToString());
                            wsData.QuickCodeID = qc.Code;
                            wsData.Name = qc.Code + (!string.IsNullOrEmpty(qc.Description) ? " - " + qc.Description : qc.Description);

                            for (int i = 0; i < oUnitTestTemplate.NumberOfConfigurations; i++)
                            {
                                windowSetDataList.Add(wsData);
                            }
                        }
                    }
                }

                Console.WriteLine("Finished retrieving unit test configurations.");

                // An empty list, for example when none of the template's cases exist in the local
                // database, sends an error email instead of a report.
                if (windowSetDataList.Count > 0)
                {
                    oUnitTestTemplate.WindowSets = windowSetDataList;

                    bool unitTestResult = true;
                    // The rows are fetched before processing and the same list is passed to
                    // ProcessAllConfigurations and then to GetReportData, which builds the report
                    // from it.
                    List<DataRowInfo> unitTestDataRowInfoList = oUnitTestLogic.GetUnitTestDataRows();
                    try
                    {
                        Console.WriteLine("Begin running unit test configurations...");
                        oUnitTestLogic.ProcessAllConfigurations(null, null, unitTestDataRowInfoList, true);
                    }
                    catch (Exception ex)
                    {
                        unitTestResult = false;
                        message = ex.ToString();
                    }
                    finally
                    {
                        oUnitTestLogic.StatusMessage -= new RunUnitTestCaseStatusMessageHandler(UnitTestLogic_StatusMessage);
                    }

                    if (!unitTestResult)
                    {
                        message += Environment.NewLine + "Unit tests unsuccessful.";
                        Console.WriteLine(message);
                        logUtilityObject.PostMessage(message);

                        EmailError(message, oUnitTestTemplate, oApplicationObject);
                        return;
                    }

                    Console.WriteLine("Finished running unit test configurations.");
                    Console.WriteLine("Building report data source...");

                    // The include-successful flag is applied here, so with false the report data
                    // holds only the rows the filter keeps.
                    string parametersXml = oUnitTestLogic.GenerateReportXML(RunUnitTestLogic.GetReportData(unitTestDataRowInfoList, includeSuccessfulTests));

                    Console.WriteLine("Finished building report data source.");

                    ActiveReport report = null;

                    // The report ID was checked for null during the template checks, so .Value is
                    // set. Reports are matched by comparing IDs as strings.
                    foreach (ActiveReport activeReport in oApplicationObject.RemoteDataAccessSQL.GetAllUnitTestActiveReports())
                    {
                        if (activeReport.ID == oUnitTestTemplate.AutomatedTestingReportID.Value.ToString())
                        {
                            report = activeReport;

                            break;
                        }
                    }

                    if (report != null)
                    {
                        // A false return means the report could not be queued. That case emails an
                        // error but does not return, so the completion banner still prints.
                        if (oApplicationObject.RemoteDataAccessSQL.SendNonQuoteReportEmail(oUnitTestTemplate.AutomatedTestingReportEmailRecipients, oUnitTestTemplate.AutomatedTestingReportFromEmailAddress, oUnitTestTemplate.AutomatedTestingReportEmailSubject, string.Empty, EmailPriority.Normal, report.Name, report.ReportOptionsXml, EmailQueueNonQuoteReportTypes.UnitTest, parametersXml))
                        {
                            Console.WriteLine("The '" + report.Name + "' report was added to the email queue.");
                        }
                        else
                        {
                            message = "The '" + report.Name + "' report could not be added to the email queue.";
                            Console.WriteLine(message);
                            logUtilityObject.PostMessage(message);

                            EmailError(message, oUnitTestTemplate, oApplicationObject);
                        }
                    }
                    else
                    {
                        // A report ID that names no stored unit-test report leaves the run without
                        // a report; only the error email is sent.
                        message = "The unit test report with ID = " + oUnitTestTemplate.AutomatedTestingReportID.Value.ToString() + " could not be found. No report will be sent.";
                        Console.WriteLine(message);
                        logUtilityObject.PostMessage(message);

                        EmailError(message, oUnitTestTemplate, oApplicationObject);

                        return;
                    }
                }
                else
                {
                    // Reached when no template case matched anything in the local database, even
                    // though every build stage succeeded.
                    message = "No configurations were associated with the unit test template. No report will be sent.";
                    Console.WriteLine(message);
                    logUtilityObject.PostMessage(message);

                    EmailError(message, oUnitTestTemplate, oApplicationObject);

                    return;
                }

                Console.WriteLine("==================Unit Tests Complete===================");
                #endregion
            }
            catch (Exception ex)
            {
                // Catches anything thrown outside the per-stage catches, including setup failures
                // before the template exists.
                Console.WriteLine(ex.ToString());

                if (logUtilityObject != null)
                {
                    logUtilityObject.PostMessage(ex);
                }

                // If the template or remote access is not yet set, EmailError sends nothing, so
                // early failures are only printed and logged.
                EmailError(ex.ToString(), oUnitTestTemplate, oApplicationObject);

                return;
            }
            finally
            {
                // Logged on every exit path, including each early return, once the log object
                // exists.
                if (logUtilityObject != null)
                {
                    logUtilityObject.PostMessage("End RunUnitTestTemplate process.");
                }

                // The pause happens only in interactive mode, so unattended runs with arguments
                // exit without waiting for input.
                if (!resetConsole)
                {
                    Console.WriteLine();
                    Console.WriteLine("Press Enter to continue...");
                    Console.Read();
                }
            }
        }

        /// <summary>
        /// Builds one local database through the given publisher and returns the publish result.
        /// The provider follows the editor's SQLite setting: when it is enabled, both the provider
        /// and the local type switch to SQLite; otherwise the OleDb provider and Access type are
        /// used.
        /// </summary>
        private static bool CreateLocalDatabase(EditorAppObject oEditorAppObject, string DevDatabaseConnectionString, PublishNewVersion PublishNewVersionObject)
        {
            DataProviderType providerType = DataProviderType.OleDb;
            LocalDataAccessTypes localDataAccessType = LocalDataAccessTypes.MSAccess;

            if (oEditorAppObject.DataAccess.IsSqlLiteEnabled())
            {
                providerType = DataProviderType.SQLite;
                localDataAccessType = LocalDataAccessTypes.SqlLite;
            }

            PublishPKInfoByBrand publishData = new PublishPKInfoByBrand();
            publishData.LocalDataAccessType = localDataAccessType;

            // After this call the release-table name is read back from publishData. Any name set
            // there is dropped from the source database after DoVersion, whatever DoVersion
            // returned.
            CreateLocalDatabaseFromSQLServer.PopulateNFRCRatingsReleaseTable(publishData, DevDatabaseConnectionString, string.Empty, true, string.Empty, false);
            CLDThreadParameters DoVersionParameters = new CLDThreadParameters(null, null, -1, publishData);

            bool createResult = PublishNewVersionObject.DoVersion(null, providerType, DoVersionParameters);

            // An empty or null name means there is no table to drop, and no extra connection is
            // opened.
            string tempNFRCTableName = publishData.NFRCRatingsReleaseSQLServerSourceTableName;

            if (!string.IsNullOrEmpty(tempNFRCTableName))
            {
                using (SqlConnection oConnection = new SqlConnection(DevDatabaseConnectionString))
                {
                    oConnection.Open();

                    PKToolsDataAccess.PKToolsDataAccess.DropTable(oConnection, tempNFRCTableName, true);
                }
            }

            // The table cleanup does not affect the result; only the DoVersion outcome is
            // returned.
            return createResult;
        }

        private static void EmailError(string message, UnitTestOptions unitTestTemplate, clsApplicationObject appObject)
        {
            // The guard makes this safe to call from any failure point: with no template or remote
            // access the message is simply not emailed.
            if (appObject != null
                && appObject.RemoteDataAccessSQL != null
                && unitTestTemplate != null)
            {
                // Errors go to the template's report recipients and sender, with the template name
                // added to the subject.
                appObject.RemoteDataAccessSQL.SendEmailMessage(unitTestTemplate.AutomatedTestingReportEmailRecipients, unitTestTemplate.AutomatedTestingReportFromEmailAddress, "Error Running Unit Test Template - " + unitTestTemplate.Name, message);
            }
        }

        private static void UnitTestLogic_StatusMessage(object sender, RunUnitTestCaseStatusMessageEventArgs e)
        {
            // For a window set this builds, for example, name "Bay", WindowSetID 12 and 2 wide as
            // "Bay, WindowSetID = 12, 2 wide..." followed by the status text; quick codes drop the
            // window set part.
            string statusMessage = e.TestCaseName;

            if (!e.IsQuickCode)
            {
                statusMessage = statusMessage + ", WindowSetID = " + e.WindowSetID.ToString() + ", " + e.NumberWide.ToString() + " wide";
            }

            statusMessage = statusMessage + "..." + e.Status.ToString();

            Console.WriteLine(statusMessage);
        }

        private static void DatabasePublish_StatusMessage(object sender, EventArgs e)
        {
            // The cast holds because this handler is attached only to PublishNewVersion instances;
            // the text is read from the publisher's Message property.
            Console.WriteLine(((PublishNewVersion)sender).Message);
        }

        private static void CompilePK_CompileMessage(object sender, EventArgs e)
        {
            // Attached only to the CompileVBNETPK instance, so the cast holds and the compiler's
            // current Message is printed.
            Console.WriteLine(((CompileVBNETPK)sender).Message);
        }

        private static void ScriptGenerator_StatusMessage(object caller, WeltaRiaEditor.PKScriptGenerator.ScriptGenerator.StatusMessageEventArgs args)
        {
            // Prints each generator status message as it arrives during script generation.
            Console.WriteLine(args.Message);
        }
    }
}
