/*
 * Regenerates rule descriptions over a tree of rule definitions and reports which ones changed.
 * The public GenerateDescriptions validates each top-level rule first, then walks the tree
 * depth-first. For each valid rule whose generated text differs from its stored description, it
 * updates Description and SplitPoint and adds the rule to the caller's list. It can also append a
 * CSV row per changed or invalid rule. SaveDescriptions then persists a list such as that one, and
 * both report progress on a 5 to 95 scale.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.TemplatesLogicCore;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    public class PKRuleViewUtility
    {
        static bool m_bLockPrimaryBOMTarget;

        public static void GenerateDescriptions(RuleDefinitionList RuleDefs, BackgroundWorker worker,
            string outputFileName,
            RuleDefinitionList rulesChanged, IEditorDataAccess dataAccess)
        {
            // A null file name means no CSV output, since a using block skips disposing a null
            // resource. The file is opened for appending, so repeated runs add rows to the same
            // file.
            using (System.IO.StreamWriter outputFile = outputFileName == null
                ? null
                : new System.IO.StreamWriter(outputFileName, true))
            {
                int progress = 0;
                // One wrapper is shared by the validation pass and the generation pass below.
                CoreRoutines.RuleValidationDataAccessWrapper dataAccessWrapper = new CoreRoutines.RuleValidationDataAccessWrapper(dataAccess);
                foreach (RuleDefinition rdef in RuleDefs)
                {
                    CoreRoutines.ValidateRule(rdef,dataAccessWrapper);
                }
                int ruleCount = RuleDefs.GetRuleCount();
                // The count of all rules in the tree is the progress denominator, because progress
                // is also incremented for nested sub-rules.
                GenerateDescriptions(RuleDefs, worker, outputFile, rulesChanged, ref progress, ruleCount, dataAccessWrapper);
            }
        }

        /// <summary>
        /// Recursive: progress is passed by ref so its count keeps running across nesting levels.
        /// </summary>
        static private void GenerateDescriptions(RuleDefinitionList RuleDefs, BackgroundWorker worker,
            System.IO.StreamWriter outputFile,
            RuleDefinitionList rulesChanged, ref int progress, int ruleCount, CoreRoutines.RuleValidationDataAccessWrapper dataAccess)
        {
            GenerateDescriptionsContextInformation context = new GenerateDescriptionsContextInformation(dataAccess.DataAccess);
           
            foreach (RuleDefinition rdef in RuleDefs)
            {
                string[] badElementNames;
                if (CoreRoutines.IsRuleValid(rdef, out badElementNames, dataAccess))
                {
                    int splitPoint;
                    string description = CoreRoutines.GenerateRuleDescription(rdef, context, out splitPoint);
                    // Rules whose regenerated text matches the stored one are left untouched and
                    // are not reported.
                    if (description != rdef.Description)
                    {
                        if (outputFile != null)
                        {
                            outputFile.Write(rdef.RuleID);
                            outputFile.Write(',');
                            // The order is floored to an integer, so 3.7 is written as 3.
                            outputFile.Write(Convert.ToInt32(Math.Floor(rdef.RuleOrder)));
                            outputFile.Write(',');
                            WriteCSVSafeStringInQuotes(outputFile, rdef.Description);
                            outputFile.Write(',');
                            WriteCSVSafeStringInQuotes(outputFile, description);
                            outputFile.Write(',');
                            // Row layout is id, order, old description, new description, then an
                            // empty last field.
                            outputFile.WriteLine();
                        }
                        rdef.Description = description;
                        rdef.SplitPoint = splitPoint;
                        rulesChanged.Add(rdef);
                    }
                }
                else
                {
                    if (outputFile != null)
                    {
                        outputFile.Write(rdef.RuleID);
                        outputFile.Write(',');
                        outputFile.Write(Convert.ToInt32(Math.Floor(rdef.RuleOrder)));
                        outputFile.Write(',');
                        WriteCSVSafeStringInQuotes(outputFile, rdef.Description);
                        outputFile.Write(',');
                        // For invalid rules the new-description column stays empty and the bad
                        // element names fill the last column.
                        outputFile.Write(',');
                        WriteCSVSafeStringInQuotes(outputFile, badElementNames);
                        outputFile.WriteLine();
                    }
                }
                if (worker != null)
                {
                    progress++;
                    // Maps progress onto 5 to 95: with 10 of 20 rules done, 10/20*90+5 = 50.
                    double localProgress = ((double)progress/(double)ruleCount*90 + 5);
                    worker.ReportProgress((int) localProgress, Strings.CheckingGeneratingDescriptions);
                }
                // Sub-rules are processed after their parent, so rows and the changed list follow
                // depth-first order.
                if (rdef.SubRules.Count > 0)
                {
                    GenerateDescriptions(rdef.SubRules, worker, outputFile, rulesChanged,
                        ref progress, ruleCount, dataAccess);
                }
            }
        }

        static public void SaveDescriptions(RuleDefinitionList RuleDefs, BackgroundWorker worker, IEditorDataAccess dataAccess)
        {
            int progress = 0;
            foreach (RuleDefinition rdef in RuleDefs)
            {
                dataAccess.SaveRuleDescription(rdef.RuleID, rdef.Description, rdef.SplitPoint);
                if (worker != null)
                {
                    progress++;
                    // The denominator is RuleDefs.Count, and only the top-level list is saved,
                    // with no recursion into sub-rules.
                    double localProgress = ((double)progress / (double)RuleDefs.Count * 90 + 5);
                    worker.ReportProgress((int)localProgress, Strings.SavingDescriptions);
                }
            }
        }

        static void WriteCSVSafeStringInQuotes(System.IO.StreamWriter writer, string text)
        {
            // Embedded quotes are doubled, so say "hi" is written as "say ""hi""".
            writer.Write('\"');
            writer.Write(text.Replace("\"", "\"\""));
            writer.Write('\"');
        }

        static void WriteCSVSafeStringInQuotes(System.IO.StreamWriter writer, string[] text)
        {
            // A null or empty array writes nothing, leaving that CSV field empty.
            if(text == null || text.Length == 0)
                return;
            writer.Write('\"');
            writer.Write(text[0].Replace("\"", "\"\""));
            for (int i = 1; i < text.Length; ++i)
            {
                // Multiple names share one quoted field, separated by line breaks.
                writer.WriteLine();
                writer.Write(text[i].Replace("\"", "\"\""));
            }
            writer.Write('\"');
        }

        static public void DeleteRules(List<int> ruleIDs, IEditorDataAccess dataAccess)
        {
            if (ruleIDs.Count == 0)
                return;
            foreach (int ruleID in ruleIDs)
            {
                dataAccess.DeleteRule(ruleID);
            }
        }

        public static bool LockPrimaryBomTarget
        {
            get
            {
                return m_bLockPrimaryBOMTarget;
            }
            set
            {
                m_bLockPrimaryBOMTarget = value;
            }
        }

        /// <summary>
        /// Counts line breaks, with \r\n counted once and a lone \r or \n counted once each, so
        /// "a\r\nb\nc" gives 2. RVPKRule.Height uses this count to size rows.
        /// </summary>
        internal static int GetNewLineCount(string input)
        {
            if (input == null)
                return 0;

            int extraLines = 0;
            for(int i = 0; i < input.Length; ++i)
            {
                if (input[i] == '\n')
                    ++extraLines;
                else if(input[i] == '\r')
                {
                    // A \r counts only when no \n follows it, because that \n is counted on its
                    // own.
                    if (i + 1 >= input.Length || input[i + 1] != '\n')
                        ++extraLines;
                }
            }

            return extraLines;
        }
    }
}
