using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CallOldParadigm;

namespace ZALDETIA.GlobalChanges
{
    /// <summary>After a line's edit, offers its changed answers to the quote's other lines of the same brand and configurator.</summary>
    public partial class GCNewWorkFlow
    {
        private clsQuotation m_oQuote;
        private AProgrammingPoints m_oProgrammingPoints;
        private clsApplicationObject m_oAppObject;

        public void Initialize(clsQuotation quote, AProgrammingPoints programmingPoints, clsApplicationObject appObject)
        {
            m_oQuote = quote;
            m_oProgrammingPoints = programmingPoints;
            m_oAppObject = appObject;
        }

        /// <summary>The quote's other active lines of the line's brand and configurator.</summary>
        public List<clsLineItemMaster> GetCandidates(clsLineItemMaster line)
        {
            return m_oQuote.LineItemMasters.FindAll(other => other.LineItemMasterID != line.LineItemMasterID && other.BrandID == line.BrandID
                && other.ConfiguratorID == line.ConfiguratorID && !other.IsLocked && !other.AllLinesCanceledOrDeleted());
        }

        public bool HasCandidatesForGlobalChangeOnEdit(clsLineItemMaster line)
        {
            return GetCandidates(line).Count > 0;
        }

        /// <summary>
        /// Asks whether the suggested answers go to the candidate lines; when the user agrees, each line takes the answers of
        /// its brand through a configurator (the test harness's, when it hands one on, else the line's own), and the lines
        /// they changed take their place in the quote and are handed back.
        /// </summary>
        public void GlobalChangesAfterEditWorkflowForNonAssessment(clsLineItemMaster line, List<UserConfigurationChange> changes, Form owner, out List<clsLineItemMaster> changedLines,
            float customerDiscount, bool keepPrices, bool keepCustomerPrices = false)
        {
            changedLines = new List<clsLineItemMaster>();
            List<clsLineItemMaster> candidates = GetCandidates(line);
            if (!changes.Any() || candidates.Count == 0)
                return;
            if (MessageBox.Show(owner, string.Format("Apply the changes to {0} other lines?", candidates.Count), "Global Changes", MessageBoxButtons.YesNo) != DialogResult.Yes)
                return;
            foreach (clsLineItemMaster candidate in candidates)
            {
                GlobalChangesParameters parameters = new GlobalChangesParameters { LIM = candidate };
                parameters.GlobalChanges.AddRange(changes.Where(change => change.BrandID == candidate.BrandID)
                    .Select(change => new GlobalChange { Name = change.Question, ReplacementValue = change.Answer, BrandID = change.BrandID }));
                if (parameters.GlobalChanges.Count > 0 && ApplyGlobalChanges(parameters, keepPrices, keepCustomerPrices) && parameters.MadeAnyChanges)
                {
                    m_oQuote.EditLineItemMaster(parameters.LIM);
                    changedLines.Add(parameters.LIM);
                }
            }
        }

        private bool ApplyGlobalChanges(GlobalChangesParameters parameters, bool keepPrices, bool keepCustomerPrices)
        {
            if (CreateConfiguratorFromTestHarness != null)
            {
                string serialized = parameters.GetSerialization();
                bool applied = CreateConfiguratorFromTestHarness(parameters.LIM, false).ApplyGlobalChanges(ref serialized);
                parameters.LoadSerialization(serialized);
                return applied;
            }
            ConfiguratorStruct configurator = null;
            foreach (ConfiguratorStruct candidate in m_oAppObject.LocalDataAccess.GetAllConfigurators(true, false))
            {
                if (candidate.ConfiguratorID == parameters.LIM.GetConfiguratorIDForUpdates())
                    configurator = candidate;
            }
            return configurator != null && new CallConfigurator(configurator, m_oAppObject, m_oProgrammingPoints, m_oQuote, new Hashtable { { configurator.ConfiguratorID, configurator } })
                .ApplyGlobalChanges(parameters, keepPrices, keepCustomerPrices);
        }
    }
}
