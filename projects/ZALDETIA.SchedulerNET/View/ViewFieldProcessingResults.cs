/*
 * Records the outcome of processing one view field (a success flag, a SQL selection expression and
 * the join clauses it needs) and appends it to a query being built. Callers set the properties,
 * then call a merge overload with the running selection text and a join builder. Success is never
 * checked when merging.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace ZALDETIA.View
{
    public class ViewFieldProcessingResults
    {
        public ViewFieldProcessingResults()
        {
            SetDefaults();
        }

        public bool Success { get; set; }
        public string SelectionFieldName { get; set; }
        public List<string> AdditionalJoins { get; set; }

        /// <summary>
        /// Resets an instance for reuse by replacing AdditionalJoins with a new list rather than
        /// clearing it.
        /// </summary>
        public void SetDefaults()
        {
            SelectionFieldName = string.Empty;
            AdditionalJoins = new List<string>();

            Success = false;
        }

        public void MergeIntoExistingCommandStrings(StringBuilder currentSelectionCmd, StringBuilder currentJoinCmd, string alias)
        {
            if (currentSelectionCmd != null && !string.IsNullOrEmpty(SelectionFieldName))
            {
                // The leading comma assumes at least one column already; "SELECT a" with field
                // "t.b" and alias "B" becomes "SELECT a, t.b AS B ".
                currentSelectionCmd.Append(", " + SelectionFieldName + " AS " + alias + " ");
            }

            if (currentJoinCmd != null && AdditionalJoins.Count > 0)
            {
                string existingJoins = currentJoinCmd.ToString();
                foreach (var join in AdditionalJoins)
                {
                    // A substring match against the text from before the loop, so a join inside a
                    // longer one is skipped, while duplicates within AdditionalJoins are each
                    // appended.
                    if (!existingJoins.Contains(join))
                    {
                        currentJoinCmd.AppendLine(join);
                    }
                }
            }
        }

        public void MergeIntoExistingCommandStrings(ref string currentSelectionCmd, StringBuilder currentJoinCmd, string alias)
        {
            if (currentSelectionCmd != null && !string.IsNullOrEmpty(SelectionFieldName))
            {
                currentSelectionCmd = currentSelectionCmd +  ", " + SelectionFieldName + " AS " + alias + " ";
            }

            if (currentJoinCmd != null && AdditionalJoins.Count > 0)
            {
                string existingJoins = currentJoinCmd.ToString();
                foreach (var join in AdditionalJoins)
                {
                    if (!existingJoins.Contains(join))
                    {
                        currentJoinCmd.AppendLine(join);
                    }
                }
            }
        }
    }
}
