using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia;
using ZALDETIA.CallOldParadigm;

namespace ZALDETIA.GlobalChanges
{
    public partial class GCNewWorkFlow
    {
        /// <summary>
        /// After an assessment line's edit (WeltaRia.PKTestHarness's touch quote assessments), applies its changed answers to the other lines the
        /// user checked, each through the configurator (a line of another brand is not configured). Reports each line before it
        /// runs (its index from 1, the count, its number, the state). Gives each line's results; the lines changed are handed back.
        /// The customer discount is not read.
        /// </summary>
        public Dictionary<Guid, GlobalChangesResultInfoList> GlobalChangesAfterEditWorkflowForAssessment(clsLineItemMaster editedLine, List<UserConfigurationChange> changes,
            List<clsLineItemMaster> linesToChange, CallConfigurator configurator, out List<clsLineItemMaster> changedLines, Action<int, int, int, object> progress, object state, float customerDiscount)
        {
            Dictionary<Guid, GlobalChangesResultInfoList> results = new Dictionary<Guid, GlobalChangesResultInfoList>();
            changedLines = new List<clsLineItemMaster>();
            List<clsLineItemMaster> lines = linesToChange.Where(line => line.LineItemMasterID != editedLine.LineItemMasterID).ToList();
            for (int n = 0; n < lines.Count; n++)
            {
                clsLineItemMaster line = lines[n];
                progress?.Invoke(n + 1, lines.Count, line.Number, state);
                GlobalChangesParameters parameters = new GlobalChangesParameters { LIM = line, ForAssessment = true };
                parameters.GlobalChanges.AddRange(changes.Where(change => change.BrandID == line.BrandID)
                    .Select(change => new GlobalChange { Name = change.Question, ReplacementValue = change.Answer, BrandID = change.BrandID }));
                if (parameters.GlobalChanges.Count == 0)
                {
                    parameters.Results = new GlobalChangesResultInfoList();
                    parameters.Results.AddGlobalChangeResult(string.Empty, string.Empty, GlobalChangeResult.NoConfigurationAttempted, string.Empty, string.Empty, false);
                }
                else if (configurator.ApplyGlobalChanges(parameters, false, false) && parameters.MadeAnyChanges)
                {
                    changedLines.Add(parameters.LIM);
                }
                results[line.LineItemMasterID] = parameters.Results;
            }
            return results;
        }
    }
}
