/*
 * Rewrites a product code by running an ordered list of rules over a working copy, and collects
 * text that rules pull out into numbered extra-code slots. ApplyRules passes each rule in turn to
 * ApplyRule, so each rule sees the code as the earlier rules left it. ApplyRule can narrow the
 * work to one delimited piece, then matches by regex, prefix, suffix, substring, whole value or a
 * custom runner, and can replace the matched text. HandleSaveExtraCode writes saved text into
 * ExtraCodeValues, and each slot can be filled only once.
 */
using System.Collections.Generic;
using System.Data;
using System.Text.RegularExpressions;

namespace WeltaRiaEditor
{
    public class ManufacturerProductCodeRuleData
    {
        /// <summary>
        /// Required only for Custom rules; ApplyRule hands it this whole object, so it can read and
        /// change the working code, the extra codes, DataRow and DataTable.
        /// </summary>
        public PKToolsCustomLogic CustomRuleRunner { get; set; }
        public string WorkingManufacturerProductCode { get; set; }
        public string[] ExtraCodeValues { get; set; }
        public DataRow DataRow { get; set; }
        public DataTable DataTable { get; set; }

		public ManufacturerProductCodeRuleData(string ManufacturerProductCodeValue, PKToolsCustomLogic CustomRuleRunner, DataRow DataRow, DataTable DataTable)
        {
            WorkingManufacturerProductCode = ManufacturerProductCodeValue;
            this.CustomRuleRunner = CustomRuleRunner;
            // Slots are addressed by ExtraCodeNumber, and only numbers above zero are saved, so
            // usable slots are 1 to 12 and index 0 stays empty.
            ExtraCodeValues = new string[13];
            this.DataRow = DataRow;
            this.DataTable = DataTable;
        }

        /// <summary>
        /// A null list is a no-op. Order matters because each rule rewrites
        /// WorkingManufacturerProductCode for the next one.
        /// </summary>
        public void ApplyRules(List<ManufacturerProductCodeRule> RulesToApply)
        {
            if (RulesToApply != null)
            {
                foreach (ManufacturerProductCodeRule rule in RulesToApply)
                {
                    ApplyRule(rule);
                }
            }
        }

        public void ApplyRule(ManufacturerProductCodeRule Rule)
        {
            string[] splitValue = null;
            int actionValue = -1;
            // Both a non-empty delimiter and a piece number of at least 1 are needed; otherwise
            // the rule works on the whole code.
            bool hasDelimiter = ((!string.IsNullOrEmpty(Rule.Delimiter)) && (Rule.DelimiterPiece > 0));
            if (hasDelimiter)
            {
                // DelimiterPiece is 1-based, e.g. code "AB-12-X" with "-" and piece 2 gives index
                // 1, so the rule works on "12" and the result is rejoined as "AB-<result>-X".
                actionValue = Rule.DelimiterPiece - 1;
                splitValue = WorkingManufacturerProductCode.Split(new string[] { Rule.Delimiter }, System.StringSplitOptions.None);

                if (splitValue.Length > actionValue)
                {
                    WorkingManufacturerProductCode = splitValue[actionValue];
                }
                else
                {
                    // If the piece does not exist, the rule runs on an empty string, but the
                    // rejoin below leaves the split pieces unchanged, so the code comes back as it
                    // was.
                    WorkingManufacturerProductCode = string.Empty;
                }
            }

            // Any exception in these branches is caught and discarded, including the
            // missing-runner and filled-slot exceptions, so the rejoin below still runs. A save
            // failure happens before the replacement step, so that rule's replacement is not
            // applied. A SearchType not listed here changes nothing.
            try
            {
                if (Rule.SearchType == ManufacturerProductCodeRuleSearchType.Custom)
                {
                    if (CustomRuleRunner == null)
                    {
                        throw new System.Exception("No custom rule runner is present.");
                    }
                    else
                    {
                        CustomRuleRunner.ApplyCustomRule(this, Rule);
                    }
                }
                else if (Rule.SearchType == ManufacturerProductCodeRuleSearchType.RegEx)
                {
                    Match foundMatch = Rule.SearchRegex.Match(WorkingManufacturerProductCode);
                    if (foundMatch.Success)
                    {
                        // Only the first match is saved, but the Replace below changes every
                        // match, and the replacement text can use regex substitutions such as $1.
                        HandleSaveExtraCode(Rule, foundMatch, foundMatch.Value);

                        if (Rule.DoReplacement)
                        {
                            WorkingManufacturerProductCode = Rule.SearchRegex.Replace(WorkingManufacturerProductCode, Rule.ReplacementValue ?? string.Empty);
                        }
                    }
                }
                else if (Rule.SearchType == ManufacturerProductCodeRuleSearchType.StartsWith)
                {
                    if (WorkingManufacturerProductCode.StartsWith(Rule.SearchValue))
                    {
                        HandleSaveExtraCode(Rule, null, Rule.SearchValue);
                        if (Rule.DoReplacement)
                        {
                            if (WorkingManufacturerProductCode.Length > Rule.SearchValue.Length)
                            {
                                // Example: "ABC123" with search "ABC" and replacement "Z" becomes
                                // "Z123".
                                WorkingManufacturerProductCode = (Rule.ReplacementValue ?? string.Empty) + WorkingManufacturerProductCode.Substring(Rule.SearchValue.Length);
                            }
                            else
                            {
                                // The code equals the search value exactly, so only the
                                // replacement remains.
                                WorkingManufacturerProductCode = Rule.ReplacementValue ?? string.Empty;
                            }
                        }
                    }
                }
                else if (Rule.SearchType == ManufacturerProductCodeRuleSearchType.EndsWith)
                {
                    if (WorkingManufacturerProductCode.EndsWith(Rule.SearchValue))
                    {
                        HandleSaveExtraCode(Rule, null, Rule.SearchValue);

                        if (Rule.DoReplacement)
                        {
                            if (WorkingManufacturerProductCode.Length > Rule.SearchValue.Length)
                            {
                                // Example: "123ABC" with search "ABC" and replacement "Z" becomes
                                // "123Z"; a null replacement concatenates as empty.
                                WorkingManufacturerProductCode = WorkingManufacturerProductCode.Substring(0, (WorkingManufacturerProductCode.Length - Rule.SearchValue.Length)) + Rule.ReplacementValue;
                            }
                            else
                            {
                                WorkingManufacturerProductCode = Rule.ReplacementValue ?? string.Empty;
                            }
                        }
                    }
                }
                else if (Rule.SearchType == ManufacturerProductCodeRuleSearchType.Contains)
                {
                    int foundIndex = WorkingManufacturerProductCode.IndexOf(Rule.SearchValue);
                    if (foundIndex >= 0)
                    {
                        HandleSaveExtraCode(Rule, null, Rule.SearchValue);
                        if (Rule.DoReplacement)
                        {
                            // Only the first occurrence is replaced, e.g. "XAB12AB" with search
                            // "AB" and replacement "-" gives before "X" and after "12AB", so the
                            // result is "X-12AB".
                            string beforeVal = ((foundIndex > 0) ? WorkingManufacturerProductCode.Substring(0, foundIndex) : string.Empty);
                            string afterVal = string.Empty;

                            // When the match runs to the end of the code, nothing follows it, so
                            // afterVal stays empty.
                            if (WorkingManufacturerProductCode.Length > foundIndex + Rule.SearchValue.Length)
                            {
                                afterVal = WorkingManufacturerProductCode.Substring(foundIndex + Rule.SearchValue.Length);
                            }

                            WorkingManufacturerProductCode = beforeVal + Rule.ReplacementValue + afterVal;
                        }
                    }
                }
                else if (Rule.SearchType == ManufacturerProductCodeRuleSearchType.Global)
                {
                    // Global rules always match: the whole current code is the found text, and the
                    // replacement swaps out the whole value.
                    HandleSaveExtraCode(Rule, null, WorkingManufacturerProductCode);
                    if (Rule.DoReplacement)
                    {
                        WorkingManufacturerProductCode = Rule.ReplacementValue ?? string.Empty;
                    }
                }
            }
            catch { }

            if (hasDelimiter)
            {
                if (splitValue.Length > actionValue)
                {
                    splitValue[actionValue] = WorkingManufacturerProductCode;
                }
                // Puts the rewritten piece back among the other pieces with the same delimiter, so
                // the rest of the code keeps its pieces.
                WorkingManufacturerProductCode = string.Join(Rule.Delimiter, splitValue);
            }
        }

        /// <summary>
        /// Called after a match and before any replacement, so FoundText is the text as matched.
        /// MatchInfo is non-null only from the RegEx branch.
        /// </summary>
        private void HandleSaveExtraCode(ManufacturerProductCodeRule Rule, Match MatchInfo, string FoundText)
        {
            string valueToSave = null;
            // Zero or negative numbers mean the rule saves nothing. A number above 12 is outside
            // the 13-slot array and throws, and ApplyRule catches that.
            if (Rule.ExtraCodeNumber > 0)
            {
                if (Rule.SaveType == ManufacturerProductCodeRuleSaveType.UseValue)
                {
                    valueToSave = Rule.SaveValue;
                }
                else if (Rule.SaveType == ManufacturerProductCodeRuleSaveType.Found)
                {
                    valueToSave = FoundText;
                }
                else if (Rule.SaveType == ManufacturerProductCodeRuleSaveType.RegexGroup)
                {
                    // Groups is indexed by name, so SaveValue holds a group name; numbered groups
                    // can be reached as "1", "2" and so on.
                    valueToSave = MatchInfo.Groups[Rule.SaveValue].Value;
                }

                if (valueToSave != null)
                {
                    // A slot is written once; a second rule targeting a filled slot throws instead
                    // of overwriting the value.
                    if (ExtraCodeValues[Rule.ExtraCodeNumber] != null)
                    {
                        throw new System.Exception("Extra code " + Rule.ExtraCodeNumber + " value already exists.");
                    }
                    else
                    {
                        ExtraCodeValues[Rule.ExtraCodeNumber] = valueToSave;
                    }
                }
            }
        }
    }
}
