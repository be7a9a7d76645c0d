/*
 * Generates PK library scripts: GenerateScript runs each section enabled in the options, in a
 * fixed order, asks a specialised generator for script components and writes them into the library
 * entry named by one of the LIBID constants. Most sections go through SaveToPKLibrary, which
 * reloads the stored script, truncates it with ClearScript, prepends missing imports, appends the
 * components and closes the class; the drawing and EDML sections save their text directly.
 * Progress text from this class and from the generators it subscribes to is passed through
 * ThrowMessageEvent to the StatusMessage event. An exception stops all remaining sections and
 * makes GenerateScript return false.
 */
using System;
using System.IO;
using System.CodeDom;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using ZALDETIA.Versioning;
using ZALDETIA.EDMLCore.Elements.Scene;
using ZALDETIA.EDMLCore;
using System.CodeDom.Compiler;
using System.Text;
using WeltaRiaEditor;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor.PKScriptGenerator
{
    /// <summary>
    /// Holds only the options and data access passed in; each GenerateScript call creates its own
    /// sub-generators as locals, so separate calls share no generation state.
    /// </summary>
    public class ScriptGenerator
    {
        #region Classes

        /// <summary>
        /// Carries one line of status text; GenerateScript sends an empty message as a blank
        /// separator line.
        /// </summary>
        public class StatusMessageEventArgs : EventArgs
        {
            private string m_sMsg;
            public StatusMessageEventArgs(string Message)
            {
                m_sMsg = Message;
            }

            public string Message { get { return m_sMsg; } }
        }
        #endregion //Classes

        #region Constants

        //Pk Library items must be created manually, these constants keep track of their ids
        private const int LIBID_WINDOWFILTER = 105;
        /// <summary>
        /// Shares id 105 with the window filter, so anything saved under this id lands in the same
        /// library entry as the window filters.
        /// </summary>
        private const int LIBID_GAFILTER = LIBID_WINDOWFILTER; //same as window filter LibID
        private const int LIBID_GAGPFILTER = LIBID_WINDOWFILTER; //same as window filter LibID
        private const int LIBID_WRAPFILTER = 110;
        private const int LIBID_WINDOWDEFAULT = 115;
        private const int LIBID_GADEFAULT = LIBID_WINDOWDEFAULT; //same as window default LibID
        /// <summary>
        /// Names the entry that holds the steps, NFRC and window transform components, which the
        /// GeneratePKLibrary120Scripts section saves together.
        /// </summary>
        private const int LIBID_WINDOWTRANSFORM_NFRC_STEPS = 120;
        private const int LIBID_PRICING = 135;
        private const int LIBID_BOM = 140;
        private const int LIBID_EDMLCLASSES = 145;
        private const int LIBID_DRAWING = 150;
        private const int LIBID_LIMITATIONS = 125;
        #endregion //Constants

        #region Events

        /// <summary>
        /// ThrowMessageEvent is also attached to each sub-generator's string-based handler, so
        /// their messages reach subscribers re-raised with this instance as caller.
        /// </summary>
        public delegate void StatusMessageHandler(object caller, StatusMessageEventArgs args);
        public event StatusMessageHandler StatusMessage;
        #endregion //Events

        #region Members

        /// <summary>
        /// Its flags decide which sections GenerateScript runs, and the same object is handed to
        /// every sub-generator.
        /// </summary>
        private GenerateScriptOptions m_oOptions;
        private IEditorDataAccess _dataAccess;
        #endregion //Members

        #region Constructors

        public ScriptGenerator(GenerateScriptOptions options, IEditorDataAccess dataAccess)
        {
            _dataAccess = dataAccess;
            m_oOptions = options;
        }
        #endregion //Constructor

        #region Methods

        /// <summary>
        /// Returns true when every enabled section finishes and false after the first exception,
        /// which is reported as its message and its stack trace. Sections completed before the
        /// failure stay saved, because each section writes to storage as soon as it is built.
        /// BOMSupportRecords is only passed to the BOM generator.
        /// </summary>
        public bool GenerateScript(BOMSupportRecords BOMSupportRecords)
        {
            bool bRet = true;
            // gen serves the window, grille, wrap, steps and NFRC sections and supplies the
            // version parameters; its handler is detached in the finally block.
            SimpleRuleScriptGenerator gen = new SimpleRuleScriptGenerator(m_oOptions, _dataAccess);
            gen.StatusMessage += new SimpleRuleScriptGenerator.StatusMessageHandler(ThrowMessageEvent);
            //By default we should assume the standard verion.
            //For additional versions we will set this on a PK rule by PK rule basis
            System.Version standardVersion = gen.ScriptGenerationParameters.StandardPKVersion;
            // Empty strings bracket the start message as blank status lines.
            ThrowMessageEvent("");
            ThrowMessageEvent(Strings.StartingScriptGeneration);
            ThrowMessageEvent("");
            try
            {
                if (m_oOptions.GenerateAllBOM)
                {
                    BOMScriptGenerator bomgen = new BOMScriptGenerator(m_oOptions, _dataAccess);
                    bomgen.StatusMessage += new SimpleRuleScriptGenerator.StatusMessageHandler(ThrowMessageEvent);
                    // Both checks are false when the standard version is null. Otherwise
                    // Performance targets need at least 3.5.1013.0 and FrameMaterials categories
                    // at least 3.5.1015.0. For example, version 3.5.1014.0 includes Performance
                    // targets but still skips FrameMaterials.
                    bool validVersionForExtraTypes = (standardVersion != null) && ApplicationVersioning.VersionGreaterThanOrEqualTo(standardVersion, ApplicationVersioning.CreateVersionFromText("3.5.1013.0"));
                    bool validVersionForFrameMaterialRules = (standardVersion != null) && ApplicationVersioning.VersionGreaterThanOrEqualTo(standardVersion, ApplicationVersioning.CreateVersionFromText("3.5.1015.0"));
                    SimpleRuleTypes PKType = SimpleRuleTypes.NotSet;

                    // Exclusion and value components collect into one list, so the BOM library
                    // entry is rebuilt in a single save.
                    List<ScriptComponent> bomRules = new List<ScriptComponent>();
                    ThrowMessageEvent(Strings.ObtainingBomExclusionRules);
                    // Exclusion pass: every target type crossed with the categories from
                    // GetBOMRuleCategories(true, false), minus the combinations the version checks
                    // rule out.
                    foreach (BOMRuleTargetTypesFlags ruleTargetType in BOMHelperFunctions.GetBOMRuleTargetTypes())
                    {
                        if (validVersionForExtraTypes ||
                            (ruleTargetType != BOMRuleTargetTypesFlags.Performance))
                        {
                            foreach (BOMRuleCategories ruleType in BOMHelperFunctions.GetBOMRuleCategories(true, false))
                            {
                                if (validVersionForFrameMaterialRules ||
                                    (ruleType != BOMRuleCategories.FrameMaterials))
                                {
                                    // The target and category together map to the rule type whose
                                    // localized name is reported and which is passed to the
                                    // generator.
                                    PKType = BOMHelperFunctions.GetBOMSimpleRuleType(ruleTargetType, ruleType);
                                    ThrowMessageEvent("    " + EnumUIStaticLibrary.GetLocalizedName(PKType, Strings.ResourceManager));
                                    bomRules.AddRange(bomgen.GenerateExclusionScript(ruleTargetType, ruleType, PKType, BOMSupportRecords, standardVersion));
                                }
                            }
                        }
                    }

                    ThrowMessageEvent(Strings.ObtainingBomValueRules);
                    // The value pass applies the same version filters to the categories from
                    // GetBOMRuleCategories(false, true); its components follow the exclusion ones
                    // in the saved script.
                    foreach (BOMRuleTargetTypesFlags ruleTargetType in BOMHelperFunctions.GetBOMRuleTargetTypes())
                    {
                        if (validVersionForExtraTypes ||
                            (ruleTargetType != BOMRuleTargetTypesFlags.Performance))
                        {
                            foreach (BOMRuleCategories ruleType in BOMHelperFunctions.GetBOMRuleCategories(false, true))
                            {
                                if (validVersionForFrameMaterialRules ||
                                    (ruleType != BOMRuleCategories.FrameMaterials))
                                {
                                    PKType = BOMHelperFunctions.GetBOMSimpleRuleType(ruleTargetType, ruleType);
                                    ThrowMessageEvent("    " + EnumUIStaticLibrary.GetLocalizedName(PKType, Strings.ResourceManager));
                                    bomRules.AddRange(bomgen.GenerateValueScript(ruleTargetType, ruleType, PKType, BOMSupportRecords, standardVersion));
                                }
                            }
                        }
                    }

                    ThrowMessageEvent(Strings.GeneratingBomRules);
                    SaveToPKLibrary(LIBID_BOM, bomRules);
                }

                if (m_oOptions.GenerateAllPricing)
                {
                    PricingScriptGenerator gen2 = new PricingScriptGenerator(m_oOptions, _dataAccess);
                    gen2.StatusMessage += new SimpleRuleScriptGenerator.StatusMessageHandler(ThrowMessageEvent);
                    ThrowMessageEvent(Strings.GeneratingPricing);
                    SaveToPKLibrary(LIBID_PRICING, gen2.GeneratePricingScript(standardVersion));
                }

                // Runs only when the option is set and the version parameters allow limitation
                // rules; otherwise the section is skipped without a message.
                if ((m_oOptions.GenerateLimitations) && (gen.ScriptGenerationParameters.ValidVersionForLimitationsRules))
                {
                    LimitationScriptGenerator gen3 = new LimitationScriptGenerator(m_oOptions, _dataAccess);
                    gen3.StatusMessage += new SimpleRuleScriptGenerator.StatusMessageHandler(ThrowMessageEvent);
                    ThrowMessageEvent(Strings.GeneratingLimitations);
                    SaveToPKLibrary(LIBID_LIMITATIONS, gen3.GenerateLimitationScript(standardVersion));
                }
                
                if (m_oOptions.GenerateAllDrawing)
                {
                    DrawingScriptGenerator gen4 = new DrawingScriptGenerator(m_oOptions, _dataAccess);
                    gen4.StatusMessage += new SimpleRuleScriptGenerator.StatusMessageHandler(ThrowMessageEvent);
                    ThrowMessageEvent(Strings.GeneratingDrawing);

                    // Color finish, drawing and glass bead rules feed the drawing compile unit
                    // built below.
                    RuleDefinitionList frameColors = _dataAccess.GetFullRules(SimpleRuleTypes.DrawingColorFinish);
                    List<RuleDefinitionList> drawings = _dataAccess.GetFullRules(SimpleRuleTypes.Drawing, null);
                    RuleDefinitionList beads = _dataAccess.GetFullRules(SimpleRuleTypes.GlassBead);

                    // Built as a leading newline, then each non-deleted glass image location
                    // component on its own line, then End Class; it replaces the drawing script's
                    // closing line.
                    StringBuilder glassImageLocationScripts = new StringBuilder();

                    EntryDoorScriptGenerator gen5 = new EntryDoorScriptGenerator(m_oOptions, _dataAccess);
                    gen5.StatusMessage += new SimpleRuleScriptGenerator.StatusMessageHandler(ThrowMessageEvent);
                    ThrowMessageEvent(Strings.GeneratingEntryDoorGlassImageLocationSetting);

                    glassImageLocationScripts.AppendLine();
                    foreach (ScriptComponent sc in gen5.GenerateGlassImageLocationScript(standardVersion))
                    {
                        if (!sc.Delete)
                            glassImageLocationScripts.Append(sc.Script + Environment.NewLine);
                    }

                    string EndClassStr = "End Class";

                    glassImageLocationScripts.AppendLine(EndClassStr);

                    string drawingScript = gen4.GenerateDrawingScript(gen4.GenerateGeneratedDrawingScriptCompileUnit(frameColors, drawings, beads, standardVersion));

                    // LastIndexOf finds the class's final End Class. If it is absent, the index is
                    // -1 and Remove throws, which the outer catch reports as a failure.
                    int lastFuncIndex = drawingScript.LastIndexOf(EndClassStr);
                    // Removing the last End Class and inserting the glass scripts there puts them
                    // inside the class, which the appended End Class then closes. For example,
                    // text ending "End Sub" NL "End Class" becomes "End Sub" NL NL, then the glass
                    // lines, then "End Class" NL.
                    string drawingScript1 = drawingScript.Remove(lastFuncIndex, EndClassStr.Length).Insert(lastFuncIndex, glassImageLocationScripts.ToString());

                    // Saved directly, so the stored drawing entry is replaced by the generated
                    // text rather than merged into its existing script.
                    _dataAccess.SavePKLibraryScript(drawingScript1, LIBID_DRAWING);
                }
                
                if (m_oOptions.GenerateEDMLModels)
                {
                    ThrowMessageEvent(Strings.GeneratingEdmlDefinitions);
                    // EDML definitions are built from the models in the database, not from the
                    // output of the rule script generators.
                    GenEDMLScript(gen.ScriptGenerationParameters);
                }

                if (m_oOptions.GenerateWindowGrilleQAFilters)
                {
                    // Window and grille-app filters and settings, plus the entry door group
                    // switch, all go into library entry 105 in this order.
                    List<ScriptComponent> sc = new List<ScriptComponent>();

                    ThrowMessageEvent(Strings.GeneratingWindowQuestionFilters);
                    sc.AddRange(gen.GenerateWindowFilterScript(standardVersion));
                    ThrowMessageEvent(Strings.GeneratingGrilleAppQuestionFilters);
                    sc.AddRange(gen.GenerateGrilleAppFilterScript(standardVersion));
                    sc.AddRange(gen.GenerateGrilleAppAndPatternFilteringScript(standardVersion));
                    ThrowMessageEvent(Strings.GeneratingWindowQuestionSetting);
                    sc.AddRange(gen.GenerateWindowSettingScript(standardVersion));
                    ThrowMessageEvent(Strings.GeneratingGrilleAppQuestionSetting);
                    sc.AddRange(gen.GenerateGrilleAppSettingScript(standardVersion));

                    //add the entry door setting script
                    EntryDoorScriptGenerator gen6 = new EntryDoorScriptGenerator(m_oOptions, _dataAccess);
                    gen6.StatusMessage += new SimpleRuleScriptGenerator.StatusMessageHandler(ThrowMessageEvent);
                    ThrowMessageEvent(Strings.GeneratingEntryDoorGroupSetting);
                    sc.AddRange(gen6.GenerateSwitchEntryDoorGroupScript(standardVersion));

                    SaveToPKLibrary(LIBID_WINDOWFILTER, sc);
                }
                
                if (m_oOptions.GenerateWindowGrilleQADefaults)
                {
                    // Window defaults come before grille-app defaults in library entry 115.
                    List<ScriptComponent> sc = new List<ScriptComponent>();
                    ThrowMessageEvent(Strings.GeneratingWindowQuestionDefaults);
                    sc.AddRange(gen.GenerateWindowDefaultScript(standardVersion));
                    ThrowMessageEvent(Strings.GeneratingGrilleAppQuestionDefaults);
                    sc.AddRange(gen.GenerateGrilleAppDefaultScript(standardVersion));
                    SaveToPKLibrary(LIBID_WINDOWDEFAULT, sc);
                }
                
                if (m_oOptions.GeneratePKLibrary120Scripts)
                {
                    List<ScriptComponent> sc = new List<ScriptComponent>();

                    // Steps components come first, and only when the version parameters allow
                    // them; NFRC and window transforms always follow.
                    if (gen.ScriptGenerationParameters.ValidVersionForStepsRules)
                    {
                        ThrowMessageEvent(Strings.GeneratingSteps);
                        sc.AddRange(gen.GenerateStepsScript(gen.ScriptGenerationParameters));
                    }
                    
                    ThrowMessageEvent(Strings.GeneratingNFRC);
                    sc.AddRange(gen.GenerateNFRCScript(standardVersion));
                    ThrowMessageEvent(Strings.GeneratingWindowTemplateTransforms);
                    sc.AddRange(gen.GenerateWindowTransformScript(standardVersion));
                    SaveToPKLibrary(LIBID_WINDOWTRANSFORM_NFRC_STEPS, sc);
                }
                
                if (m_oOptions.GenerateWrapQAFilters)
                {
                    List<ScriptComponent> sc = new List<ScriptComponent>();

                    ThrowMessageEvent(Strings.GeneratingWindowTemplateTransforms);
                    sc.AddRange(gen.GenerateWrappingFilterScript(standardVersion));
                    ThrowMessageEvent(Strings.GeneratingWrappingQuestionSetting);
                    sc.AddRange(gen.GenerateWrappingSettingScript(standardVersion));
                    // The four groups of display property overrides are added only when the
                    // version parameters allow them.
                    if (gen.ScriptGenerationParameters.ValidVersionForAnswerDisplayPropertyOverrides)
                    {
                        ThrowMessageEvent(Strings.GeneratingWindowAnswersDisplayPropertyOverrides);
                        sc.AddRange(gen.GenerateWindowAnswersDisplayPropertyOverridesScript(standardVersion));
                        ThrowMessageEvent(Strings.GeneratingWrappingAnswersDisplayPropertyOverrides);
                        sc.AddRange(gen.GenerateWrappingAnswersDisplayPropertyOverridesScript(standardVersion));
                        ThrowMessageEvent(Strings.GeneratingGrilleAppPatternDisplayPropertyOverrides);
                        sc.AddRange(gen.GenerateGrilleAppGrillePatternDisplayPropertyOverridesScript(standardVersion));
                        ThrowMessageEvent(Strings.GeneratingGrilleAppAnswersDisplayPropertyOverrides);
                        sc.AddRange(gen.GenerateGrilleAppAnswersDisplayPropertyOverridesScript(standardVersion));
                    }

                    SaveToPKLibrary(LIBID_WRAPFILTER, sc);
                }

                ThrowMessageEvent("");
                ThrowMessageEvent(Strings.ScriptGenerationFinished);
            }
            catch (Exception ex)
            {
                // The message and the stack trace are emitted as two separate status lines.
                ThrowMessageEvent(ex.Message);
                ThrowMessageEvent(ex.StackTrace);
                bRet = false;
            }
            finally
            {
                // Removing a newly created delegate works because delegate removal matches by
                // target and method, not by instance.
                gen.StatusMessage -= new SimpleRuleScriptGenerator.StatusMessageHandler(ThrowMessageEvent);
            }

            return bRet;
        }

        /// <summary>
        /// Rebuilds one library entry from its stored script. It throws ApplicationException when
        /// the stored script is null or whitespace, normalizes newlines, and keeps only the text
        /// before the index ClearScript uses. It then adds the components and a closing End Class.
        /// Components marked Delete are skipped in both passes.
        /// </summary>
        private void SaveToPKLibrary(int PKLibID, List<ScriptComponent> SCs)
        {
            string strScript = _dataAccess.GetPKLibraryScript(PKLibID);
            if (string.IsNullOrWhiteSpace(strScript))
                throw new ApplicationException("The Script field is empty for the PKLibrary ID " + PKLibID.ToString());
            strScript = SourceCodeHelper.FixNewlines(strScript);

            StringBuilder Script = new StringBuilder();
            
            //Clean the script
            strScript = ClearScript(strScript);
            
            //First write all imports that aren't already there
            foreach (ScriptComponent sc in SCs.Where(sc => sc.Type == ScriptComponentTypes.Import))
            {
                // Contains looks for the import followed by a newline anywhere in the script, so
                // an identical existing line is not duplicated. Each new import is prepended, so
                // imports A then B end up with B above A.
                if ((!sc.Delete) && (!strScript.Contains(sc.Script + Environment.NewLine)))
                    strScript = sc.Script + Environment.NewLine + strScript;
            }

            //Write the rest of the script
            Script.Append(strScript + Environment.NewLine);
            // Non-import components keep their list order, each followed by a newline, after the
            // kept script text.
            foreach (ScriptComponent sc in SCs.Where(sc => sc.Type != ScriptComponentTypes.Import))
            {
                if (!sc.Delete)
                    Script.Append(sc.Script + Environment.NewLine);
            }

            // ClearScript cut off the end of the class, so End Class is appended here after a
            // blank line.
            Script.Append(Environment.NewLine + @"End Class" + Environment.NewLine);
            strScript = Script.ToString();
            _dataAccess.SavePKLibraryScript(strScript, PKLibID);
        }

        /// <summary>
        /// Returns the prefix before the index from IndexOfInsideFirstClass; an index outside the
        /// string makes Substring throw, and that propagates to GenerateScript's catch.
        /// </summary>
        private string ClearScript(string FullScript)
        {
            int EndClassIndex = SourceCodeHelper.IndexOfInsideFirstClass(FullScript);
            return FullScript.Substring(0, EndClassIndex);
        }

        private void ThrowMessageEvent(string Msg)
        {
            // With no subscribers, the message is dropped.
            if (StatusMessage != null)
            {
                StatusMessageEventArgs args = new StatusMessageEventArgs(Msg);
                StatusMessage(this, args);
            }
        }

        /// <summary>
        /// Generates VB source for all simple and complex models from the database, strips Option
        /// Strict and Option Explicit statements from its first 100 lines, and saves the result as
        /// library entry 145.
        /// </summary>
        private void GenEDMLScript(ScriptGenerationParameters scriptGenParams)
        {
            // hack - write to temp file and remove the Option Strict lines from the code.
            // As these are no longer valid in the EDML scripts we assembled, the script will not compile.
            string sTempFile = Path.GetTempFileName();
            // GetTempFileName creates both empty files at once, which is why deletion is attempted
            // in the finally block even when generation fails.
            string sTempFile2 = Path.GetTempFileName();
            try
            {
                GenericScene scene = new GenericScene();
                CoreRoutines.LoadSimpleModelsFromDB(scene.Models, _dataAccess);
                // Complex models load after the simple ones and receive the simple model
                // collection.
                CoreRoutines.LoadComplexModelsFromDB(scene.ComplexModels, scene.Models, _dataAccess);

                CodeCompileUnit ccu = scene.GenerateCompileUnit(scriptGenParams);
                scene = null; //no longer needed, hopefully the GC will take care of this...
                using (StreamWriter sw = new StreamWriter(sTempFile))
                {
                    sw.AutoFlush = true;

                    // The compiler version option comes from SourceCodeHelper.CompilerVersion, and
                    // the generator options set C bracing style.
                    Microsoft.VisualBasic.VBCodeProvider codeProvider = new Microsoft.VisualBasic.VBCodeProvider(new Dictionary<string, string>() { { "CompilerVersion", SourceCodeHelper.CompilerVersion } });
                    CodeGeneratorOptions genOptions = new CodeGeneratorOptions();
                    genOptions.BracingStyle = "C";
                    codeProvider.GenerateCodeFromCompileUnit(ccu, sw, genOptions);
                }

                // remove 'Option Explicit On/Off' & 'Option Strict On/Off' lines if there - only in first 100 rows though!
                ccu = null;
                // With ccu set to null, this method no longer holds the compile unit, so the
                // collection can reclaim it before the file is reprocessed.
                GC.Collect();

                // The first temp file is copied line by line into the second, editing only lines
                // among the first 100 that contain "Option ".
                using (StreamReader sr = File.OpenText(sTempFile))
                {
                    // OpenWrite does not truncate, which has no effect here because
                    // GetTempFileName left the file empty.
                    using (FileStream stFile = File.OpenWrite(sTempFile2))
                    using (StreamWriter swFile = new StreamWriter(stFile))
                    {
                        // write everything back
                        int linecounter = 0;
                        string line = sr.ReadLine();
                        while (line != null)
                        {
                            // The counter stops at 100, so Option statements further down are
                            // copied unchanged.
                            if (linecounter < 100)
                            {
                                linecounter++;
                                if (line.Contains("Option "))
                                {
                                    // Replacing with empty text leaves a blank line instead of
                                    // dropping it, so later lines keep their positions.
                                    line = line.Replace("Option Strict On", "");
                                    line = line.Replace("Option Strict Off", "");
                                    line = line.Replace("Option Explicit On", "");
                                    line = line.Replace("Option Explicit Off", "");
                                }
                            }
                            swFile.WriteLine(line);
                            line = sr.ReadLine();
                        }
                        swFile.Flush();
                    }
                }
                GC.Collect();

                // The whole cleaned file is read back as one string for the save call.
                string str = File.ReadAllText(sTempFile2);
                _dataAccess.SavePKLibraryScript(str, LIBID_EDMLCLASSES);
                str = null;
                GC.Collect();
            }
            finally
            {
                // Delete errors are caught and ignored, so cleanup does not replace an exception
                // from generation or undo the completed save.
                try
                {
                    File.Delete(sTempFile);
                    File.Delete(sTempFile2);
                }
                catch
                {
                    // ignore it
                }
            }
        }
        #endregion //Methods
    }
}
